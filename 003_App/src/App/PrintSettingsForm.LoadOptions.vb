' LoadOptions copies the shared FormatCommand.Options into this dialog's controls, one group of
' settings after another. The option values drive radio buttons, check boxes, numeric inputs,
' combo boxes, color pickers and toolbar buttons. Margins outside their control's range are
' written back into Options as that control's Minimum, so loading can change the stored options.
' The loaded margins are logged, and FormatCommand.ProcessMessages is called between groups.
' _isLoaded is False for the whole load and set True afterwards, whether the load finished or an
' exception ended it.
Namespace App
Partial Class PrintSettingsForm
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' The wait cursor is shown during the load and restored on both the normal and the exception
    ''' path.
    ''' </summary>
    Friend Sub LoadOptions()
        ' message is never filled here, so LogError always receives an empty string from this
        ' method.
        Dim message As String = ""
        Dim item As ColorItem
        Dim header As FormatCommand.HeaderLayout
        Dim footer As FormatCommand.FooterLayout
        Try
            Me.Cursor = Cursors.WaitCursor
            ' The range is set before any Value is assigned, because NumericUpDown rejects a Value
            ' outside Minimum..Maximum. An Interval outside 1..20 at the later assignments throws,
            ' and the Catch then skips the rest of the load.
            With LineSpacingInput
                .Minimum = 1
                .Maximum = 20
                .Increment = 1
            End With
            _isLoaded = False
            FormatCommand.ProcessMessages()
            ' Five alignments map to five radio buttons. Right and any unlisted value both check
            ' RadioOptionThird.
            Select Case FormatCommand.Options.Palette.Alignment
                Case FormatCommand.ContentAlignment2.Left : ActualSizeRadio.Checked = True

                Case FormatCommand.ContentAlignment2.Center : FitRadio.Checked = True

                Case FormatCommand.ContentAlignment2.Right : RadioOptionThird.Checked = True

                Case FormatCommand.ContentAlignment2.Top : LandscapeRadio.Checked = True

                Case FormatCommand.ContentAlignment2.Bottom : PortraitRadio.Checked = True

                Case Else : RadioOptionThird.Checked = True
            End Select
            ' Left and any unlisted style both check CustomRangeRadioButton.
            Select Case FormatCommand.Options.Scaling.Style
                Case FormatCommand.TextAlignment.Left : CustomRangeRadioButton.Checked = True

                Case FormatCommand.TextAlignment.Center : CurrentPageRadioButton.Checked = True

                Case FormatCommand.TextAlignment.Right : AllPagesRadioButton.Checked = True

                Case Else : CustomRangeRadioButton.Checked = True
            End Select
            FormatCommand.ProcessMessages()
            LoadPrintSettings()
            ' The theme name is trimmed of leading and trailing spaces before it is matched.
            SelectThemeItem(Trim(FormatCommand.Options.Theme.Name))
            SelectPaperSize(FormatCommand.Options.PageSetup.PaperSize)
            SelectColorName(FormatCommand.Options.PageSetup.PageMargins.Unit)

            ' The Top margin is shown in BottomMarginInput. A value outside the control's range
            ' replaces the stored option with the control's Minimum. For example, with a range of
            ' 0 to 50, a stored Top of 80 becomes 0 in both Options and the control.
            If FormatCommand.Options.PageSetup.PageMargins.Top >= BottomMarginInput.Minimum And FormatCommand.Options.PageSetup.PageMargins.Top <= BottomMarginInput.Maximum Then
                BottomMarginInput.Value = FormatCommand.Options.PageSetup.PageMargins.Top
            Else
                FormatCommand.Options.PageSetup.PageMargins.Top = BottomMarginInput.Minimum
                BottomMarginInput.Value = FormatCommand.Options.PageSetup.PageMargins.Top
            End If
            ' Same rule for the Bottom margin, range-checked against PointSizeNumeric.
            If FormatCommand.Options.PageSetup.PageMargins.Bottom >= PointSizeNumeric.Minimum And FormatCommand.Options.PageSetup.PageMargins.Bottom <= PointSizeNumeric.Maximum Then
                PointSizeNumeric.Value = FormatCommand.Options.PageSetup.PageMargins.Bottom
            Else
                FormatCommand.Options.PageSetup.PageMargins.Bottom = PointSizeNumeric.Minimum
                PointSizeNumeric.Value = FormatCommand.Options.PageSetup.PageMargins.Bottom
            End If
            ' Same rule for the Left margin, range-checked against RightMarginInput.
            If FormatCommand.Options.PageSetup.PageMargins.Left >= RightMarginInput.Minimum And FormatCommand.Options.PageSetup.PageMargins.Left <= RightMarginInput.Maximum Then
                RightMarginInput.Value = FormatCommand.Options.PageSetup.PageMargins.Left
            Else
                FormatCommand.Options.PageSetup.PageMargins.Left = RightMarginInput.Minimum
                RightMarginInput.Value = FormatCommand.Options.PageSetup.PageMargins.Left
            End If
            ' Same rule for the Right margin, range-checked against BottomMarginUpDown.
            If FormatCommand.Options.PageSetup.PageMargins.Right >= BottomMarginUpDown.Minimum And FormatCommand.Options.PageSetup.PageMargins.Right <= BottomMarginUpDown.Maximum Then
                BottomMarginUpDown.Value = FormatCommand.Options.PageSetup.PageMargins.Right
            Else
                FormatCommand.Options.PageSetup.PageMargins.Right = BottomMarginUpDown.Minimum
                BottomMarginUpDown.Value = FormatCommand.Options.PageSetup.PageMargins.Right
            End If

            ' Each nudge changes Value, so NumericUpDown raises ValueChanged for every margin even
            ' when the loaded value equals the value the control already held.
            ' Value may not pass Maximum, so each range is widened by the nudge while it runs; a margin at the
            ' top of its range then loads like any other, and the rest of the dialog after it.
            BottomMarginInput.Maximum += 0.1D : PointSizeNumeric.Maximum += 0.1D : RightMarginInput.Maximum += 0.1D : BottomMarginUpDown.Maximum += 0.1D
            ' Trace: a Value of 10 with Maximum 10 (now 10.1) goes to 10.1 and back to 10, so each
            ' control ends on the value it was given.
            BottomMarginInput.Value += 0.1D : BottomMarginInput.Value -= 0.1D
            PointSizeNumeric.Value += 0.1D : PointSizeNumeric.Value -= 0.1D
            RightMarginInput.Value += 0.1D : RightMarginInput.Value -= 0.1D
            BottomMarginUpDown.Value += 0.1D : BottomMarginUpDown.Value -= 0.1D
            ' Maximum goes back to its earlier value. Every Value is already back at or below it,
            ' so this cannot throw.
            BottomMarginInput.Maximum -= 0.1D : PointSizeNumeric.Maximum -= 0.1D : RightMarginInput.Maximum -= 0.1D : BottomMarginUpDown.Maximum -= 0.1D
            ' Each log line pairs a control's Value with the option it came from, via a
            ' two-argument format string read from StringTable.
            FormatCommand.Logger.AppendLog(String.Format(StringTable.ReadString(51147), BottomMarginInput.Value, FormatCommand.Options.PageSetup.PageMargins.Top))
            FormatCommand.Logger.AppendLog(String.Format(StringTable.ReadString(51250), PointSizeNumeric.Value, FormatCommand.Options.PageSetup.PageMargins.Bottom))
            FormatCommand.Logger.AppendLog(String.Format(StringTable.ReadString(51353), RightMarginInput.Value, FormatCommand.Options.PageSetup.PageMargins.Left))
            FormatCommand.Logger.AppendLog(String.Format(StringTable.ReadString(51456), BottomMarginUpDown.Value, FormatCommand.Options.PageSetup.PageMargins.Right))

            FormatCommand.ProcessMessages()
            ' Only ActualSize, as the size handler stores it, selects actual size. Any other value selects fit to width.
            Select Case FormatCommand.Options.PageSetup.SizeMode
                Case 0 : FitToWidthRadioButton.Checked = True
                Case FormatCommand.MeasureUnit.ActualSize : ActualSizeRadioButton.Checked = True
                Case Else : FitToWidthRadioButton.Checked = True
            End Select
            FormatCommand.ProcessMessages()
            ColorGroupBox.Visible = False
            ' The line-spacing input and RangeGroupBox are enabled only when line numbering is on,
            ' following the check box just set.
            IncludeHeadersCheckBox.Checked = FormatCommand.Options.LineNumbering.Enabled
            LineSpacingInput.Value = FormatCommand.Options.LineNumbering.Interval
            LineSpacingInput.Enabled = IncludeHeadersCheckBox.Checked
            RangeGroupBox.Enabled = IncludeHeadersCheckBox.Checked
            RangeGroupBox.Enabled = IncludeHeadersCheckBox.Checked
            OptionCheckBox.Checked = FormatCommand.Options.CollapseSettings.IsCollapsed
            FitWidthCheckBox.Checked = FormatCommand.Options.HeaderText.Enabled
            DuplexCheckBox.Checked = FormatCommand.Options.FooterText.Enabled
            ' FooterText.Title goes to DataPathBox and HeaderText.Title to HeaderInput.
            DataPathBox.Text = FormatCommand.Options.FooterText.Title
            HeaderInput.Text = FormatCommand.Options.HeaderText.Title
            ' All four connecting-line controls are enabled only when ConnectingLines is enabled.
            AutoPreviewCheckBox.Checked = FormatCommand.Options.ConnectingLines.Enabled
            HeaderColorPicker.Enabled = FormatCommand.Options.ConnectingLines.Enabled
            ZoomLabel.Enabled = FormatCommand.Options.ConnectingLines.Enabled
            ColorTargetBox.Enabled = FormatCommand.Options.ConnectingLines.Enabled
            PreviewLabel.Enabled = FormatCommand.Options.ConnectingLines.Enabled
            ShowFooterCheckBox.Checked = FormatCommand.Options.CollapseSettings.ShowFooter
            PrintBackgroundCheckBox.Checked = FormatCommand.Options.CollapseSettings.PrintBackground
            ShowHeaderCheckBox.Checked = FormatCommand.Options.CollapseSettings.ShowHeader
            ShowPreviewCheckBox.Checked = FormatCommand.Options.CollapseSettings.ShowPreview
            FooterTextBox.Text = FormatCommand.Options.DocumentTitle

            ' The first FontItemList entry is loaded before it is selected. This needs at least
            ' one item, or the cast throws and the Catch ends the load. The second argument is
            ' True unless SuppressOptionEvents is set.
            item = CType(FontItemList.Items(0), ColorItem)
            LoadFontItem(item.Value, Not FormatCommand.SuppressOptionEvents)
            FontItemList.SelectedIndex = 0
            ' EmbedFontsCheckBox shows the inverse of ColorMode, while the two color pickers are
            ' enabled by ColorMode itself.
            EmbedFontsCheckBox.Checked = Not FormatCommand.Options.Fonts.ColorMode
            SelectColorUsing(FormatCommand.Options.Fonts.ColorUsing)
            BorderColorPicker.Enabled = FormatCommand.Options.Fonts.ColorMode
            BackgroundColorPicker.Enabled = FormatCommand.Options.Fonts.ColorMode
            ' The alternate-line color and intensity are loaded first. Their controls are then
            ' enabled or disabled together by IsEnabled.
            BackColorPicker.Color = FormatCommand.Options.AlternateLines.Color
            ScaleNumeric.Value = FormatCommand.Options.AlternateLines.Intensity
            ScaleNumeric.Refresh()
            EnableCheckBox.Checked = FormatCommand.Options.AlternateLines.IsEnabled
            BackColorPicker.Enabled = FormatCommand.Options.AlternateLines.IsEnabled
            ScaleNumeric.Enabled = FormatCommand.Options.AlternateLines.IsEnabled
            CloseButton.Enabled = FormatCommand.Options.AlternateLines.IsEnabled
            UnitLabel.Enabled = FormatCommand.Options.AlternateLines.IsEnabled
            UnitLabel.Enabled = FormatCommand.Options.AlternateLines.IsEnabled
            FormatCommand.ProcessMessages()
            ' Footer left, center and right go to three combo boxes. The header parts follow in
            ' the same order to three others.
            footer = FormatCommand.Options.HeaderFooter.Footer
            CollationComboBox.Text = footer.Left.Value
            CenterComboBox.Text = footer.Center.Value
            DuplexComboBox.Text = footer.Right.Value
            header = FormatCommand.Options.HeaderFooter.Header
            ScaleComboBox.Text = header.Left.Value
            PaperSizeComboBox.Text = header.Center.Value
            DpiComboBox.Text = header.Right.Value
            FormatCommand.ProcessMessages()
            ' Interval is assigned to the spacing input a second time, after the header and footer
            ' fields. It is under the same 1..20 range rule.
            LineSpacingInput.Value = FormatCommand.Options.LineNumbering.Interval
            FormatCommand.ProcessMessages()
            FilePathTextBox.Text = FormatCommand.Options.PrintOptions.ImageFolder
            ' A button is pushed only when Alignment equals its value. Any other alignment leaves
            ' all three buttons unpushed.
            AlignmentToolBar.Buttons(0).Pushed = FormatCommand.Options.PrintOptions.Alignment = FormatCommand.ReferenceKind.Left
            AlignmentToolBar.Buttons(1).Pushed = FormatCommand.Options.PrintOptions.Alignment = FormatCommand.ReferenceKind.Center
            AlignmentToolBar.Buttons(2).Pushed = FormatCommand.Options.PrintOptions.Alignment = FormatCommand.ReferenceKind.Right
            ' The first ElementList item's Value is converted to Integer and then to SortOrder.
            ' The list must not be empty.
            item = CType(ElementList.Items(0), ColorItem)
            LoadColorSetting(CType(CInt(item.Value), FormatCommand.SortOrder))

            HeaderColorPicker.Color = FormatCommand.Options.ConnectingLines.Pen.Color
            ' The pen width is shown as text through CStr, so it follows the current culture's
            ' number format.
            ColorTargetBox.Text = CStr(FormatCommand.Options.ConnectingLines.Pen.Width)
            FormatCommand.ProcessMessages()
            PrintReport(False, Defaults.MarkupKind.Standard)

            ' Each font style flag maps to its own check box, independently of the others.
            BoldCheckBox.Checked = FormatCommand.Options.FontStyleFlags.IsBold
            UnderlineCheckBox.Checked = FormatCommand.Options.FontStyleFlags.IsUnderline
            StrikeoutCheckBox.Checked = FormatCommand.Options.FontStyleFlags.IsStrikeout
            ItalicCheckBox.Checked = FormatCommand.Options.FontStyleFlags.IsItalic

        Catch ex As System.Exception
            ' On failure the remaining assignments are skipped. Controls set so far keep their new
            ' values, and margins already clamped stay changed in Options.
            Me.Cursor = Cursors.Default
            FormatCommand.LogError(ex, message)
        End Try
        ' Reached after success and after a caught exception alike, so the dialog is always marked
        ' as loaded.
        _isLoaded = True
        FormatCommand.ProcessMessages()

        Me.Cursor = Cursors.Default
    End Sub

End Class
End Namespace
