' Event handlers for the font and option pages of the print settings form. They copy each
' control's new value into FormatCommand.Options, and most of them then call PrintReport so the
' preview is rebuilt with the change. Every handler except DrawFontItem first checks the shared
' FormatCommand.SuppressOptionEvents flag, and does nothing to the options while it is True. The
' font handlers work on the entries selected in FontItemList. They use Options.Fonts.ColorUsing to
' choose which font collections to update. Handlers wrapped in Try pass their errors to
' FormatCommand.LogError instead of letting them escape the form.
Imports C1.Win.C1Report
Imports EnvDTE
Imports Microsoft.VisualStudio.CommandBars
Imports BelveNex.SolutionEnumerator
Imports BelveNex.Outlines
Imports BelveNex.PrintPreview
Namespace App
Partial Friend Class PrintSettingsForm
    Inherits Form

#Region "Font Page Events"
    ''' <summary>
    ''' Sets the size of the selected font entries from FontSizeBox.Text. Because CInt parses the
    ''' text, a non-numeric size throws before any font changes, and the Catch logs it.
    ''' </summary>
    Private Sub ApplyFontSize(ByVal sender As Object, ByVal e As System.EventArgs)
        Dim ErrLoc As String = ""
        Try
            ' The action is logged before the suppression check, so it is recorded even when the
            ' handler then changes nothing.
            FormatCommand.Logger.BeginAction(StringTable.ReadString(27930), StringTable.ReadString(48632), "")

            ' Every handler here does nothing while SuppressOptionEvents is True. Several set it
            ' around their own updates so that events raised in the meantime are ignored.
            If FormatCommand.SuppressOptionEvents = False Then
                'Apply font size
                Dim itm2 As ColorItem
                Dim FontItem As clsFontItem
                ' Nothing is resized or printed while FormatCommand.FontMode is True.
                If FormatCommand.FontMode = False Then
                    FontItem = Nothing
                    ' When ColorUsing is not Log, only the single SelectedItem is changed, in both
                    ' EditorFontItems and CustomFontItems, which keeps the two collections in
                    ' step. In Log mode, every selected item is changed, but only in
                    ' CustomFontItems.
                    If FormatCommand.Options.Fonts.ColorUsing <> enColorUsing.Log Then
                        itm2 = CType(FontItemList.SelectedItem, ColorItem)
                        FontItem = FormatCommand.Options.Fonts.EditorFontItems.Font(itm2.Value)
                        ' CInt uses banker's rounding on fractional text, so "10.5" becomes 10 and
                        ' "11.5" becomes 12.
                        FontItem.Size = CInt(FontSizeBox.Text)
                        FontItem = FormatCommand.Options.Fonts.CustomFontItems.Font(itm2.Value)
                        FontItem.Size = CInt(FontSizeBox.Text)
                    Else
                        Dim enm As IDictionaryEnumerator
                        enm = FormatCommand.Options.Fonts.CustomFontItems.GetEnumerator

                        ' After the loop, FontItem holds the last selected entry, and only that
                        ' entry's isCodeFont decides whether the code-font groups below are
                        ' resized too.
                        For Each itm2 In FontItemList.SelectedItems
                            FontItem = FormatCommand.Options.Fonts.CustomFontItems.Font(itm2.Value)
                            FontItem.Size = CInt(FontSizeBox.Text)
                        Next

                        If FontItem.isCodeFont = True Then
                            ' _controlGroups is walked with a one-based index. Each element is the
                            ' argument to a property of CustomFontItems read by name through
                            ' CallByName, with the name taken from the string table. Only group
                            ' fonts marked isCodeFont get the new size.
                            For b As Integer = 1 To _controlGroups.Count
                                Dim groupFont As clsFontItem = CType(CallByName(FormatCommand.Options.Fonts.CustomFontItems, StringTable.ReadString(37068), CallType.Get, _controlGroups(b)), clsFontItem)
                                If groupFont.isCodeFont = True Then
                                    groupFont.Size = CInt(FontSizeBox.Text)
                                End If
                            Next
                        End If
                    End If

                    If FormatCommand.FontMode = False Then
                        ' Rebuilds the preview with the standard markup so the new size shows at
                        ' once.
                        PrintReport(False, Defaults.MarkupKind.Standard)
                    End If
                End If
            End If
        Catch ex As Exception
            ' ErrLoc is never assigned here, so the error is logged with an empty location.
            FormatCommand.LogError(ex, ErrLoc)
        End Try
    End Sub

    ''' <summary>
    ''' Owner-draw handler that paints each list entry as a horizontal line. The pen width is that
    ''' entry's value in ColorTargetBox and the color comes from HeaderColorPicker, so the list
    ''' shows what each width will look like.
    ''' </summary>
    Private Sub DrawFontItem(ByVal sender As Object, ByVal e As System.Windows.Forms.DrawItemEventArgs)


        ' Windows Forms raises DrawItem with index -1 when there is no item to paint, for example
        ' an empty selection, and nothing is drawn then.
        If e.Index <> -1 Then
            Dim bounds As Rectangle = e.Bounds
            Dim itemRect As Rectangle = bounds
            ' The item is converted implicitly to Single, so each entry must be a number or
            ' numeric text.
            Dim lineWidth As Single = ColorTargetBox.Items.Item(e.Index)

            Dim selectionPen As Pen
            selectionPen = New Pen(System.Drawing.Color.Gray)

            Dim linePen As New Pen(HeaderColorPicker.Color, lineWidth)
            Dim x1 As Single = bounds.X + 5
            Dim x2 As Single = bounds.X + bounds.Width - 5
            Dim y1 As Single = bounds.Y + bounds.Height / 2
            Dim y2 As Single = y1

            ' Shrinking by 2 on each side keeps the selection frame inside the item: a 100x20 item
            ' gives a 96x16 frame.
            itemRect.Inflate(-2, -2)

            If CBool(e.State And DrawItemState.Selected) Then
                ' Draw the rectangle every time the focus changes
                e.Graphics.DrawRectangle(selectionPen, itemRect)
            Else
                ' Removes the rectangle every time the focus changes (the color should be the orignal BackColor of your combobox) 
                e.Graphics.DrawRectangle(New Pen(Color.White), itemRect)
            End If

            ' A further inset of 4 per side keeps the line clear of the frame. The 96x16 frame
            ' becomes 88x8, and the line spans those 88 pixels at y offset 10, the vertical middle
            ' of the 20-pixel item.
            itemRect.Inflate(-4, -4)
            x1 = itemRect.X
            x2 = itemRect.X + itemRect.Width
            y1 = itemRect.Y + itemRect.Height / 2
            y2 = y1
            e.Graphics.DrawLine(linePen, x1, y1, x2, y2)

            ' Adds the standard focus cue when the item's state includes focus.
            e.DrawFocusRectangle()
        End If
    End Sub

    Private Sub OnLineWidthChanged(ByVal sender As Object, ByVal e As System.EventArgs)

        If FormatCommand.SuppressOptionEvents = False Then
            ' The text is parsed as Double and then narrowed by CShort with banker's rounding, so
            ' "2.5" gives a width of 2 and "3.5" gives 4. There is no Try here, so text that
            ' cannot be parsed throws out of the handler.
            FormatCommand.Options.ConnectingLines.Pen.Width = CShort(CDbl(ColorTargetBox.SelectedItem.ToString))

            PrintReport(False, Defaults.MarkupKind.Standard)
        End If
    End Sub

    Private Sub OnMeasureUnitChanged(ByVal sender As Object, ByVal e As System.EventArgs)

        If FormatCommand.SuppressOptionEvents = False Then
            Dim itm As ColorItem
            itm = CType(ColorNameCombo.SelectedItem, ColorItem)
            ' The selected entry's Value becomes the margin unit. UpdateMargins runs after the
            ' unit is stored and before the preview is printed.
            FormatCommand.Options.PageSetup.PageMargins.Unit = itm.Value
            UpdateMargins()
            PrintReport(False, Defaults.MarkupKind.Standard)
        End If
    End Sub

    Private Sub OnPageModeChanged(ByVal sender As Object, ByVal e As System.EventArgs)
        Dim ErrLoc As String = ""
        If FormatCommand.SuppressOptionEvents = False Then
            Try
                Dim kind As Defaults.MarkupKind
                Dim itm As ColorItem = CType(PrinterComboBox.SelectedItem, ColorItem)
                ' Suppression is switched on before the wrapping mode is stored and the report
                ' printed, so option events raised during printing are ignored. The Catch clears
                ' the flag again so that a failed print does not leave every handler switched off.
                FormatCommand.SuppressOptionEvents = True
                kind = CType(itm.Value, Defaults.MarkupKind)
                FormatCommand.Options.Preview.Wrapping = kind
                ' Unlike the other handlers, which always print with Standard, this one passes the
                ' chosen kind straight to PrintReport.
                PrintReport(False, kind)
                FormatCommand.SuppressOptionEvents = False
            Catch ex As Exception
                FormatCommand.SuppressOptionEvents = False
                FormatCommand.LogError(ex, ErrLoc)
            End Try
        End If
    End Sub

    ''' <summary>
    ''' Sets the bold flag on every selected entry. ColorUsing is checked once per entry, so it
    ''' follows the same split as ApplyFontSize. In Log mode the entry is fetched through the
    ''' CustomFontItems default indexer rather than Font. This handler does not check FontMode.
    ''' </summary>
    Private Overloads Sub ApplyBoldStyle(ByVal sender As Object, ByVal e As System.EventArgs)

        Dim ErrLoc As String = ""
        Try
            If FormatCommand.SuppressOptionEvents = False Then
                Dim itm2 As ColorItem
                Dim FontItem As clsFontItem
                For Each itm2 In FontItemList.SelectedItems
                    If FormatCommand.Options.Fonts.ColorUsing <> enColorUsing.Log Then
                        FontItem = FormatCommand.Options.Fonts.EditorFontItems.Font(itm2.Value)
                        FontItem.Bold = BoldCheck.Checked
                        FontItem = FormatCommand.Options.Fonts.CustomFontItems.Font(itm2.Value)
                        FontItem.Bold = BoldCheck.Checked
                    Else
                        FontItem = FormatCommand.Options.Fonts.CustomFontItems(itm2.Value)
                        FontItem.Bold = BoldCheck.Checked
                    End If
                Next

                PrintReport(False, Defaults.MarkupKind.Standard)
            End If
        Catch ex As Exception
            FormatCommand.LogError(ex, ErrLoc)
        End Try
    End Sub

    Private Sub OnPrintFlagChecked(ByVal sender As Object, ByVal e As System.EventArgs)
        Dim ErrLoc As String = ""
        If FormatCommand.SuppressOptionEvents = False Then
            Try
                ' The collapse flag is stored before suppression starts, so suppression covers
                ' only the preview print and is cleared on both the success and error paths.
                FormatCommand.Options.CollapseSettings.IsCollapsed = OptionCheckBox.Checked
                FormatCommand.SuppressOptionEvents = True
                PrintReport(False, Defaults.MarkupKind.Standard)
                FormatCommand.SuppressOptionEvents = False
            Catch ex As Exception
                FormatCommand.SuppressOptionEvents = False
                FormatCommand.LogError(ex, ErrLoc)
            End Try
        End If
    End Sub

    Private Sub OnColorModeChanged(ByVal sender As Object, ByVal e As System.EventArgs)
        If FormatCommand.SuppressOptionEvents = False Then
            ' ColorMode is the inverse of EmbedFontsCheckBox. BorderColorPicker is enabled only
            ' when ColorMode is True, which means only when the box is unchecked.
            FormatCommand.Options.Fonts.ColorMode = Not EmbedFontsCheckBox.Checked
            If FormatCommand.Options.Fonts.ColorUsing <> enColorUsing.Log Then FormatCommand.Options.Fonts.ColorMode = Not EmbedFontsCheckBox.Checked
            BorderColorPicker.Enabled = FormatCommand.Options.Fonts.ColorMode

            PrintReport(False, Defaults.MarkupKind.Standard)
        End If
    End Sub

    Private Sub OnShowHeaderChecked(ByVal sender As Object, ByVal e As System.EventArgs)

        If FormatCommand.SuppressOptionEvents = False Then
            ' Stores the flag without rebuilding the preview.
            FormatCommand.Options.CollapseSettings.ShowHeader = ShowHeaderCheckBox.Checked
        End If
    End Sub

    Private Sub OnShowPreviewChecked(ByVal sender As Object, ByVal e As System.EventArgs) Handles ShowPreviewCheckBox.CheckedChanged

        If FormatCommand.SuppressOptionEvents = False Then
            FormatCommand.Options.CollapseSettings.ShowPreview = ShowPreviewCheckBox.Checked
            PrintReport(False, Defaults.MarkupKind.Standard)
        End If
    End Sub

    Private Sub OnDebugLoggingChecked(ByVal sender As Object, ByVal e As System.EventArgs)

        If FormatCommand.SuppressOptionEvents = False Then
            ' The checkbox sets both the diagnostics option and Logger.Enabled, so logging starts
            ' or stops at once, with no preview rebuild.
            FormatCommand.Options.Diagnostics.HasStart = GrayscaleCheckBox.Checked
            FormatCommand.Logger.Enabled = GrayscaleCheckBox.Checked
        End If
    End Sub

    Private Sub OnConnectingLinesChecked(ByVal sender As Object, ByVal e As System.EventArgs)

        If FormatCommand.SuppressOptionEvents = False Then
            ' The line color, width and label controls are enabled only while connecting lines are
            ' on.
            FormatCommand.Options.ConnectingLines.Enabled = AutoPreviewCheckBox.Checked
            HeaderColorPicker.Enabled = FormatCommand.Options.ConnectingLines.Enabled
            ZoomLabel.Enabled = FormatCommand.Options.ConnectingLines.Enabled
            ColorTargetBox.Enabled = FormatCommand.Options.ConnectingLines.Enabled
            PreviewLabel.Enabled = FormatCommand.Options.ConnectingLines.Enabled
            PrintReport(False, Defaults.MarkupKind.Standard)
        End If
    End Sub

    Private Sub OnPrintBackgroundChecked(ByVal sender As Object, ByVal e As System.EventArgs)

        If FormatCommand.SuppressOptionEvents = False Then
            ' Stored only; the preview is not rebuilt here.
            FormatCommand.Options.CollapseSettings.PrintBackground = PrintBackgroundCheckBox.Checked
        End If
    End Sub

    Private Sub OnLineNumberingEnabledChanged(ByVal sender As Object, ByVal e As System.EventArgs)

        If FormatCommand.SuppressOptionEvents = False Then
            ' The spacing input and range group are enabled only while line numbering is on.
            FormatCommand.Options.LineNumbering.Enabled = IncludeHeadersCheckBox.Checked
            LineSpacingInput.Enabled = FormatCommand.Options.LineNumbering.Enabled
            RangeGroupBox.Enabled = FormatCommand.Options.LineNumbering.Enabled
            RangeGroupBox.Enabled = FormatCommand.Options.LineNumbering.Enabled
            PrintReport(False, Defaults.MarkupKind.Standard)
        End If
    End Sub

    Private Sub OnBoldStyleChanged(ByVal sender As Object, ByVal e As System.EventArgs)

        If FormatCommand.SuppressOptionEvents = False Then
            ' The four font style handlers store their flag and do not call PrintReport, so the
            ' preview is not rebuilt by them.
            FormatCommand.Options.FontStyleFlags.IsBold = BoldCheckBox.Checked
        End If
    End Sub

    Private Sub OnStrikeoutStyleChanged(ByVal sender As Object, ByVal e As System.EventArgs)

        If FormatCommand.SuppressOptionEvents = False Then
            FormatCommand.Options.FontStyleFlags.IsStrikeout = StrikeoutCheckBox.Checked
        End If
    End Sub

    Private Sub OnUnderlineStyleChanged(ByVal sender As Object, ByVal e As System.EventArgs)

        If FormatCommand.SuppressOptionEvents = False Then
            FormatCommand.Options.FontStyleFlags.IsUnderline = UnderlineCheckBox.Checked
        End If
    End Sub

    Private Sub OnItalicStyleChanged(ByVal sender As Object, ByVal e As System.EventArgs)

        If FormatCommand.SuppressOptionEvents = False Then
            FormatCommand.Options.FontStyleFlags.IsItalic = ItalicCheckBox.Checked
        End If
    End Sub

    Private Sub OnHeaderTextEnabledChanged(ByVal sender As Object, ByVal e As System.EventArgs)

        If FormatCommand.SuppressOptionEvents = False Then
            ' The header and footer flags are stored without reprinting.
            FormatCommand.Options.HeaderText.Enabled = FitWidthCheckBox.Checked
        End If
    End Sub

    Private Sub OnFooterTextEnabledChanged(ByVal sender As System.Object, ByVal e As System.EventArgs)

        If FormatCommand.SuppressOptionEvents = False Then
            FormatCommand.Options.FooterText.Enabled = DuplexCheckBox.Checked
        End If
    End Sub

    Private Sub OnAlternateLinesEnabledChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles EnableCheckBox.CheckedChanged
        Dim ErrLoc As String = ""
        If FormatCommand.SuppressOptionEvents = False Then
            Try
                FormatCommand.Options.AlternateLines.IsEnabled = EnableCheckBox.Checked
                ' As in OnPageModeChanged, suppression covers the Enabled updates and the print,
                ' so events raised meanwhile are ignored. The Catch resets the flag so later
                ' changes are not dropped.
                FormatCommand.SuppressOptionEvents = True
                BackColorPicker.Enabled = FormatCommand.Options.AlternateLines.IsEnabled
                ScaleNumeric.Enabled = FormatCommand.Options.AlternateLines.IsEnabled
                CloseButton.Enabled = FormatCommand.Options.AlternateLines.IsEnabled
                UnitLabel.Enabled = FormatCommand.Options.AlternateLines.IsEnabled
                UnitLabel.Enabled = FormatCommand.Options.AlternateLines.IsEnabled
                PrintReport(False, Defaults.MarkupKind.Standard)
                FormatCommand.SuppressOptionEvents = False
            Catch ex As Exception
                FormatCommand.SuppressOptionEvents = False
                FormatCommand.LogError(ex, ErrLoc)
            End Try
        End If
    End Sub

#End Region

End Class
End Namespace
