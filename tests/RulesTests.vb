' Rules of the add-in that run without its start-up (FormatCommand cannot initialise here: README).
Public Class RulesTests

    ''' <summary>
    ''' Builds the token list that ParseTokens reads: one PrintNode of kind Other per title, so "{"
    ''' and "}" are told apart by title alone.
    ''' </summary>
    Private Shared Function Nodes(ParamArray titles() As String) As ArrayList
        Dim list As New ArrayList
        For Each t In titles
            list.Add(New FormatCommand.PrintNode(FormatCommand.ItemKind.Other, t, False, False))
        Next
        Return list
    End Function

    ''' <summary>
    ''' Flattens the analyser's answer into one string, checked in the order open, both, close, then
    ''' the indent change before and after the line; for example OpensBlock with IndentBefore 0 and
    ''' IndentAfter 1 gives "open0/1", and no options at all gives "none".
    ''' </summary>
    Private Shared Function Decide(options As RenderOptions) As String
        If options Is Nothing Then Return "none"
        Return If(options.OpensBlock, "open", If(options.ClosesAndOpensBlock, "both", If(options.ClosesBlock, "close", "?"))) & options.IndentBefore & "/" & options.IndentAfter
    End Function

    <Fact>
    Public Sub ConnectionAnalyserOpensAndClosesBlocksByKeywordOrBrace()
        Dim analyser As New ConnectionAnalyser()
        Dim vb = Function(line As String) Decide(analyser.ParseConnection(New SortedList, 1, line, New ArrayList, False, False, False))
        Assert.Equal("open0/1", vb("Public Shared Function F(x As Integer) As Integer"))
        Assert.Equal("open0/1", vb("If x > 1 Then ' a comment"))
        ' A one-line If has its statement after Then, so it opens no block.
        Assert.Equal("none", vb("If x > 1 Then y = 2"))
        Assert.Equal("both-1/1", vb("ElseIf x = 0 Then"))
        Assert.Equal("close-1/0", vb("End If"))
        Assert.Equal("none", vb("MustOverride Sub G()"))
        ' Keywords inside a string literal or after the comment quote do not count.
        Assert.Equal("none", vb("x = ""If"" ' End If"))

        ' The same decision for C# tokens; the last argument marks the line as inside a comment,
        ' where a brace opens nothing.
        Dim c = Function(nodes As ArrayList, inComment As Boolean) Decide(analyser.ParseTokens(Defaults.MarkupKind.CSharp, nodes, 0, 0, inComment))
        Assert.Equal("open0/1", c(Nodes("if", "(", "x", ")", "{"), False))
        Assert.Equal("both-1/1", c(Nodes("}", "else", "{"), False))
        Assert.Equal("close-1/0", c(Nodes("}"), False))
        ' A brace opened and closed on the same line leaves the indent unchanged.
        Assert.Equal("none", c(Nodes("{", "x", "}"), False))
        Assert.Equal("none", c(Nodes("{"), True))

        Dim items = Nodes(" ", "  ", "End", " ")
        ConnectionAnalyser.SkipWhitespace(items)
        Assert.Equal(2, items.Count)
    End Sub

    <Fact>
    Public Sub LicenceKeysOfTheWrongShapeOrMadeUpAreRefused()
        Dim sep = StringTable.ReadString(20587) ' the key's segment separator (hidden)
        ' Five four-character segments: the right shape for a key, but the values are made up.
        Dim madeUp = String.Join(sep, {"12AB", "34CD", "1028", "56EF", "789A"})
        Dim validator As New LicenseValidator()
        Assert.False(validator.CheckLicense("12AB-34CD", "user"))
        Assert.False(validator.CheckLicense(madeUp, "user"))

        ' Any raised event is recorded, so an empty list shows that neither rejected key changed
        ' the user or the product code.
        Dim raised As New List(Of String)
        Dim registration As New LicenseValidator2()
        AddHandler registration.UserChanged, Sub(ByRef u As String) raised.Add("user")
        AddHandler registration.ProductCodeChanged, Sub(ByRef c As ValidationConstants.ResultCode) raised.Add(c.ToString())
        registration.ValidateKey("user", "not a key")
        registration.ValidateKey("user", madeUp)
        Assert.Empty(raised)
    End Sub

    <Fact>
    Public Sub MailFieldsAreUrlEncodedWithTwoHexDigitsAndQuotesDropped()
        Using mail As New SendMailForm(), report As New MessageComposer.MessageForm()
            ' Both encoders must agree on every case below.
            For Each encode In {New Func(Of String, String)(AddressOf mail.UrlEncode), AddressOf report.UrlEncodeField}
                ' Outer spaces are trimmed, and each other special character becomes "%" with two
                ' upper-case hex digits.
                Assert.Equal("a%20b%40c%2Ed%09e", encode("  a b@c.d" & vbTab & "e "))
                Assert.Equal("say%3Fhi", encode("say?""hi"""))
                ' A character above the ASCII range is encoded by its Asc value in the current
                ' code page, not as UTF-8 bytes.
                Assert.Equal("%" & Hex(Asc("é"c)), encode("é"))
            Next
        End Using
    End Sub

    ' An error raised while the message resources are not loaded (FormatCommand.Messages is Nothing) still shows the
    ' error report (FormatCommand.LogError), with the error in its body.
    <Fact>
    Public Sub TheErrorReportShowsWhileTheMessagesAreNotLoaded()
        FormatCommand.Messages = Nothing
        FormatCommand.IsReportClosed = False
        Using timer As Timer = StartClosingModalForms(), mail As New SendMailForm()
            mail.ShowErrorReport(New Exception("Disk full"), "Save")
            Assert.Contains("Disk full", mail.BodyTextBox.Text)
        End Using
    End Sub

    ' A header or footer field that holds the new-line token prints as two lines (FormatCommand.BuildFooter, as the print jobs call it).
    <Fact>
    Public Sub TheNewLineTokenOfAFooterFieldBecomesALineBreak()
        FormatCommand.Messages = New VScodePrint.clsMessages()
        FormatCommand.Options = New DocumentPropertySync()
        Dim newLine As String = FormatCommand.Messages.GetTextByEnum(FormatCommand.SymbolKind.Token, "@{nuova riga}@")
        ' The centre and right fields are emptied, so only the left field's text is in the output.
        FormatCommand.Options.HeaderFooter.Footer.Left.Value = "Page" & newLine & "Total"
        FormatCommand.Options.HeaderFooter.Footer.Center.Value = ""
        FormatCommand.Options.HeaderFooter.Footer.Right.Value = ""
        ' The token becomes vbCrLf, and the output ends in "\\".
        Assert.Equal("Page" & vbCrLf & "Total\\", FormatCommand.BuildFooter())
    End Sub

End Class
