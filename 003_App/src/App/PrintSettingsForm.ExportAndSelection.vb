' Exports the print settings to a user-chosen file and fills the form's controls from stored
' format options. The three Select helpers share one lookup: scan a combo's ColorItem entries for
' a matching Value, and fall back to the first entry when none matches. LoadColorSetting and
' LoadFontItem copy one stored entry into the controls while a flag is raised, and both lower that
' flag on the error path as well. LoadFontItem then refreshes the preview and, unless told not to,
' reprints.
Imports BelveNex.PrintPreview

Namespace App
Partial Friend Class PrintSettingsForm
    Inherits System.Windows.Forms.Form

#Region "Methods"

    ''' <summary>
    ''' Asks the user for a target path and saves the settings file there; cancelling the dialog
    ''' writes nothing.
    ''' </summary>
    Private Sub ExportToFile()
        Dim errorInfo As String = ""
        Dim fileName As String = ""
        Try
            FormatCommand.Logger.BeginAction(StringTable.ReadString(27930), StringTable.ReadString(35940), "")
            With SaveDialog
                .Filter = StringTable.ReadString(50949)
                ' FilterIndex is 1-based, so this preselects the second description/pattern pair
                ' in the filter string.
                .FilterIndex = 2
                .DefaultExt = StringTable.ReadString(40091)
                .CheckPathExists = True
                .FileName = StringTable.ReadString(8289)
                If .ShowDialog() = System.Windows.Forms.DialogResult.OK Then
                    ' fileName is set only when the user confirms, so the save call runs only
                    ' after OK.
                    fileName = .FileName
                    FormatCommand.Options.SaveSettingsFile(StringTable.ReadString(51044), fileName)
                End If
            End With
        Catch ex As Exception
            FormatCommand.LogError(ex, errorInfo)
        End Try
    End Sub

    ''' <summary>
    ''' Selects by equality between the combo's items and the given string.
    ''' </summary>
    Private Sub SelectThemeItem(ByVal itemName As String)
        PaperSizeComboBox2.SelectedItem = itemName
    End Sub

    ''' <summary>
    ''' Selects the first ColorItem whose Value equals colorUsing; with no match, the first item is
    ''' selected.
    ''' </summary>
    Private Sub SelectColorUsing(ByVal colorUsing As enColorUsing)
        Dim i As Integer
        Dim item As ColorItem
        For i = 0 To ColorUsingCombo.Items.Count - 1
            item = CType(ColorUsingCombo.Items(i), ColorItem)
            If item.Value = colorUsing Then Exit For
        Next
        ' With 3 items and no match, the loop ends with i = 3, which equals Count, so i resets to
        ' 0. With 0 items, i is also 0 and equals Count, so the next line selects nothing.
        If i = ColorUsingCombo.Items.Count Then i = 0
        If ColorUsingCombo.Items.Count > 0 Then ColorUsingCombo.SelectedIndex = i
    End Sub

    ''' <summary>
    ''' Same lookup and fallback as SelectColorUsing, applied to ColorNameCombo and matched by name.
    ''' </summary>
    Private Sub SelectColorName(ByVal colorName As String)
        Dim i As Integer
        Dim item As ColorItem
        For i = 0 To ColorNameCombo.Items.Count - 1
            item = CType(ColorNameCombo.Items(i), ColorItem)
            If item.Value = colorName Then Exit For
        Next
        If i = ColorNameCombo.Items.Count Then i = 0
        If ColorNameCombo.Items.Count > 0 Then ColorNameCombo.SelectedIndex = i
    End Sub

    ''' <summary>
    ''' Same lookup and fallback, applied to FontComboBox and matched against a PaperKind value.
    ''' </summary>
    Private Sub SelectPaperSize(ByVal paperSize As System.Drawing.Printing.PaperKind)
        Dim i As Integer
        Dim item As ColorItem
        For i = 0 To FontComboBox.Items.Count - 1
            item = CType(FontComboBox.Items(i), ColorItem)
            If item.Value = paperSize Then Exit For
        Next
        If i = FontComboBox.Items.Count Then i = 0
        If FontComboBox.Items.Count > 0 Then FontComboBox.SelectedIndex = i
    End Sub
    Private Sub LoadColorSetting(ByVal order As _
    FormatCommand.SortOrder)
        Dim format As FormatCommand.ElementFormat
        Dim errorInfo As String = ""
        Try
            FormatCommand.Logger.BeginAction(StringTable.ReadString(27930), StringTable.ReadString(51093), "")
            ' Raised while the controls are filled from the stored format and lowered after the
            ' last of them is set, or when filling them fails.
            _suppressRefresh = True
            ' The stored entry for this sort order decides which radio button is checked and
            ' whether ColorGroupBox3 shows.
            format = FormatCommand.Options.Entries(order)
            If format.Alignment = FormatCommand.PageAlignment.Left Then
                AllPagesRadio.Checked = True
                MonochromeRadio.Checked = False
                ColorGroupBox3.Visible = True
                ' CInt rounds the pen width to the nearest integer, with halves going to the even
                ' value. For example, 1.6 gives 2 and 2.5 gives 2.
                ColorLevelCombo.Text = CInt(format.Pen.Width)
                ElementColorPicker.Color = format.Pen.Color
                ColorLevelCombo.Refresh()
            ElseIf format.Alignment = FormatCommand.PageAlignment.Right Then
                AllPagesRadio.Checked = False
                MonochromeRadio.Checked = False
                GrayscaleRadio.Checked = True
                ColorGroupBox3.Visible = False
                ColorLevelCombo.Refresh()
            Else
                AllPagesRadio.Checked = False
                MonochromeRadio.Checked = True
                ColorGroupBox3.Visible = False

            End If
            _suppressRefresh = False
        Catch ex As Exception
            _suppressRefresh = False
            FormatCommand.LogError(ex, errorInfo)
        End Try
    End Sub

    Private Sub LoadFontItem(ByVal fontName As String,
    Optional ByVal updatePrint As Boolean = True)
        Dim fontItem As clsFontItem
        Dim errorInfo As String = ""
        ' Records whether this call raised IsUpdating, so the Catch lowers only a flag this call
        ' set itself.
        Dim ownsUpdate As Boolean = False
        Try
            FormatCommand.Logger.BeginAction(StringTable.ReadString(27930), StringTable.ReadString(51122), "")
            ' If an update is already running, the whole body is skipped, including the preview
            ' and print steps.
            If Not FormatCommand.IsUpdating Then
                FormatCommand.IsUpdating = True
                ownsUpdate = True
                ' Custom colour usage reads the font from CustomFontItems; every other mode reads
                ' it from EditorFontItems.
                If FormatCommand.Options.Fonts.ColorUsing = enColorUsing.Custom Then
                    fontItem =
                    FormatCommand.Options.Fonts.CustomFontItems.Font(fontName)
                Else
                    fontItem =
                    FormatCommand.Options.Fonts.EditorFontItems.Font(fontName)
                End If
                With fontItem
                    Dim text As String
                    Dim index As Integer
                    text = Trim(.Name)
                    ' FindString returns -1 when no item starts with the text, so the next line
                    ' falls back to the first entry.
                    index = EncodingComboBox.FindString(text)
                    EncodingComboBox.SelectedIndex = index
                    If EncodingComboBox.SelectedIndex = -1 Then EncodingComboBox.SelectedIndex = 0
                    text = .Size
                    index = FontSizeBox.FindString(text)
                    ' The size has no fallback, so a size not found leaves the index at -1 and
                    ' clears the selection.
                    FontSizeBox.SelectedIndex = index
                End With
                FileNameLabel.Visible = True
                DestinationLabel.Visible = True
                With fontItem
                    BoldCheck.Checked = .Bold
                    BorderColorPicker.Color = FormatCommand.ParseColor(.Foreground)
                    BackgroundColorPicker.Color = FormatCommand.ParseColor(.Background)
                    FontOptionsPanel.Enabled = Not .ShowDisabled
                End With
                ' The flag and ownsUpdate are both cleared before the preview and print steps. A
                ' failure in those steps therefore leaves IsUpdating as it already is.
                FormatCommand.IsUpdating = False
                ownsUpdate = False
                FormatCommand.ProcessMessages()
                UpdatePreview()
                ' Passing updatePrint as False refreshes only the preview.
                If updatePrint Then PrintReport(False, Defaults.MarkupKind.Normal)
            End If
        Catch ex As Exception
            If ownsUpdate Then FormatCommand.IsUpdating = False
            FormatCommand.LogError(ex, errorInfo)
        End Try
    End Sub

#End Region

#Region "Fields"

#End Region

End Class
End Namespace
