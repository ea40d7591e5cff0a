' Loads a preferences object into this form's controls, validates the user's edits and writes them
' back to that same object. The constructor copies each setting into its control and enables each
' text box only while its checkbox is checked. The four SelectionChanged handlers keep that
' pairing as the user toggles. OkCloseButtonClick validates every checked field before it assigns
' anything, so a rejected OK leaves the preferences untouched.
Namespace VScodePrint.CopySourceAsHtml
Public Class CopierPreferencesDialog

    ''' <summary>
    ''' The caller's instance; OK assigns its properties directly instead of returning a copy.
    ''' </summary>
    Private preferences As clsPreferences

    Public Sub New(ByVal preferences As clsPreferences)
        Dim ignore As LinkLabel.Link

        InitializeComponent()

        ' Each Add marks a character range of the label text as clickable (start 46, length 5, and
        ' so on) and attaches a string-table value as LinkData, which CopierUrlLinkLinkClicked
        ' launches; the returned Link is discarded.
        ignore = copierUrlLink.Links.Add(46, 5, App.StringTable.ReadString(79990))
        ignore = copierUrlLink.Links.Add(54, 3, App.StringTable.ReadString(80041))
        ignore = copierUrlLink.Links.Add(60, 3, App.StringTable.ReadString(80124))

        Me.preferences = preferences

        Me.numberLinesCheckBox.Checked = Me.preferences.NumberLines
        ' Formatted with invariant number info, so the text does not depend on the user's culture.
        Me.numberLinesText.Text = Me.preferences.NumberLinesFrom.ToString(System.Globalization.NumberFormatInfo.InvariantInfo)
        ' Each text box is enabled only while its checkbox is checked; the SelectionChanged
        ' handlers below keep this pairing after load.
        Me.numberLinesText.Enabled = Me.preferences.NumberLines
        Me.wrapWordsCheckBox.Checked = Me.preferences.WrapWords
        Me.embedStylesCheckBox.Checked = Me.preferences.EmbedStyles
        Me.stripLineBreaksCheckBox.Checked = Me.preferences.StripLineBreaks
        Me.removeIndentationCheckBox.Checked = Me.preferences.RemoveIndentation

        Me.overrideTabSizeCheckBox.Checked = Me.preferences.OverrideTabSize
        Me.tabSizeText.Text = Me.preferences.TabSize.ToString(System.Globalization.NumberFormatInfo.InvariantInfo)
        Me.tabSizeText.Enabled = Me.preferences.OverrideTabSize

        Me.overrideFontListCheckBox.Checked = Me.preferences.OverrideFontList
        ' Passed through Tools.CleanFontList here too, and OK applies the same function, where a
        ' Nothing result means rejection.
        Me.fontListText.Text = Tools.CleanFontList(Me.preferences.FontList)
        Me.fontListText.Enabled = Me.preferences.OverrideFontList

        Me.overrideFontSizeCheckBox.Checked = Me.preferences.OverrideFontSize
        Me.fontSizeText.Text = Me.preferences.FontSize.ToString(System.Globalization.NumberFormatInfo.InvariantInfo)
        Me.fontSizeText.Enabled = Me.preferences.OverrideFontSize

        ' Styles are shown through Tools.NiceStyle and turned back by Tools.ProperStyle on OK,
        ' with no validation step between.
        Me.fileStyleText.Text = Tools.NiceStyle(Me.preferences.FileStyle)
        Me.lineStyleText.Text = Tools.NiceStyle(Me.preferences.LineStyle)
        Me.blockStyleText.Text = Tools.NiceStyle(Me.preferences.BlockStyle)

        Me.editCopypageMenuCheckbox.Checked = Me.preferences.AddCopyEditMenu
        Me.editCopyNowMenuCheckbox.Checked = Me.preferences.AddCopyNowEditMenu
        Me.contextCopyPageMenuCheckbox.Checked = Me.preferences.AddCopyContextMenu
        Me.contextCopyNowMenuCheckbox.Checked = Me.preferences.AddCopyNowContextMenu

    End Sub

    ''' <summary>
    ''' Checks line numbering, tab size, font list and font size, in that order, and skips any field
    ''' whose checkbox is unchecked. On the first failure it shows an error, focuses the offending
    ''' box and returns with the dialog still open.
    ''' </summary>
    Private Sub OkCloseButtonClick(ByVal sender As Object, ByVal e As System.EventArgs)
        Dim numLinesFrom As Integer = 0
        ' -1 is the invalid sentinel because 0 is a legal tab size; the check is < 0.
        Dim tabSize As Integer = -1
        Dim fontList As String = Nothing
        Dim fontSize As Integer = 0
        Dim file, line, block As String
        file = Nothing
        line = Nothing
        block = Nothing
        If Me.numberLinesCheckBox.Checked Then
            Try
                ' Any parse failure, such as empty text, non-digits or overflow, becomes 0 and is
                ' rejected by the < 1 test. For example "abc" gives 0 and an error, and "5" is
                ' accepted.
                numLinesFrom = Integer.Parse(Me.numberLinesText.Text)
            Catch
                numLinesFrom = 0
            End Try
            If numLinesFrom < 1 Then
                MessageBox.Show(App.StringTable.ReadString(79507), App.StringTable.ReadString(79604), MessageBoxButtons.OK, MessageBoxIcon.Error)
                Dim ignore As Boolean = Me.numberLinesText.Focus
                Return
            End If
        End If

        If Me.overrideTabSizeCheckBox.Checked Then
            Try
                tabSize = Integer.Parse(Me.tabSizeText.Text)
            Catch
                tabSize = -1
            End Try
            ' "0" passes, while "-2" and unparsable text (which becomes -1) are rejected.
            If tabSize < 0 Then
                MessageBox.Show(App.StringTable.ReadString(79615), App.StringTable.ReadString(79604), MessageBoxButtons.OK, MessageBoxIcon.Error)
                Dim ignore As Boolean = Me.tabSizeText.Focus
                Return
            End If
        End If

        If Me.overrideFontListCheckBox.Checked Then
            fontList = Tools.CleanFontList(Me.fontListText.Text)
            ' Nothing from CleanFontList is this dialog's signal that the font list is unusable.
            If fontList Is Nothing Then
                MessageBox.Show(App.StringTable.ReadString(79706), App.StringTable.ReadString(79604), MessageBoxButtons.OK, MessageBoxIcon.Error)
                Dim ignore As Boolean = Me.fontListText.Focus
                Return
            End If
        End If

        If Me.overrideFontSizeCheckBox.Checked Then
            Try
                fontSize = Integer.Parse(Me.fontSizeText.Text)
            Catch
                fontSize = 0
            End Try
            If fontSize < 1 Then
                MessageBox.Show(App.StringTable.ReadString(79850), App.StringTable.ReadString(79604), MessageBoxButtons.OK, MessageBoxIcon.Error)
                Dim ignore As Boolean = Me.fontSizeText.Focus
                Return
            End If
        End If

        file = Tools.ProperStyle(Me.fileStyleText.Text)
        line = Tools.ProperStyle(Me.lineStyleText.Text)
        block = Tools.ProperStyle(Me.blockStyleText.Text)

        ' Assignments start only after every check has passed, so preferences are never partly
        ' updated.
        Me.preferences.NumberLines = Me.numberLinesCheckBox.Checked
        If Me.numberLinesCheckBox.Checked Then
            ' Values are written only for checked fields. An unchecked field keeps its old stored
            ' value, which reappears when the dialog is next opened.
            Me.preferences.NumberLinesFrom = numLinesFrom
        End If
        Me.preferences.WrapWords = Me.wrapWordsCheckBox.Checked
        Me.preferences.EmbedStyles = Me.embedStylesCheckBox.Checked
        Me.preferences.StripLineBreaks = Me.stripLineBreaksCheckBox.Checked
        Me.preferences.RemoveIndentation = Me.removeIndentationCheckBox.Checked
        Me.preferences.OverrideTabSize = Me.overrideTabSizeCheckBox.Checked
        If Me.overrideTabSizeCheckBox.Checked Then
            Me.preferences.TabSize = tabSize
        End If
        Me.preferences.OverrideFontList = Me.overrideFontListCheckBox.Checked
        If Me.overrideFontListCheckBox.Checked Then
            Me.preferences.FontList = fontList
        End If
        Me.preferences.OverrideFontSize = Me.overrideFontSizeCheckBox.Checked
        If Me.overrideFontSizeCheckBox.Checked Then
            Me.preferences.FontSize = fontSize
        End If

        Me.preferences.FileStyle = file
        Me.preferences.LineStyle = line
        Me.preferences.BlockStyle = block

        Me.preferences.AddCopyEditMenu = Me.editCopypageMenuCheckbox.Checked
        Me.preferences.AddCopyNowEditMenu = Me.editCopyNowMenuCheckbox.Checked
        Me.preferences.AddCopyContextMenu = Me.contextCopyPageMenuCheckbox.Checked
        Me.preferences.AddCopyNowContextMenu = contextCopyNowMenuCheckbox.Checked


        ' Lets the code that showed the dialog tell a confirmed close from a cancelled one.
        Me.DialogResult = DialogResult.OK
        Me.Close()
    End Sub

    Private Sub NumberLinesButtonSelectionChanged(ByVal sender As Object, ByVal e As System.EventArgs)
        Me.numberLinesText.Enabled = Me.numberLinesCheckBox.Checked
    End Sub

    Private Sub OverrideTabSizeSelectionChanged(ByVal sender As Object, ByVal e As System.EventArgs)
        Me.tabSizeText.Enabled = Me.overrideTabSizeCheckBox.Checked
    End Sub

    Private Sub OverrideFontListSelectionChanged(ByVal sender As Object, ByVal e As System.EventArgs)
        Me.fontListText.Enabled = Me.overrideFontListCheckBox.Checked
    End Sub

    Private Sub OverrideFontSizeSelectionChanged(ByVal sender As Object, ByVal e As System.EventArgs)
        Me.fontSizeText.Enabled = Me.overrideFontSizeCheckBox.Checked
    End Sub

    Private Sub CopierUrlLinkLinkClicked(ByVal sender As Object, ByVal e As LinkLabelLinkClickedEventArgs)
        ' LinkData is the string-table value attached in the constructor; Process.Start launches
        ' that string.
        Process.Start(DirectCast(e.Link.LinkData, String))
    End Sub

End Class
End Namespace
