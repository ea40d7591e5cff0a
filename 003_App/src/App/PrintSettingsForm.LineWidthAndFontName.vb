' Partial form code that reacts to the print-settings controls and writes their values into
' FormatCommand.Options. It applies the alternate-line settings, owner-draws the line-width list
' as sample lines, stores the chosen pen width and renames fonts. The handlers share the
' FormatCommand.SuppressOptionEvents flag: a handler that sets it stops the other handlers that
' check it from acting while it changes controls. Each handler then calls PrintReport(False,
' Defaults.MarkupKind.Standard), which, going by the comments below, saves the options.
Imports System.Drawing.Drawing2D

Namespace App
Partial Friend Class PrintSettingsForm
    Inherits System.Windows.Forms.Form

    Friend WithEvents FontGroupBox As System.Windows.Forms.GroupBox
    Friend WithEvents FontComboBox As System.Windows.Forms.ComboBox
    Friend WithEvents FontLabel As System.Windows.Forms.Label
    Private WithEvents OptionCheckBox As CheckBox
    Private WithEvents OptionsSplitter As SplitContainer
    Private WithEvents BottomMarginInput As NumericUpDown
    Private WithEvents BottomMarginUpDown As NumericUpDown
    Private WithEvents RightMarginInput As NumericUpDown
    Private WithEvents PointSizeNumeric As NumericUpDown
    Friend WithEvents ApplyButton As Button
    Private WithEvents ColorGroupBox As GroupBox
    Private WithEvents ColorLabel2 As Label
    ''' <summary>
    ''' DrawListItem reads ElementColorPicker.Color, so each sample line in the width list is drawn
    ''' in the current element color.
    ''' </summary>
    Friend WithEvents HeaderColorPicker As VScodePrint.ColorPicker
    Friend WithEvents ElementColorPicker As VScodePrint.ColorPicker
    Friend WithEvents BackgroundColorPicker As VScodePrint.ColorPicker
    Friend WithEvents BorderColorPicker As VScodePrint.ColorPicker
    Friend WithEvents SampleLabel As Label
    Private WithEvents ColorUsingCombo As ComboBox
    Private WithEvents FontOptionsPanel As Panel
    Friend WithEvents FontTab As TabPage
    Friend WithEvents MarginGroupBox As GroupBox
    Friend WithEvents ItalicCheckBox As CheckBox
    Friend WithEvents UnderlineCheckBox As CheckBox
    Friend WithEvents StrikeoutCheckBox As CheckBox
    Friend WithEvents BoldCheckBox As CheckBox
    Private WithEvents UseCustomFontCheckBox As CheckBox
    Private WithEvents UseDefaultFontCheckBox As CheckBox
    Friend WithEvents StyleGroupBox As GroupBox
    Friend WithEvents BackColorPicker As VScodePrint.ColorPicker
    Friend WithEvents EnableCheckBox As CheckBox
    Friend WithEvents CloseButton As Button
    ''' <summary>
    ''' ApplySettingsClick copies this control's value into the alternate-line Intensity option.
    ''' </summary>
    Friend WithEvents ScaleNumeric As NumericUpDown
    Friend WithEvents ScaleLabel As Label
    Friend WithEvents UnitLabel As Label
    Friend WithEvents ForeColorPicker As VScodePrint.ColorPicker

    ''' <summary>
    ''' SuppressOptionEvents is set to True before the controls change, so change handlers that
    ''' check it for False skip their own refresh while the values are applied here.
    ''' </summary>
    Private Sub ApplySettingsClick(ByVal sender As System.Object, ByVal e As System.EventArgs)
        ' This empty label is passed to LogError with any exception.
        Dim methodName = ""
        If FormatCommand.SuppressOptionEvents = False Then
            Try
                ' The flag is raised before the controls are assigned, so handlers that check it
                ' skip their own refresh and save during the next steps.
                FormatCommand.SuppressOptionEvents = True

                ' Fixed values go into the controls first and are then read back, so the stored
                ' options match what the form shows.
                BackColorPicker.Color = Color.LightSlateGray
                ScaleNumeric.Value = 30

                FormatCommand.Options.AlternateLines.Color = BackColorPicker.Color
                FormatCommand.Options.AlternateLines.Intensity = ScaleNumeric.Value

                PrintReport(False, Defaults.MarkupKind.Standard)
                ' The flag is cleared on the success path and in the Catch block, so later control
                ' events are not left suppressed after an error.
                FormatCommand.SuppressOptionEvents = False
            Catch ex As System.Exception
                FormatCommand.SuppressOptionEvents = False
                FormatCommand.LogError(ex, methodName)
            End Try
        End If

    End Sub

    Private Sub DrawListItem(ByVal sender As System.Object, ByVal e As System.Windows.Forms.DrawItemEventArgs)

        ' WinForms can raise DrawItem with index -1 when there is no item to paint, and indexing
        ' Items with -1 would throw.
        If e.Index = -1 Then
            Exit Sub
        End If

        Dim bounds As Rectangle = e.Bounds
        Dim itemRect As Rectangle = bounds
        ' The item's value is halved to give the pen width: an item of 4 gives a 2-pixel line.
        Dim lineWidth As Single = ColorLevelCombo.Items(e.Index) / 2

        Dim selectionPen As Pen = New Pen(Color.Gray)
        Dim linePen As Pen = New Pen(ElementColorPicker.Color, lineWidth)

        Dim x1 As Single = bounds.X + 5
        Dim x2 As Single = bounds.X + bounds.Width - 5
        Dim y1 As Single = bounds.Y + bounds.Height / 2
        Dim y2 As Single = y1

        ' Inflate(-2, -2) trims 2 pixels from every side: bounds (0,0,100,20) become (2,2,96,16).
        itemRect.Inflate(-2, -2)

        ' A selected item gets a gray frame and any other item a white one, which paints over a
        ' gray frame left from an earlier selection.
        If CBool(e.State And DrawItemState.Selected) Then
            e.Graphics.DrawRectangle(selectionPen, itemRect)
        Else
            e.Graphics.DrawRectangle(New Pen(Color.White), itemRect)
        End If

        ' The second shrink gives the line's area: (2,2,96,16) becomes (6,6,88,8), so the line
        ' runs from x 6 to x 94 at y 10.
        itemRect.Inflate(-4, -4)

        x1 = itemRect.X
        x2 = itemRect.X + itemRect.Width
        y1 = itemRect.Y + itemRect.Height / 2
        y2 = y1

        e.Graphics.DrawLine(linePen, x1, y1, x2, y2)


        'Draw the focus rectangle around the selected item.
        e.DrawFocusRectangle()

    End Sub

    Private Sub SaveSelectedFonts(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Dim methodName = ""
        Try
            If FormatCommand.SuppressOptionEvents = False Then


                For Each item As ColorItem In ElementList.SelectedItems
                    ' Each selected element gets the same width, rounded with Math.Round's default
                    ' to-even rule, so a width of "2.5" becomes 2 and "3.5" becomes 4.
                    FormatCommand.Options.Entries(item.Value).Pen.Width = CType(Math.Round(CType(ColorLevelCombo.SelectedItem.ToString, Double)), Int16)
                Next

                ' _suppressRefresh is a separate form-level flag that lets the width change
                ' without an immediate save.
                If _suppressRefresh = False Then
                    ' Save options right away
                    PrintReport(False, Defaults.MarkupKind.Standard)
                End If
            End If
        Catch ex As System.Exception
            FormatCommand.LogError(ex, methodName)
        End Try

    End Sub

    Private Sub UpdateFontItems(ByVal sender As System.Object, ByVal e As System.EventArgs)

        ' Declared outside the branches so that, after the Log loop, it holds the last selected
        ' item, whose isCodeFont decides whether the group fonts follow.
        Dim fontItem As BelveNex.PrintPreview.clsFontItem = Nothing

        If FormatCommand.SuppressOptionEvents = False Then
            If FormatCommand.IsLoading = False Then
                ' With no font item selected (LoadOptions selects the first) there is nothing to rename.
                If FontItemList.SelectedItems.Count = 0 Then Exit Sub

                ' For any ColorUsing other than Log, only the single selected item changes, and both
                ' its editor and custom font are renamed.
                If FormatCommand.Options.Fonts.ColorUsing <> BelveNex.PrintPreview.enColorUsing.Log Then

                    ' SelectedItem returns a single item even when several are selected.
                    Dim item As ColorItem = FontItemList.SelectedItem

                    fontItem = FormatCommand.Options.Fonts.EditorFontItems.Font(item.Value)
                    fontItem.Name = EncodingComboBox.Text
                    fontItem = FormatCommand.Options.Fonts.CustomFontItems.Font(item.Value)
                    fontItem.Name = EncodingComboBox.Text

                Else
                    ' In Log mode only the custom font set is renamed, and every selected item is
                    ' changed.
                    For Each item As ColorItem In FontItemList.SelectedItems
                        fontItem = FormatCommand.Options.Fonts.CustomFontItems.Font(item.Value)
                        fontItem.Name = EncodingComboBox.Text
                    Next

                    'Loop through other items and change the font to match
                    If fontItem.isCodeFont Then
                        ' The loop runs from 1 to Count, so _controlGroups is read as a 1-based
                        ' collection.
                        For i As Integer = 1 To _controlGroups.Count

                            ' CallByName does a late-bound property Get on the custom font items,
                            ' with the member name taken from the string table and the group as
                            ' its argument. The result is cast to a font item.
                            Dim groupFont As BelveNex.PrintPreview.clsFontItem = CType(CallByName(FormatCommand.Options.Fonts.CustomFontItems, StringTable.ReadString(37068), CallType.Get, _controlGroups(i)), BelveNex.PrintPreview.clsFontItem)

                            ' Only groups whose font is also a code font take the new name, so
                            ' fonts of other kinds keep their names.
                            If groupFont.isCodeFont Then
                                groupFont.Name = EncodingComboBox.Text
                            End If

                        Next

                    End If

                End If

                'now save fonts
                If FormatCommand.IsLoading = False Then
                    PrintReport(False, Defaults.MarkupKind.Standard)

                End If

            End If
        End If

    End Sub

End Class
End Namespace
