' Event handlers and a helper for the print settings dialog: they keep page margins within the
' ranges of the margin controls, undo pending changes on Cancel, switch the colour mode and
' repaint the font item list. Changing the colour mode writes into the shared
' FormatCommand.Options, refreshes the preview through PrintReport and reloads the selected font
' item, so the preview and editor controls follow the new colours. ColorItem pairs the text shown
' in the lists with the key used to look up options.
Imports System.IO

Namespace App
    Partial Friend Class PrintSettingsForm
        Inherits System.Windows.Forms.Form

#Region "Controls handlers"

        ''' <summary>
        ''' Each margin is checked against the Minimum and Maximum of the control paired with it on
        ''' the line. If it falls outside, it is reset to 2 when the unit equals table string 32393
        ''' and to 0.5 otherwise. For example, a margin of 99 above the control's Maximum becomes 2
        ''' or 0.5 depending on the unit.
        ''' </summary>
        Private Sub ClampMargins()

            If FormatCommand.Options.PageSetup.PageMargins.Left < BottomMarginInput.Minimum Or FormatCommand.Options.PageSetup.PageMargins.Left > BottomMarginInput.Maximum Then _
                FormatCommand.Options.PageSetup.PageMargins.Left = CDec(IIf(FormatCommand.Options.PageSetup.PageMargins.Unit = StringTable.ReadString(32393), 2, 0.5))
            If FormatCommand.Options.PageSetup.PageMargins.Top < PointSizeNumeric.Minimum Or FormatCommand.Options.PageSetup.PageMargins.Top > PointSizeNumeric.Maximum Then _
                FormatCommand.Options.PageSetup.PageMargins.Top = CDec(IIf(FormatCommand.Options.PageSetup.PageMargins.Unit = StringTable.ReadString(32393), 2, 0.5))
            If FormatCommand.Options.PageSetup.PageMargins.Right < RightMarginInput.Minimum Or FormatCommand.Options.PageSetup.PageMargins.Right > RightMarginInput.Maximum Then _
                FormatCommand.Options.PageSetup.PageMargins.Right = CDec(IIf(FormatCommand.Options.PageSetup.PageMargins.Unit = StringTable.ReadString(32393), 2, 0.5))
            If FormatCommand.Options.PageSetup.PageMargins.Bottom < BottomMarginUpDown.Minimum Or FormatCommand.Options.PageSetup.PageMargins.Bottom > BottomMarginUpDown.Maximum Then _
                FormatCommand.Options.PageSetup.PageMargins.Bottom = CDec(IIf(FormatCommand.Options.PageSetup.PageMargins.Unit = StringTable.ReadString(32393), 2, 0.5))
        End Sub

        'Cancel
        Private Sub OnCancelClick(ByVal sender As Object, ByVal e As System.EventArgs)

            ' The file name is the assembly name plus a table string, placed in the user's temp
            ' folder.
            Dim sPath As String = Path.Combine(Path.GetTempPath, My.Application.Info.AssemblyName & StringTable.ReadString(19629))

            ' The buttons stay disabled after this, because setting DialogResult below closes a
            ' modal dialog.
            ApplyButton.Enabled = False
            BrowseButton.Enabled = False

            Me.Cursor = Cursors.WaitCursor
            With New XmlSyncer
                ' Synchronises the temp file with the application data folder before the settings
                ' are reloaded from disk.
                .SyncFiles(sPath, FormatCommand.GetAppDataFolder())
            End With


            'Load report configuration as normal
            FormatCommand.Options.LoadPrintSettings()

            Me.Cursor = Cursors.Default

            Me.DialogResult = DialogResult.Cancel
        End Sub

        Private Sub OnColorUsingChanged(ByVal sender As Object, ByVal e As System.EventArgs)

            Dim c As ColorItem
            Dim Item As ColorItem
            Dim customBackgroundCount As Integer
            Dim fontItem As BelveNex.PrintPreview.clsFontItem
            Dim Enumerator As IDictionaryEnumerator
            ' While the dialog is filled (PopulateControls) the list is set with the flag raised; the stored mode stays.
            If FormatCommand.SuppressOptionEvents Then Exit Sub
            If Not FormatCommand.IsAddInLoaded Then
                c = CType(ColorUsingCombo.SelectedItem, ColorItem)
                ' The mode is stored before the branch below, because both the Select and
                ' ApplyFontColors read it back from the options.
                FormatCommand.Options.Fonts.ColorUsing = CType(c.Value, BelveNex.PrintPreview.enColorUsing)

                Me.Cursor = Cursors.WaitCursor
                ' The form is disabled while colours are applied, so no second change can start.
                Me.Enabled = False

                Select Case FormatCommand.Options.Fonts.ColorUsing

                    Case BelveNex.PrintPreview.enColorUsing.UserColor

                        'Update UserColors
                        FormatCommand.Options.ApplyCustomColors()

                        Enumerator = FormatCommand.Options.Fonts.EditorFontItems.GetEnumerator()
                        customBackgroundCount = 0
                        ' Counts the editor font items whose background matches neither of the two
                        ' table strings. The message appears only for two or more such items:
                        ' three custom backgrounds produce a message formatted with 3, and one
                        ' produces none.
                        While Enumerator.MoveNext()
                            fontItem = CType(Enumerator.Value, BelveNex.PrintPreview.clsFontItem)
                            If Not (fontItem.Background = StringTable.ReadString(61039) Or fontItem.Background = StringTable.ReadString(61062)) Then customBackgroundCount += 1
                            ' Pumps pending window messages on each pass, so the UI stays
                            ' responsive during a long enumeration.
                            FormatCommand.ProcessMessages()
                        End While
                        If customBackgroundCount > 1 Then FormatCommand.ShowMessage(String.Format(FormatCommand.Messages.ResolveText(StringTable.ReadString(61073)), customBackgroundCount), "", MsgBoxStyle.Information)
                        Exit Select

                    Case BelveNex.PrintPreview.enColorUsing.GrayScale
                        'Update GrayScale
                        FormatCommand.Options.ApplyDefaultColors()

                    ' Any other mode passes itself to ApplyFontColors.
                    Case Else
                        'Update UserGrayScale
                        FormatCommand.Options.ApplyFontColors(FormatCommand.Options.Fonts.ColorUsing)

                End Select

                'Update report to reflect new colors
                PrintReport()

                Item = CType(FontItemList.Items(0), ColorItem)
                ' The editor controls are reloaded only when exactly one font item is selected.
                If FontItemList.SelectedItems.Count = 1 Then
                    Item = CType(FontItemList.SelectedItem, ColorItem)
                    LoadFontItem(Item.Value, True)
                End If

                Me.Enabled = True
                Me.Cursor = Cursors.Default
            End If

        End Sub

        Private Sub OnDrawItem(ByVal sender As Object, ByVal e As DrawItemEventArgs) Handles FontItemList.DrawItem

            Dim fontItem As BelveNex.PrintPreview.clsFontItem = Nothing
            Dim c As ColorItem

            ' Nothing is drawn while loading, because the font items looked up below may not be
            ' ready yet.
            If Not FormatCommand.IsLoading Then

                c = CType(FontItemList.Items.Item(e.Index), ColorItem)
                fontItem = FormatCommand.Options.Fonts.CurrentFontItems.Font(c.Value)

                e.DrawBackground()

                ' Font items flagged ShowDisabled are drawn in dark gray, and all others in black.
                If fontItem.ShowDisabled Then
                    e.Graphics.DrawString(FontItemList.Items.Item(e.Index).ToString, e.Font, System.Drawing.Brushes.DarkGray, e.Bounds.X, e.Bounds.Y)
                Else
                    e.Graphics.DrawString(FontItemList.Items.Item(e.Index).ToString, e.Font, System.Drawing.Brushes.Black, e.Bounds.X, e.Bounds.Y)
                End If

                e.DrawFocusRectangle()
            End If

        End Sub

#End Region
        ''' <summary>
        ''' The display name is what the list shows through ToString, and Value is the key passed to
        ''' the font and colour lookups.
        ''' </summary>
        Private Class ColorItem
            Private _colorValue As String
            Private _displayName As String
            Public Sub New(ByVal displayName As String, ByVal colorValue As String)
                Me._displayName = displayName
                _colorValue = colorValue
            End Sub
            Friend ReadOnly Property Value() As String
                Get
                    Return _colorValue
                End Get
            End Property
            Public Overrides Function ToString() As String
                Return _displayName
            End Function
        End Class
    End Class
End Namespace
