' Shared string helpers: whitespace runs, HTML encoding, tidying comma-separated font lists, and
' converting CSS declaration text between a one-line form (ProperStyle) and a one-per-line form
' (NiceStyle). The two style forms convert back into each other. The private constructor keeps the
' class from being instantiated.
Namespace VScodePrint
Public Class Tools

    Private Sub New()
    End Sub

    ''' <summary>
    ''' Returns exactly spaces characters ending in a plain space, or "" when spaces is 0 or less.
    ''' With spaces 5 and tabSize 4, the loop adds four characters, with i = 4 taking the Mod
    ''' branch, and then the trailing space is added. tabSize must be nonzero whenever spaces
    ''' exceeds 1, because the Mod is then evaluated.
    ''' </summary>
    Public Shared Function GetWhitespace(ByVal allowLeadingSpace As Boolean, ByVal wrapWords As Boolean, ByVal spaces As Integer, ByVal tabSize As Integer) As String
        If spaces > 0 Then
            Dim s As String
            If spaces = 1 AndAlso Not allowLeadingSpace Then
                s = " "
            Else
                s = ""
                For i As Integer = 1 To spaces - 1
                    If i Mod tabSize = 0 Then
                        s += " "
                    Else
                        s += " "
                    End If
                Next
                s += " "
            End If
            Return s
        Else
            Return ""
        End If
    End Function

    Public Shared Function HtmlEncode(ByVal unencoded As String) As String
        Return System.Web.HttpUtility.HtmlEncode(unencoded)
    End Function

    ''' <summary>
    ''' Splits on commas, trims each name, drops empty ones and rejoins with ", ". For example, "
    ''' Consolas,,monospace " gives "Consolas, monospace", and an empty or all-comma input gives "".
    ''' </summary>
    Public Shared Function CleanFontList(ByVal dirty As String) As String
        If dirty Is Nothing Then Return Nothing

        Dim dirtyFonts() As String = dirty.Split(New Char() {","c})

        Dim fonts As String = ""
        For Each font As String In dirtyFonts
            Dim s As String = font.Trim
            If s.Length > 0 Then
                If fonts.Length > 0 Then fonts += ", "
                fonts += s
            End If
        Next

        Return fonts
    End Function

    ''' <summary>
    ''' A line break separates declarations as ";" does, so the one-per-line text of NiceStyle comes
    ''' back whole. For example, "color:red;" + vbCrLf + " font-weight:bold" becomes
    ''' "color:red; font-weight:bold;".
    ''' </summary>
    Public Shared Function ProperStyle(ByVal nice As String) As String
        If nice Is Nothing Then Return Nothing

        nice = nice.Replace(ChrW(13), ";"c)
        nice = nice.Replace(ChrW(10), ";"c)

        Dim niceStyles() As String = nice.Split(New Char() {";"c})

        Dim propers As String = ""
        For Each style As String In niceStyles
            Dim s As String = style.Trim
            If s.Length > 0 Then
                If propers.Length > 0 Then propers += " "
                propers += s + ";"
            End If
        Next

        Return propers
    End Function

    ''' <summary>
    ''' Line breaks become spaces first. Then each non-empty ";" declaration is trimmed and followed
    ''' by CRLF, so "color:red; font-weight:bold" gives "color:red" CRLF "font-weight:bold" CRLF,
    ''' which ProperStyle joins back.
    ''' </summary>
    Public Shared Function NiceStyle(ByVal proper As String) As String
        If proper Is Nothing Then Return Nothing

        proper = proper.Replace(ChrW(13), " "c)
        proper = proper.Replace(ChrW(10), " "c)

        Dim properStyles() As String = proper.Split(New Char() {";"c})

        Dim nice As String = ""
        For Each style As String In properStyles
            Dim s As String = style.Trim
            If s.Length > 0 Then nice += s.Trim + vbCrLf
        Next

        Return nice
    End Function

End Class
End Namespace
