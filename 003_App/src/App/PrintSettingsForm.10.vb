Namespace App
Partial Class PrintSettingsForm
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Fills every dialog control from FormatCommand.Options. Out-of-range margins are corrected in
    ''' Options as a side effect.
    ''' </summary>
    Friend Sub LoadOptions()
        Dim message As String = ""
        Dim item As ColorItem
        Dim header As FormatCommand.HeaderLayout
        Dim footer As FormatCommand.FooterLayout
        Try
            Me.Cursor = Cursors.WaitCursor
            ' The range is set before any Value is assigned. Interval must lie in 1 to 20, or the
            ' Value setter throws, the Catch logs it, and the remaining controls stay unloaded.
            With LineSpacingInput
                .Minimum = 1
                .Maximum = 20
                .Increment = 1
            End With
            ' This flag is cleared while the controls are filled. It is set again after the Try,
            ' so it is restored even when loading stops on an exception.
            _isLoaded = False
            FormatCommand.ProcessMessages()
            ' Any alignment not listed falls back to the same radio button as Right.
            Select Case FormatCommand.Options.CollapseSettings.Alignment
                Case FormatCommand.ContentAlignment2.Left : ActualSizeRadio.Checked = True

                Case FormatCommand.ContentAlignment2.Center : FitRadio.Checked = True

                Case FormatCommand.ContentAlignment2.Right : RadioOptionThird.Checked = True

                Case FormatCommand.ContentAlignment2.Top : LandscapeRadio.Checked = True

                Case FormatCommand.ContentAlignment2.Bottom : PortraitRadio.Checked = True

                Case Else : RadioOptionThird.Checked = True
            End Select
            ' An unknown alignment selects the same radio button as Left.
            Select Case FormatCommand.Options.LineNumbering.Alignment
                Case FormatCommand.TextAlignment.Left : CustomRangeRadioButton.Checked = True

                Case FormatCommand.TextAlignment.Center : CurrentPageRadioButton.Checked = True

                Case FormatCommand.TextAlignment.Right : AllPagesRadioButton.Checked = True

                Case Else : CustomRangeRadioButton.Checked = True
            End Select
            FormatCommand.ProcessMessages()
            LoadPrintSettings()
            ' Surrounding spaces are trimmed from the stored theme name before it is matched.
            SelectThemeItem(Trim(FormatCommand.Options.Theme.Name))
            SelectPaperSize(FormatCommand.Options.PageLayout2.PaperKind)
            SelectColorName(FormatCommand.Options.PageLayout2.Margins.ColorName)

            ' NumericUpDown throws when Value is set outside Minimum..Maximum, so each margin is
            ' checked against its own control first. An out-of-range margin is overwritten in
            ' Options with that control's Minimum. For example, with a range of 0 to 10, a stored
            ' 15 becomes 0.
            If FormatCommand.Options.PageLayout2.Margins.Top >= BottomMarginInput.Minimum And FormatCommand.Options.PageLayout2.Margins.Top <= BottomMarginInput.Maximum Then
                BottomMarginInput.Value = FormatCommand.Options.PageLayout2.Margins.Top
            Else
                FormatCommand.Options.PageLayout2.Margins.Top = BottomMarginInput.Minimum
                BottomMarginInput.Value = FormatCommand.Options.PageLayout2.Margins.Top
            End If
            If FormatCommand.Options.PageLayout2.Margins.Bottom >= PointSizeNumeric.Minimum And FormatCommand.Options.PageLayout2.Margins.Bottom <= PointSizeNumeric.Maximum Then
                PointSizeNumeric.Value = FormatCommand.Options.PageLayout2.Margins.Bottom
            Else
                FormatCommand.Options.PageLayout2.Margins.Bottom = PointSizeNumeric.Minimum
                PointSizeNumeric.Value = FormatCommand.Options.PageLayout2.Margins.Bottom
            End If
            If FormatCommand.Options.PageLayout2.Margins.Left >= RightMarginInput.Minimum And FormatCommand.Options.PageLayout2.Margins.Left <= RightMarginInput.Maximum Then
                RightMarginInput.Value = FormatCommand.Options.PageLayout2.Margins.Left
            Else
                FormatCommand.Options.PageLayout2.Margins.Left = RightMarginInput.Minimum
                RightMarginInput.Value = FormatCommand.Options.PageLayout2.Margins.Left
            End If
            If FormatCommand.Options.PageLayout2.Margins.Right >= BottomMarginUpDown.Minimum And FormatCommand.Options.PageLayout2.Margins.Right <= BottomMarginUpDown.Maximum Then
                BottomMarginUpDown.Value = FormatCommand.Options.PageLayout2.Margins.Right
            Else
                FormatCommand.Options.PageLayout2.Margins.Right = BottomMarginUpDown.Minimum
                BottomMarginUpDown.Value = FormatCommand.Options.PageLayout2.Margins.Right
            End If

            ' Each nudge changes Value, so NumericUpDown raises ValueChanged for every margin even
            ' when the loaded value equals the value the control already held.
            BottomMarginInput.Value += 0.1D : BottomMarginInput.Value -= 0.1D
            PointSizeNumeric.Value += 0.1D : PointSizeNumeric.Value -= 0.1D
            RightMarginInput.Value += 0.1D : RightMarginInput.Value -= 0.1D
            BottomMarginUpDown.Value += 0.1D : BottomMarginUpDown.Value -= 0.1D
            ' Each line logs the control's value next to the stored margin it was loaded from.
            FormatCommand.Logger.AppendLog(String.Format(StringTable.ReadString(51147), BottomMarginInput.Value, FormatCommand.Options.PageLayout2.Margins.Top))
            FormatCommand.Logger.AppendLog(String.Format(StringTable.ReadString(51250), PointSizeNumeric.Value, FormatCommand.Options.PageLayout2.Margins.Bottom))
            FormatCommand.Logger.AppendLog(String.Format(StringTable.ReadString(51353), RightMarginInput.Value, FormatCommand.Options.PageLayout2.Margins.Left))
            FormatCommand.Logger.AppendLog(String.Format(StringTable.ReadString(51456), BottomMarginUpDown.Value, FormatCommand.Options.PageLayout2.Margins.Right))

            FormatCommand.ProcessMessages()
            ' Only 1 selects actual size. Zero and any other value select fit to width.
            Select Case FormatCommand.Options.PageLayout2.ScaleMode
                Case 0 : FitToWidthRadioButton.Checked = True
                Case 1 : ActualSizeRadioButton.Checked = True
                Case Else : FitToWidthRadioButton.Checked = True
            End Select
            FormatCommand.ProcessMessages()
            ColorGroupBox.Visible = False
            IncludeHeadersCheckBox.Checked = FormatCommand.Options.LineNumbering.Enabled
            LineSpacingInput.Value = FormatCommand.Options.LineNumbering.Interval
            LineSpacingInput.Enabled = IncludeHeadersCheckBox.Checked
            RangeGroupBox.Enabled = IncludeHeadersCheckBox.Checked
            RangeGroupBox.Enabled = IncludeHeadersCheckBox.Checked
            OptionCheckBox.Checked = FormatCommand.Options.CollapseSettings.IsCollapsed
            FitWidthCheckBox.Checked = FormatCommand.Options.HeaderText.Enabled
            DuplexCheckBox.Checked = FormatCommand.Options.FooterText.Enabled
            DataPathBox.Text = FormatCommand.Options.FooterText.Title
            HeaderInput.Text = FormatCommand.Options.HeaderText.Title
            AutoPreviewCheckBox.Checked = FormatCommand.Options.ConnectingLines.Enabled
            HeaderColorPicker.Enabled = FormatCommand.Options.ConnectingLines.Enabled
            ZoomLabel.Enabled = FormatCommand.Options.ConnectingLines.Enabled
            ColorTargetBox.Enabled = FormatCommand.Options.ConnectingLines.Enabled
            PreviewLabel.Enabled = FormatCommand.Options.ConnectingLines.Enabled
            ShowFooterCheckBox.Checked = FormatCommand.Options.CollapseSettings.ShowFooter
            PrintBackgroundCheckBox.Checked = FormatCommand.Options.CollapseSettings.PrintBackground
            ShowHeaderCheckBox.Checked = FormatCommand.Options.CollapseSettings.ShowHeader
            ShowPreviewCheckBox.Checked = FormatCommand.Options.CollapseSettings.ShowPreview
            FooterTextBox.Text = FormatCommand.Options.Caption

            ' FontItemList must hold at least one item, or Items(0) throws and the rest of the
            ' load is skipped. ElementList has the same rule.
            item = CType(FontItemList.Items(0), ColorItem)
            LoadFontItem(item.Value, Not FormatCommand.IsAddInLoaded2)
            FontItemList.SelectedIndex = 0
            ' The checkbox shows the inverse of ColorMode, while the two pickers below are enabled
            ' directly by ColorMode.
            EmbedFontsCheckBox.Checked = Not FormatCommand.Options.PrintPreviewSettings.ColorMode
            SelectColorUsing(FormatCommand.Options.PrintPreviewSettings.ColorUsing)
            BorderColorPicker.Enabled = FormatCommand.Options.PrintPreviewSettings.ColorMode
            BackgroundColorPicker.Enabled = FormatCommand.Options.PrintPreviewSettings.ColorMode
            BackColorPicker.Color = FormatCommand.Options.AlternateLines.Color
            ScaleNumeric.Value = FormatCommand.Options.AlternateLines.Transparency
            ScaleNumeric.Refresh()
            EnableCheckBox.Checked = FormatCommand.Options.AlternateLines.Show
            BackColorPicker.Enabled = FormatCommand.Options.AlternateLines.Show
            ScaleNumeric.Enabled = FormatCommand.Options.AlternateLines.Show
            CloseButton.Enabled = FormatCommand.Options.AlternateLines.Show
            UnitLabel.Enabled = FormatCommand.Options.AlternateLines.Show
            UnitLabel.Enabled = FormatCommand.Options.AlternateLines.Show
            FormatCommand.ProcessMessages()
            footer = FormatCommand.Options.Layout.Footer
            CollationComboBox.Text = footer.Left.Text
            CenterComboBox.Text = footer.Center.Text
            DuplexComboBox.Text = footer.Right.Text
            header = FormatCommand.Options.Layout.Header
            ScaleComboBox.Text = header.Left.Text
            PaperSizeComboBox.Text = header.Center.Text
            DpiComboBox.Text = header.Right.Text
            FormatCommand.ProcessMessages()
            LineSpacingInput.Value = FormatCommand.Options.LineNumbering.Interval
            FormatCommand.ProcessMessages()
            FilePathTextBox.Text = FormatCommand.Options.PrintOptions.FilePath
            ' At most one button ends up pushed. If Alignment matches none of the three kinds, no
            ' button is pushed.
            AlignmentToolBar.Buttons(0).Pushed = FormatCommand.Options.PrintOptions.Alignment = FormatCommand.ReferenceKind.Project
            AlignmentToolBar.Buttons(1).Pushed = FormatCommand.Options.PrintOptions.Alignment = FormatCommand.ReferenceKind.Assembly
            AlignmentToolBar.Buttons(2).Pushed = FormatCommand.Options.PrintOptions.Alignment = FormatCommand.ReferenceKind.Com
            item = CType(ElementList.Items(0), ColorItem)
            ' The item's Value is converted through CInt before it is cast to SortOrder.
            LoadColorSetting(CType(CInt(item.Value), FormatCommand.SortOrder))

            HeaderColorPicker.Color = FormatCommand.Options.ConnectingLines.Style.Color
            ColorTargetBox.Text = CStr(FormatCommand.Options.ConnectingLines.Style.LineStyle)
            FormatCommand.ProcessMessages()
            PrintReport(False, Defaults.MarkupKind.Standard)

            BoldCheckBox.Checked = FormatCommand.Options.TextStyle.Enabled
            UnderlineCheckBox.Checked = FormatCommand.Options.TextStyle.Underline
            StrikeoutCheckBox.Checked = FormatCommand.Options.TextStyle.Strikeout
            ItalicCheckBox.Checked = FormatCommand.Options.TextStyle.Italic

        Catch sqlex As System.Exception
            Me.Cursor = Cursors.Default
            FormatCommand.LogError(sqlex, message)
        End Try
        _isLoaded = True
        FormatCommand.ProcessMessages()

        Me.Cursor = Cursors.Default
    End Sub

End Class
End Namespace
