' Handles the print settings form's load and its control events, writing each choice from radio
' buttons and combo boxes into the shared FormatCommand.Options object. Load sets
' FormatCommand.SuppressOptionEvents while options are loaded and a tab is selected, and the
' element and header/footer handlers return early while that flag is set. The element handler
' changes the selected entry's alignment and calls PrintReport. The header and footer handlers
' store either the chosen list item or the typed text, with a caption read from StringTable.
' LoadEntries rebuilds _entryMap from line numbers.
Option Explicit On

Namespace App
Partial Friend Class PrintSettingsForm
    Inherits System.Windows.Forms.Form

#Region " Windows Form Designer generated code "

#End Region

    ''' <summary>
    ''' Handles the three element radio buttons, acting only when exactly one ElementList item is
    ''' selected; that item's Value, converted to an integer, is the key into Options.Entries.
    ''' </summary>
    Private Sub OnElementSelectionChanged(ByVal sender As Object, ByVal e As System.EventArgs)

        ' Both the shared suppression flag and the form's own _suppressRefresh must be off,
        ' otherwise the event is ignored.
        If Not FormatCommand.SuppressOptionEvents And (Not _suppressRefresh) Then
            If ElementList.SelectedItems.Count = 1 Then
                Dim item As ColorItem = ElementList.SelectedItem
                Dim entryKey As FormatCommand.SortOrder = CInt(item.Value)

                ' Each branch acts only when its button became checked, so the event raised when
                ' the previous button is unchecked does nothing; Top and Right hide
                ' ColorGroupBox3, while Left shows it.
                If sender Is MonochromeRadio Then
                    If MonochromeRadio.Checked Then
                        FormatCommand.Options.Entries(entryKey).Alignment = FormatCommand.PageAlignment.Top
                        ColorGroupBox3.Visible = False
                        ' Calls PrintReport with False and the Standard markup kind after the
                        ' entry's alignment has been stored.
                        If Not _suppressRefresh Then Call PrintReport(False, Defaults.MarkupKind.Standard)
                    End If
                ElseIf sender Is AllPagesRadio Then
                    If AllPagesRadio.Checked Then
                        FormatCommand.Options.Entries(entryKey).Alignment = FormatCommand.PageAlignment.Left
                        ColorGroupBox3.Visible = True
                        With FormatCommand.Options.Entries(entryKey)
                            ' Fills the now visible group from the entry's pen, width into the
                            ' combo text and color into the picker, so it shows the entry's stored
                            ' style.
                            ColorLevelCombo.Text = .Pen.Width 'fontsize
                            ElementColorPicker.Color = .Pen.Color 'fontcolor
                            ColorLevelCombo.Refresh()
                        End With
                        If Not _suppressRefresh Then Call PrintReport(False, Defaults.MarkupKind.Standard)
                    End If
                ElseIf sender Is GrayscaleRadio Then
                    If GrayscaleRadio.Checked Then
                        FormatCommand.Options.Entries(entryKey).Alignment = FormatCommand.PageAlignment.Right
                        ColorGroupBox3.Visible = False
                        ColorLevelCombo.Refresh()
                        If Not _suppressRefresh Then Call PrintReport(False, Defaults.MarkupKind.Standard)
                    End If
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Writes header text, with the sender choosing the slot: ScaleComboBox goes to Left,
    ''' PaperSizeComboBox to Center, DpiComboBox to Right.
    ''' </summary>
    Private Sub SaveTitleTextValues(ByVal sender As Object, ByVal e As System.EventArgs)

        If FormatCommand.SuppressOptionEvents = True Then Exit Sub
        Dim options As DocumentPropertySync = FormatCommand.Options
        If sender Is ScaleComboBox Then
            Dim listItem As VScodePrint.clsListItem = ScaleComboBox.SelectedItem
            ' With no selected item, the typed text is read by a late-bound property get on the
            ' sender, using a property name from StringTable, and the caption becomes a fixed
            ' table string instead of an item ID.
            If listItem Is Nothing Then
                options.HeaderFooter.Header.Left.Value = CStr(CallByName(sender, StringTable.ReadString(26984), CallType.Get)) 'custom text
                options.HeaderFooter.Header.Left.Caption = StringTable.ReadString(49025)
            Else
                ' With a selected item, its Text becomes the value and its ID the caption.
                options.HeaderFooter.Header.Left.Value = listItem.Text
                options.HeaderFooter.Header.Left.Caption = listItem.ID
            End If
        ElseIf sender Is PaperSizeComboBox Then
            Dim listItem As VScodePrint.clsListItem = PaperSizeComboBox.SelectedItem
            If listItem Is Nothing Then
                options.HeaderFooter.Header.Center.Value = CStr(CallByName(sender, StringTable.ReadString(26984), CallType.Get)) 'custom text
                options.HeaderFooter.Header.Center.Caption = StringTable.ReadString(49025)
            Else
                options.HeaderFooter.Header.Center.Value = listItem.Text
                options.HeaderFooter.Header.Center.Caption = listItem.ID
            End If
        ElseIf sender Is DpiComboBox Then
            Dim listItem As VScodePrint.clsListItem = DpiComboBox.SelectedItem
            If listItem Is Nothing Then
                options.HeaderFooter.Header.Right.Value = CStr(CallByName(sender, StringTable.ReadString(26984), CallType.Get)) 'custom text
                options.HeaderFooter.Header.Right.Caption = StringTable.ReadString(49025)
            Else
                options.HeaderFooter.Header.Right.Value = listItem.Text
                options.HeaderFooter.Header.Right.Caption = listItem.ID
            End If
        End If
    End Sub

    ''' <summary>
    ''' Resizing only repaints the whole form.
    ''' </summary>
    Private Sub OnFormResize(ByVal sender As Object, ByVal e As System.EventArgs)
        Call RefreshDisplay()
    End Sub

    Private Sub RefreshDisplay()
        Me.Refresh()
    End Sub

    ''' <summary>
    ''' Suppression is switched on before LoadOptions and cleared only after a tab is chosen, so
    ''' controls set during loading do not run handlers that write back into Options.
    ''' </summary>
    Private Sub OnFormLoad(ByVal sender As Object, ByVal e As System.EventArgs)
        FormatCommand.SuppressOptionEvents = True
        ' ProcessMessages is called on both sides of LoadOptions while the flag is still set.
        Call FormatCommand.ProcessMessages()

        Call LoadOptions()

        Call FormatCommand.ProcessMessages()

        ' With no remembered node in _optionsTreeNode, the first root node of NavigationTree is
        ' selected.
        If _optionsTreeNode Is Nothing Then
            Call SelectTabForNode(NavigationTree.Nodes(0))
        Else
            Call SelectTabForNode(_optionsTreeNode)
        End If
        FormatCommand.SuppressOptionEvents = False
    End Sub

    ''' <summary>
    ''' Same pattern as the header handler, for the footer: CollationComboBox goes to Left,
    ''' CenterComboBox to Center, DuplexComboBox to Right.
    ''' </summary>
    Private Sub SaveFooterTextValues(ByVal sender As Object, ByVal e As System.EventArgs)

        If FormatCommand.SuppressOptionEvents = True Then Exit Sub

        Dim options As DocumentPropertySync = FormatCommand.Options
        If sender Is CollationComboBox Then
            Dim listItem As VScodePrint.clsListItem = CollationComboBox.SelectedItem
            If listItem Is Nothing Then
                options.HeaderFooter.Footer.Left.Value = CStr(CallByName(sender, StringTable.ReadString(26984), CallType.Get)) 'custom text
                options.HeaderFooter.Footer.Left.Caption = StringTable.ReadString(49025)
            Else
                options.HeaderFooter.Footer.Left.Value = listItem.Text
                options.HeaderFooter.Footer.Left.Caption = listItem.ID
            End If
        ElseIf sender Is CenterComboBox Then
            Dim listItem As VScodePrint.clsListItem = CenterComboBox.SelectedItem
            If listItem Is Nothing Then
                options.HeaderFooter.Footer.Center.Value = CStr(CallByName(sender, StringTable.ReadString(26984), CallType.Get)) 'custom text
                options.HeaderFooter.Footer.Center.Caption = StringTable.ReadString(49025)
            Else
                options.HeaderFooter.Footer.Center.Value = listItem.Text
                options.HeaderFooter.Footer.Center.Caption = listItem.ID
            End If
        ElseIf sender Is DuplexComboBox Then
            Dim listItem As VScodePrint.clsListItem = DuplexComboBox.SelectedItem
            If listItem Is Nothing Then
                options.HeaderFooter.Footer.Right.Value = CStr(CallByName(sender, StringTable.ReadString(26984), CallType.Get)) 'custom text
                options.HeaderFooter.Footer.Right.Caption = StringTable.ReadString(49025)
            Else
                options.HeaderFooter.Footer.Right.Value = listItem.Text
                options.HeaderFooter.Footer.Right.Caption = listItem.ID
            End If
        End If
    End Sub

    ''' <summary>
    ''' Shared handler for the output mode radios, with no suppression check. If the sender became
    ''' checked, the first checked of ActualSize, Fit, RadioOptionThird and Landscape sets
    ''' Palette.Alignment. If the sender was unchecked, Portrait is applied only when PortraitRadio
    ''' is checked.
    ''' </summary>
    Private Sub OnOutputModeChanged(ByVal sender As Object, ByVal e As System.EventArgs)
        ' The implicit conversion requires the sender to be a RadioButton.
        Dim senderButton As System.Windows.Forms.RadioButton = sender
        If senderButton.Checked Then
            If ActualSizeRadio.Checked Then
                FormatCommand.Options.Palette.Alignment = FormatCommand.ContentAlignment2.ActualSize
            ElseIf FitRadio.Checked Then
                FormatCommand.Options.Palette.Alignment = FormatCommand.ContentAlignment2.Fit
            ElseIf RadioOptionThird.Checked Then
                FormatCommand.Options.Palette.Alignment = FormatCommand.ContentAlignment2.ThirdOption
            ElseIf LandscapeRadio.Checked Then
                FormatCommand.Options.Palette.Alignment = FormatCommand.ContentAlignment2.Landscape
            End If
        ElseIf PortraitRadio.Checked Then
            FormatCommand.Options.Palette.Alignment = FormatCommand.ContentAlignment2.Portrait
        End If
    End Sub

    ''' <summary>
    ''' Clears _entryMap and adds one function-kind entry per line number, keyed by that number and
    ''' spanning ten lines past it; for example LoadEntries(5, 40) gives keys 5 and 40 with ranges 5
    ''' to 15 and 40 to 50.
    ''' </summary>
    Friend Sub LoadEntries(ByVal ParamArray lineNumbers() As Integer)
        _entryMap.Clear()
        ' Called with no arguments, the array is empty, UBound is below LBound, and the map is
        ' left empty.
        For counter As Integer = LBound(lineNumbers) To UBound(lineNumbers)
            Dim info As FormatCommand.CodeElementInfo = Nothing
            info.Name = ""
            info.StartLine = lineNumbers(counter)
            info.EndLine = lineNumbers(counter) + 10
            info.ElementKind = EnvDTE.vsCMElement.vsCMElementFunction
            info.Element = Nothing
            info.Signature = ""
            info.FullName = ""
            _entryMap.Add(lineNumbers(counter), info)
        Next
    End Sub

End Class
End Namespace
