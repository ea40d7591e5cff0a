' The style-sheet scanner CssPreviewRenderer reads (IniScanner on TextScanner).
Public Class ScannerTests

    Private Shared Function Line(scanner As App.IniScanner, text() As Char, ByRef pos As Integer) As String
        Dim tokens As List(Of App.IniScanner.Token) = Nothing
        scanner.Tokenize(text, pos, tokens)
        Return String.Join(",", From t In tokens Where t.Kind = App.IniScanner.TokenKind.Section OrElse t.Kind = App.IniScanner.TokenKind.KeyName OrElse t.Kind = App.IniScanner.TokenKind.KeyValue
                                Select CInt(t.Kind) & "=" & t.Text)
    End Function

    <Fact>
    Public Sub IniScannerSplitsSelectorsPropertiesAndValuesLineByLineAcrossCalls()
        Dim scanner As New App.IniScanner()
        Dim text = ("body {" & vbCr & "  color: red;" & vbCr & "}" & vbCr & "p { margin: 0 }").ToCharArray()
        Dim pos As Integer = 0
        Dim section = CInt(App.IniScanner.TokenKind.Section), key = CInt(App.IniScanner.TokenKind.KeyName), value = CInt(App.IniScanner.TokenKind.KeyValue)
        Assert.Equal(section & "=body ", Line(scanner, text, pos))
        Assert.Equal(7, pos) ' the next call resumes after the line's carriage return
        Assert.Equal(key & "=color," & value & "=red", Line(scanner, text, pos))
        Assert.Equal(value & "=", Line(scanner, text, pos)) ' the closing brace ends the rule
        Assert.Equal(section & "=p ," & key & "=margin," & value & "=0 ", Line(scanner, text, pos))
        Assert.Equal(text.Length, pos)
    End Sub

    ' A comment (opened by the hidden entry 38835) whose line ends with a star keeps its line break: the star takes
    ' only itself, so the carriage return still ends the line.
    <Fact>
    Public Sub IniScannerKeepsTheLineBreakAfterACommentLineEndingWithAStar()
        Dim text = (StringTable.ReadString(38835) & " a *" & vbCr & "b").ToCharArray()
        Dim tokens As List(Of App.IniScanner.Token) = Nothing
        Call New App.IniScanner().Tokenize(text, 0, tokens)
        Dim comment = CInt(App.IniScanner.TokenKind.Comment), blank = CInt(App.IniScanner.TokenKind.Blank), last = CInt(App.IniScanner.TokenKind.Newline)
        Assert.Equal({comment & "=" & StringTable.ReadString(38835) & " a *", blank & "=", comment & "=b", last & "="}, tokens.Select(Function(t) CInt(t.Kind) & "=" & t.Text))
    End Sub

End Class
