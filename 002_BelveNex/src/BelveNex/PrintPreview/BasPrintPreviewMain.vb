' Shared helpers for the print-preview code: enumerations, Win32 declarations for shell launching
' and system-menu item state, module-wide state and small string routines. Because module members
' are shared, the drawing flag, preview graphics, trace logger and en-US culture each exist once
' for the whole assembly. The routines keep no state and do not call one another, so they can be
' used in any order.
Imports System.Runtime.InteropServices
Imports Microsoft.Win32.SafeHandles
Imports Microsoft.Win32

Namespace BelveNex.PrintPreview
Public Module BasPrintPreviewMain

    ''' <summary>
    ''' Numbering starts at 1, so a variable left at its default of 0 matches no member. Solid
    ''' shares Continuous's value of 5, so the two compare equal.
    ''' </summary>
    Public Enum LineConnectionType
        None = 1
        Open
        Close
        OpenClose
        Continuous
        Solid = Continuous
    End Enum

    ''' <summary>
    ''' This enumeration also starts at 1, so 0 is not a member.
    ''' </summary>
    Public Enum enOutlineKind
        Connection = 1
        Open
        Closed
        [End]
        None
    End Enum

#Region " ShellExecute "
    '==========================================================================
    Private Const SC_CLOSE As Integer = &HF060
    ''' <summary>
    ''' These are Win32 EnableMenuItem flags: with MF_BYCOMMAND the item argument is a command ID
    ''' such as SC_CLOSE.
    ''' </summary>
    Private Const MF_BYCOMMAND As Integer = &H0
    Private Const MF_GRAYED As Integer = &H1
    Private Const MF_DISABLED As Integer = &H2

    Friend DrawingConnectionLabels As Boolean
    Friend PreviewGraphics As Graphics

    ''' <summary>
    ''' Declare without a charset modifier marshals strings as ANSI, which matches this A entry
    ''' point. A return value above 32 means success.
    ''' </summary>
    Friend Declare Function ShellExecuteA Lib "shell32.dll" _
                   (ByVal hwnd As Integer, _
                   ByVal lpszOp As String, _
                   ByVal lpszFile As String, _
                   ByVal lpszParams As String, _
                   ByVal LpszDir As String, _
                   ByVal FsShowCmd As Integer) As Integer

    Friend Declare Function GetSystemMenu Lib "user32" ( _
        ByVal hwnd As IntPtr, _
        ByVal bRevert As Boolean) As IntPtr
    Friend Declare Function EnableMenuItem Lib "user32" ( _
        ByVal hMenu As IntPtr, _
        ByVal wIDEnableItem As Integer, _
        ByVal wEnable As Integer) As Boolean

    '==========================================================================
#End Region 'ShellExecute

    Friend TraceLog As New MessageComposer.TraceLogger

    Friend EnglishCulture As New Globalization.CultureInfo("en-US")


    ''' <summary>
    ''' Strings of length 0 or 1 come back unchanged, and Nothing throws because Length is read
    ''' first.
    ''' </summary>
    Friend Function ReverseString(ByVal strSample As String) As String
        Dim n As Integer
        Dim sn As String

        If strSample.Length() > 1 Then
            Dim sb As New System.Text.StringBuilder
            For n = (strSample.Length() - 1) To 0 Step -1
                sb.Append(strSample.Chars(n))
            Next
            sn = sb.ToString()
        Else
            sn = strSample
        End If

        Return sn
    End Function

    Public Function ToChars(ByVal text As String) As Char()
        Dim enc As System.Text.Encoding = System.Text.Encoding.Unicode
        ToChars = enc.GetChars(enc.GetBytes(text))
    End Function

    ''' <summary>
    ''' The result is True only when no character falls outside ASCII A-Z or a-z, so an empty string
    ''' gives True and spaces or accented letters give False.
    ''' </summary>
    Public Function IsAlpha(strToCheck As String) As Boolean
        Dim objAlphaPattern As System.Text.RegularExpressions.Regex = New System.Text.RegularExpressions.Regex("[^a-zA-Z]")
        Return Not objAlphaPattern.IsMatch(strToCheck)

    End Function

    Public Function IsAlphaNumeric(strToCheck As String) As Boolean
        Dim objAlphaNumericPattern As System.Text.RegularExpressions.Regex = New System.Text.RegularExpressions.Regex("[^a-zA-Z0-9]")
        Return Not objAlphaNumericPattern.IsMatch(strToCheck)
    End Function

    Friend Sub ShowErrorDialog(ByVal objException As Exception, Optional ByVal strMessage As String = Nothing)
        Dim ofrmError As MessageComposer.MessageForm
        ofrmError = New MessageComposer.MessageForm
        ofrmError.ShowError(objException, If(strMessage Is Nothing, "", strMessage))
        ofrmError.Dispose()
    End Sub

    ''' <summary>
    ''' The first case-insensitive match is used. Example: "Key=Value" with "=" finds position 4, so
    ''' Mid starts at 5 with length 9-4=5 and gives "Value". The length ignores the needle's size,
    ''' but Mid stops at the string's end. An absent needle gives "".
    ''' </summary>
    Friend Function SubstringAfter(ByRef HayStack As String, ByRef Needle As String) As String
        Dim NeedlePos As Integer
        NeedlePos = InStr(1, HayStack, Needle, CompareMethod.Text)

        If NeedlePos = 0 Then
            SubstringAfter = ""
            Exit Function
        End If

        SubstringAfter = Mid(HayStack, Len(Needle) + NeedlePos, Len(HayStack) - NeedlePos)
    End Function

    ''' <summary>
    ''' A missing needle and a match at position 1 both return "".
    ''' </summary>
    Friend Function SubstringBefore(ByRef HayStack As String, ByRef Needle As String) As String
        Dim NeedlePos As Integer
        NeedlePos = InStr(1, HayStack, Needle, CompareMethod.Text)

        If NeedlePos = 0 Then
            SubstringBefore = ""
            Exit Function
        End If

        SubstringBefore = Mid(HayStack, 1, NeedlePos - 1)
    End Function
    ''' <summary>
    ''' Convert EBCDIC char data to ASCII char data
    ''' </summary>
    Friend Function DecodeLegacyText(strEBCDIC As String) As String
        Dim indx As Integer
        Dim sConvert As Char
        Dim intLen As Integer
        Dim sTemp As String = ""
        sConvert = Chr(0)
        intLen = Len(strEBCDIC)
        For indx = 1 To intLen
            sConvert = CChar(Mid(strEBCDIC, indx, 1))
            ' Three code ranges are shifted down by fixed offsets, so 200 becomes 200-127=73.
            ' Every other character, including space, is copied unchanged.
            Select Case Asc(sConvert)
                Case 192 To 217
                    sConvert = Chr(Asc(sConvert) - 127)
                Case 218 To 243
                    sConvert = Chr(Asc(sConvert) - 121)
                Case 244 To 253
                    sConvert = Chr(Asc(sConvert) - 196)
                Case 32
                    sConvert = " "c
            End Select
            sTemp = sTemp & sConvert
        Next
        DecodeLegacyText = sTemp
    End Function
End Module
End Namespace
