' Walks an RTF string one character at a time and hands each brace, control word, control symbol
' and literal character to abstract hooks that a subclass implements. Each hook receives the index
' just past what it handles. It returns how many more characters it consumed, and ParseRtf adds
' that to its index before the loop's own step, so returning 0 resumes scanning at that next
' index.
Namespace VScodePrint
Public MustInherit Class RtfParser

    Protected MustOverride Function ParseControlWord(ByVal rtf As String, ByVal [next] As Integer, ByVal controlWord As String, ByVal hasParameter As Boolean, ByVal parameter As Long) As Integer
    Protected MustOverride Function ParseControlSymbol(ByVal rtf As String, ByVal [next] As Integer, ByVal controlSymbol As Char) As Integer
    Protected MustOverride Function ParseOpeningBrace(ByVal rtf As String, ByVal [next] As Integer) As Integer
    Protected MustOverride Function ParseClosingBrace(ByVal rtf As String, ByVal [next] As Integer) As Integer
    Protected MustOverride Function ParseLiteralText(ByVal rtf As String, ByVal [next] As Integer, ByVal literalText As Char) As Integer
    Protected MustOverride Property Preferences() As clsPreferences

    Protected Sub ParseRtf(ByVal rtf As String)

        Dim controlWord As String
        Dim hasParameter As Boolean
        Dim parameter As Long

        ' Starting at 1 and stopping at Length - 2 means the first and last characters, normally
        ' the outer group's braces, are never dispatched.
        For i As Integer = 1 To rtf.Length - 2

            Select Case rtf(i)
                Case "{"c
                    i += ParseOpeningBrace(rtf, i + 1)

                Case "}"c
                    i += ParseClosingBrace(rtf, i + 1)

                Case "\"c
                    i += 1
                    If Char.IsLetter(rtf(i)) Then
                        Dim j As Integer = i
                        While i < rtf.Length - 1 AndAlso Char.IsLetter(rtf(i))
                            i += 1
                        End While

                        controlWord = rtf.Substring(j, i - j)

                        ' A parameter is the run of digits and minus signs right after the
                        ' letters, so "\fs20" gives control word "fs" with parameter 20.
                        If i < rtf.Length - 1 AndAlso (Char.IsDigit(rtf(i)) OrElse rtf(i) = "-"c) Then
                            j = i
                            While i < rtf.Length - 1 AndAlso (Char.IsDigit(rtf(i)) OrElse rtf(i) = "-"c)
                                i += 1
                            End While
                            hasParameter = True
                            parameter = Int64.Parse(rtf.Substring(j, i - j))
                        Else
                            hasParameter = False
                            parameter = 0L
                        End If
                        ' A single space delimiter belongs to the control word and is skipped. Any
                        ' other delimiter is stepped back so the loop rescans it: for "\par}" i
                        ' ends on "}", drops back one, and the next pass treats "}" as a closing
                        ' brace.
                        If rtf(i) <> " "c Then
                            i -= 1
                        End If
                        i += ParseControlWord(rtf, i + 1, controlWord, hasParameter, parameter)
                    Else
                        ' Any non-letter after the backslash, such as "\\" or "\{", is passed on
                        ' as a one-character control symbol.
                        i += ParseControlSymbol(rtf, i + 1, rtf(i))
                    End If

                ' Raw line breaks in RTF source carry no text, so they are dropped here.
                Case ControlChars.Cr, ControlChars.Lf

                Case Else
                    i += ParseLiteralText(rtf, i + 1, rtf(i))

            End Select

        Next

    End Sub

End Class
End Namespace
