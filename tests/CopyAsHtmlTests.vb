' The copy-as-HTML preferences dialog: it shows the preferences and OK writes them back.
Public Class CopyAsHtmlTests

    <Fact>
    Public Sub PreferencesDialogOkWritesTheShownValuesBackInTheirStoredForm()
        Dim prefs As New clsPreferences With {
            .NumberLines = True, .NumberLinesFrom = 5, .OverrideFontList = True, .FontList = " Consolas,, Arial ",
            .OverrideTabSize = True, .TabSize = 0, .FileStyle = "color:red;font-weight:bold", .AddCopyEditMenu = True}
        Using dialog As New CopySourceAsHtml.CopierPreferencesDialog(prefs)
            dialog.Show()
            CType(dialog.AcceptButton, Button).PerformClick()
            Assert.Equal(DialogResult.OK, dialog.DialogResult)
        End Using
        Assert.True(prefs.NumberLines)
        Assert.Equal(5, prefs.NumberLinesFrom)
        Assert.Equal(0, prefs.TabSize)
        Assert.Equal("Consolas, Arial", prefs.FontList)
        Assert.Equal("color:red; font-weight:bold;", prefs.FileStyle)
        Assert.True(prefs.AddCopyEditMenu)
    End Sub

    ' The clipboard helpers beside SetHtml: GetSource gives back the plain string on the clipboard.
    <Fact>
    Public Sub GetSourceReturnsThePlainStringOnTheClipboard()
        Clipboard.SetDataObject(New DataObject(DataFormats.StringFormat, "Public Sub Go()"), True)
        Assert.Equal("Public Sub Go()", VScodePrint.clsClipboard.GetSource())
    End Sub

End Class
