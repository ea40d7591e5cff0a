' The copy-as-HTML helpers of VScodePrint.Tools.
Public Class ToolsTests

    <Fact>
    Public Sub CleanFontListTrimsNamesAndDropsEmptyOnes()
        ' Blank names between commas are dropped, and the rest are rejoined with a comma and a
        ' space.
        Assert.Equal("Consolas, Arial", Tools.CleanFontList(" Consolas,, Arial "))
        Assert.Equal("", Tools.CleanFontList(" , ,"))
        ' Nothing stays Nothing instead of becoming an empty string.
        Assert.Null(Tools.CleanFontList(Nothing))
    End Sub

    <Fact>
    Public Sub ProperStyleAndNiceStyleAreEachOthersReverse()
        Dim proper As String = Tools.ProperStyle("color:red;" & vbCrLf & " font-weight:bold")
        ' ProperStyle puts the declarations on one line, each ending in a semicolon. NiceStyle
        ' turns that back into one declaration per line without semicolons.
        Assert.Equal("color:red; font-weight:bold;", proper)
        Assert.Equal("color:red" & vbCrLf & "font-weight:bold" & vbCrLf, Tools.NiceStyle(proper))
    End Sub

    <Fact>
    Public Sub GetWhitespaceGivesOneCharacterPerSpace()
        Assert.Equal("", Tools.GetWhitespace(False, False, 0, 4))
        Assert.Equal(" ", Tools.GetWhitespace(False, False, 1, 4))
        ' Nine spaces still give nine characters when the first flag is set.
        Assert.Equal(9, Tools.GetWhitespace(True, False, 9, 4).Length)
    End Sub

    <Fact>
    Public Sub HtmlEncodeEscapesMarkup()
        Assert.Equal("&lt;a href=&quot;x&quot;&gt;&amp;", Tools.HtmlEncode("<a href=""x"">&"))
    End Sub

End Class
