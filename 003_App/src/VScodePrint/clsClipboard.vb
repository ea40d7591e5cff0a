Imports System.Windows.Forms

Namespace VScodePrint
''' <summary>
''' Shared helpers only. The private constructor prevents instances.
''' </summary>
Public Class clsClipboard

    '/ <summary>
    '/ Private empty constructor for the static class
    '/ </summary>
    Private Sub New()
    End Sub

    '/ <summary>
    '/ Return the Rtf text from the Clipboard
    '/ </summary>
    Public Shared Function GetRtf(ByRef Rtf As String) As Boolean
        Dim data As IDataObject = Nothing
        Rtf = ""
        Dim Res As Boolean = True

        Try
            ' Retrieve the data from the clipboard.
            data = Clipboard.GetDataObject()

            If Res Then
                If (data IsNot Nothing) AndAlso _
                      data.GetDataPresent(DataFormats.Rtf) Then
                    ' Read the text.
                    Rtf = DirectCast(data.GetData(DataFormats.Rtf), String)
                    data = Nothing
                End If
            End If

        Catch ex As Exception
            ' An error occurred.
            Res = False
        End Try
        Return Res
    End Function

    '/ <summary>
    '/ Return the plain text from the Clipboard
    '/ </summary>
    Public Shared Function GetText(ByRef Text As String) As Boolean
        Dim data As IDataObject = Nothing
        Text = ""
        Dim Res As Boolean = True
        Try
            ' Retrieve the data from the clipboard.
            data = Clipboard.GetDataObject()

            If Res Then
                If (data IsNot Nothing) AndAlso _
                      data.GetDataPresent(DataFormats.Text) Then
                    ' Read the text.
                    Text = DirectCast(data.GetData(DataFormats.Text), String)
                    data = Nothing
                End If
            End If

        Catch ex As Exception
            ' An error occurred.
            Res = False
        End Try
        Return Res
    End Function

    '/ <summary>
    '/ Return the Source Item definition string
    '/ </summary>
    Public Shared Function GetSource() As String
        Dim data As IDataObject = Nothing
        data = Clipboard.GetDataObject()
        ' Returns Nothing when the clipboard has no data or no string format.
        If (data Is Nothing) OrElse _
              Not data.GetDataPresent(DataFormats.StringFormat) Then
            Return Nothing
        Else
            GetSource = DirectCast(data.GetData(DataFormats.StringFormat), String)
            data = Nothing
            Exit Function
        End If
    End Function

    '/ <summary>
    '/ Set a string that contains HTML to the Clipboard
    '/ </summary>
    Public Shared Sub SetHtml(ByVal html As String)

        ' Both plain text and HTML are stored, so targets without HTML support receive the raw
        ' markup.
        Dim dataObj As DataObject = New DataObject()
        dataObj.SetData(DataFormats.Text, True, html)
        dataObj.SetData(DataFormats.Html, True, PrepareHtml(html))
        ' Passing True keeps the data on the clipboard after this process exits.
        Clipboard.SetDataObject(dataObj, True)

    End Sub

    '/ <summary>
    '/ Prepare a string that contains HTML text and position info
    '/ </summary>
    Private Shared Function PrepareHtml(ByVal html As String) As String
        Dim sb As New System.Text.StringBuilder()
        Dim Start As Integer
        Dim EndFragment As Integer
        sb.Append(App.StringTable.ReadString(74596))
        sb.Append(App.StringTable.ReadString(74621))
        sb.Append(App.StringTable.ReadString(74664))
        sb.Append(App.StringTable.ReadString(74703))
        sb.Append(App.StringTable.ReadString(74754))
        ' StartFragment is the header length, measured before the opening text and html are
        ' appended.
        ' Start (where the html begins) is the header length too; EndHtml, taken at the end, is
        ' the whole length.
        Dim StartFragment As Integer = sb.Length
        Start = sb.Length
        sb.Append(App.StringTable.ReadString(74801))
        sb.Append(html)
        sb.Append(App.StringTable.ReadString(74844))
        EndFragment = sb.Length
        Dim EndHtml As Integer = sb.Length
        ' Each replacement is limited to the first StartFragment characters, so placeholders are
        ' only replaced in the header and never inside the supplied html.
        sb.Replace(App.StringTable.ReadString(74883), StartFragment.ToString(App.StringTable.ReadString(74904)), 0, StartFragment)
        sb.Replace(App.StringTable.ReadString(74925), Start.ToString(App.StringTable.ReadString(74904)), 0, StartFragment)
        sb.Replace(App.StringTable.ReadString(74946), EndHtml.ToString(App.StringTable.ReadString(74904)), 0, StartFragment)
        sb.Replace(App.StringTable.ReadString(74967), EndFragment.ToString(App.StringTable.ReadString(74904)), 0, StartFragment)
        Return sb.ToString()
    End Function

End Class
End Namespace
