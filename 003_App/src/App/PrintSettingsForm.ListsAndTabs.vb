' Fills the settings form's font item list and color combos, restores saved print options, and
' handles the navigation tree and option controls. Most handlers write the changed choice into
' FormatCommand.Options and then call PrintReport(False, MarkupKind.None) so the preview follows
' each edit. FormatCommand.IsLoading is shared state across the file: while it is True, the list,
' tree and radio handlers return without acting, so controls can be refilled without saving or
' reprinting anything. RestoreOptions sets that flag around LoadOptions and clears it before it
' picks a tab, because SelectTabForNode also does nothing while the flag is set.
Option Explicit On
Imports BelveNex.PrintPreview
Imports System.ComponentModel
Namespace App
Partial Friend Class PrintSettingsForm
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Rebuilds FontItemList and _controlGroups from the current font items. Items are sorted by
    ''' ID, and only those allowing color maintenance are listed. Enabled entries come first and
    ''' disabled ones after them. For example, IDs 3 (enabled), 1 (disabled) and 2 (enabled) are
    ''' listed in the order 2, 3, 1.
    ''' </summary>
    Private Sub FillFontItemList()

        Dim itemsById As New SortedList, fi As clsFontItem, de As IDictionaryEnumerator, lb As ListBox

        lb = FontItemList
        lb.Items.Clear()
        de = FormatCommand.Options.Fonts.CurrentFontItems.GetEnumerator
        ' The upper bound is read once, and each pass removes the first entry, so the loop empties
        ' _controlGroups however many groups it held.
        For i As Integer = 1 To _controlGroups.Count
            _controlGroups.Remove(1)
            FormatCommand.ProcessMessages()
        Next
        Do While de.MoveNext
            fi = de.Value
            ' One group is added per font item, keyed by its FontFor value, before any list
            ' filtering. Disabled items and items without color maintenance still get a group.
            _controlGroups.Add(fi.FontFor, fi.FontFor, Nothing, Nothing)
            ' SortedList.Add throws on a duplicate key, so every font item must carry a distinct
            ' ID.
            itemsById.Add(fi.ID, fi)
            FormatCommand.ProcessMessages()
        Loop

        ' First pass: lists only the enabled items, in ascending ID order.
        For i As Integer = 0 To itemsById.Count - 1
            fi = itemsById.GetByIndex(i)
            If fi.AllowColorMaintenance Then
                If Not fi.ShowDisabled Then
                    lb.Items.Add(New ColorItem(fi.DisplayName, fi.FontFor))
                End If
            End If
            FormatCommand.ProcessMessages()
        Next
        ' Second pass: appends the disabled items after all enabled ones, again in ID order.
        For i As Integer = 0 To itemsById.Count - 1
            fi = itemsById.GetByIndex(i)
            If fi.AllowColorMaintenance Then
                If fi.ShowDisabled Then
                    lb.Items.Add(New ColorItem(fi.DisplayName, fi.FontFor))
                End If
            End If
            FormatCommand.ProcessMessages()
        Next
        ' Selects the first entry when there is one; an empty list is left with no selection.
        If lb.Items.Count > 0 Then lb.SelectedIndex = 0
        lb = Nothing

    End Sub

    ''' <summary>
    ''' Fills both color combos with the same five string-table entries in the same order, so an
    ''' index means the same entry in either box.
    ''' </summary>
    Private Sub FillColorCombos()

        Dim targetCombo As ComboBox, levelCombo As ComboBox

        targetCombo = ColorTargetBox
        ' BeginUpdate and EndUpdate enclose the clear and the adds, so the box is redrawn once
        ' rather than after each change.
        targetCombo.BeginUpdate()
        targetCombo.ItemHeight = 15
        targetCombo.Items.Clear()
        targetCombo.Items.Add(StringTable.ReadString(15875))
        targetCombo.Items.Add(StringTable.ReadString(50716))
        targetCombo.Items.Add(StringTable.ReadString(50719))
        targetCombo.Items.Add(StringTable.ReadString(50722))
        targetCombo.Items.Add(StringTable.ReadString(50725))
        targetCombo.EndUpdate()
        targetCombo = Nothing

        levelCombo = ColorLevelCombo
        levelCombo.BeginUpdate()
        levelCombo.ItemHeight = 15
        levelCombo.Items.Clear()
        levelCombo.Items.Add(StringTable.ReadString(15875))
        levelCombo.Items.Add(StringTable.ReadString(50716))
        levelCombo.Items.Add(StringTable.ReadString(50719))
        levelCombo.Items.Add(StringTable.ReadString(50722))
        levelCombo.Items.Add(StringTable.ReadString(50725))
        levelCombo.EndUpdate()
        levelCombo = Nothing

    End Sub

    ''' <summary>
    ''' Nothing changes unless the dialog returns OK. The dialog is closed on either path.
    ''' </summary>
    Private Sub RestoreOptions()

        Dim restoreForm As New RestoreOptionsForm
        If restoreForm.ShowDialog = Windows.Forms.DialogResult.OK Then
            FormatCommand.Options.LoadPrintSettings()
            PopulateControls(True)
            ' With both flags set, the change handlers skip writing settings and reprinting while
            ' controls are refilled. The single PrintReport below then covers the whole reload.
            ' The unit and margin handlers check SuppressOptionEvents alone, as in OnFormLoad.
            FormatCommand.IsLoading = True
            FormatCommand.SuppressOptionEvents = True
            ' PopulateControls has already run, and LoadOptions now refills the controls while
            ' both flags are set.
            LoadOptions()
            FormatCommand.SuppressOptionEvents = False
            ' IsLoading must be False before SelectTabForNode runs below, because that method
            ' ignores every call while loading.
            FormatCommand.IsLoading = False
            PrintReport(False, Defaults.MarkupKind.None)
            ' Returns to the tree node held in _optionsTreeNode, or to the first root node when
            ' none is held.
            If _optionsTreeNode Is Nothing Then
                SelectTabForNode(NavigationTree.Nodes(0))
            Else
                SelectTabForNode(_optionsTreeNode)
            End If
            FormatCommand.ProcessMessages()
            FormatCommand.ShowMessage(StringTable.ReadString(50844), StringTable.ReadString(50853), MsgBoxStyle.Information)
        End If
        restoreForm.Close()
        restoreForm = Nothing

    End Sub

    Private Sub ElementList_SelectedIndexChanged(sender As Object, e As EventArgs)

        Dim item As ColorItem
        If Not FormatCommand.IsLoading Then
            item = ElementList.SelectedItem
            ' The selected entry's Value is cast to FormatCommand.SortOrder and used to load that
            ' element's color setting.
            LoadColorSetting(CType(item.Value, FormatCommand.SortOrder))
        End If

    End Sub

    Private Sub FontItemList_SelectedIndexChanged(sender As Object, e As EventArgs)

        Dim item As ColorItem
        If Not FormatCommand.IsLoading Then
            ' Acts only when exactly one entry is selected. An empty or multiple selection leaves
            ' the edit controls unchanged.
            If FontItemList.SelectedItems.Count = 1 Then
                item = FontItemList.SelectedItem
                ' Passes False here. SelectTabForNode passes True when the Colors tab is shown.
                LoadFontItem(item.Value, False)
            End If
        End If

    End Sub

    ''' <summary>
    ''' Maps the node's Tag, read as a FontSizeOption, to a tab page. IndexOf is used, so the
    ''' mapping does not depend on the order of the tab pages. A tag with no matching case leaves
    ''' the current tab selected.
    ''' </summary>
    Private Sub SelectTabForNode(node As TreeNode)

        If Not FormatCommand.IsLoading Then
            Select Case CType(node.Tag, FormatCommand.FontSizeOption)
                Case FormatCommand.FontSizeOption.Positioning
                    MainTabControl.SelectedIndex = MainTabControl.TabPages.IndexOf(FileTab)
                Case FormatCommand.FontSizeOption.Display
                    MainTabControl.SelectedIndex = MainTabControl.TabPages.IndexOf(HeaderTab)
                Case FormatCommand.FontSizeOption.LineNumbers
                    MainTabControl.SelectedIndex = MainTabControl.TabPages.IndexOf(PageRangeTab)
                Case FormatCommand.FontSizeOption.Colors
                    MainTabControl.SelectedIndex = MainTabControl.TabPages.IndexOf(ExportTabPage)
                    ' Opening the Colors entry reloads the single selected font item, passing
                    ' True, so the page shows that item's settings.
                    If FontItemList.SelectedItems.Count = 1 Then
                        Dim item As ColorItem = FontItemList.SelectedItem
                        LoadFontItem(item.Value, True)
                    End If
                Case FormatCommand.FontSizeOption.IO
                    MainTabControl.SelectedIndex = MainTabControl.TabPages.IndexOf(GeneralTab)
                Case FormatCommand.FontSizeOption.Numbers
                    MainTabControl.SelectedIndex = MainTabControl.TabPages.IndexOf(FontTab)
                Case FormatCommand.FontSizeOption.Prefixes
                    MainTabControl.SelectedIndex = MainTabControl.TabPages.IndexOf(PreviewTabPage)
                Case FormatCommand.FontSizeOption.Style
                    MainTabControl.SelectedIndex = MainTabControl.TabPages.IndexOf(GeneralTabPage)
                Case FormatCommand.FontSizeOption.Options
                    MainTabControl.SelectedIndex = MainTabControl.TabPages.IndexOf(PreviewTab)
                Case FormatCommand.FontSizeOption.Highlights
                    MainTabControl.SelectedIndex = MainTabControl.TabPages.IndexOf(FooterTab)
                Case FormatCommand.FontSizeOption.SpecificWords
                    MainTabControl.SelectedIndex = MainTabControl.TabPages.IndexOf(AdvancedTabPage)
                Case FormatCommand.FontSizeOption.CharClasses
                    MainTabControl.SelectedIndex = MainTabControl.TabPages.IndexOf(ZoomTab)
                Case FormatCommand.FontSizeOption.CharClassDefinitions
                    MainTabControl.SelectedIndex = MainTabControl.TabPages.IndexOf(MarginsTab)
            End Select
        End If

    End Sub

    ''' <summary>
    ''' Sets image index 0 on the node and then on each ancestor in turn. The recursion ends when
    ''' Parent is Nothing above the root.
    ''' </summary>
    Private Sub ResetNodeImages(node As TreeNode)

        If node Is Nothing Then Exit Sub
        node.ImageIndex = 0
        Call ResetNodeImages(node.Parent)

    End Sub

    ''' <summary>
    ''' Hides the footer section and reprints; FooterShow_Changed below is its counterpart.
    ''' </summary>
    Private Sub FooterHide_Changed(sender As Object, e As EventArgs)

        If Not FormatCommand.IsLoading Then
            FormatCommand.Options.SmartFormat.IsVisible = False
            PrintReport(False, Defaults.MarkupKind.None)
        End If

    End Sub

    Private Sub FooterShow_Changed(sender As Object, e As EventArgs)

        If Not FormatCommand.IsLoading Then
            FormatCommand.Options.SmartFormat.IsVisible = True
            PrintReport(False, Defaults.MarkupKind.None)
        End If

    End Sub

    ''' <summary>
    ''' Handles both scale radio buttons. CheckedChanged fires for the button being cleared as well
    ''' as the one being set, and only the checked one acts, so each switch reprints once.
    ''' </summary>
    Private Sub ScaleRadioButton_CheckedChanged(sender As Object, e As EventArgs)

        If Not FormatCommand.IsLoading Then
            If sender Is FitToWidthRadioButton Then
                If FitToWidthRadioButton.Checked Then
                    FormatCommand.Options.PageSetup.SizeMode = FormatCommand.MeasureUnit.FitToWidth
                    ' Fit to width hides the preview picture and shows the logo picture; actual
                    ' size below does the reverse.
                    PreviewPictureBox.Visible = False
                    LogoPictureBox.Visible = True
                    PrintReport(False, Defaults.MarkupKind.None)
                End If
            ElseIf sender Is ActualSizeRadioButton Then
                If ActualSizeRadioButton.Checked Then
                    FormatCommand.Options.PageSetup.SizeMode = FormatCommand.MeasureUnit.ActualSize
                    PreviewPictureBox.Visible = True
                    LogoPictureBox.Visible = False
                    PrintReport(False, Defaults.MarkupKind.None)
                End If
            End If
        End If

    End Sub

    Private Sub UpdateMargins()

        ' The source passed to LogError is an empty string.
        Const source As String = ""

        Try
            FormatCommand.Logger.BeginAction(StringTable.ReadString(27930), StringTable.ReadString(50912), "")
            ' Each value is converted before its Maximum drops to 5. NumericUpDown clamps Value to a
            ' new Maximum, so a 10 converts to 3.94; only a value over 5 after conversion (12.7 gives
            ' 5.0038) is clamped to 5.
            Select Case FormatCommand.Options.PageSetup.PageMargins.Unit
                Case StringTable.ReadString(2214)
                    Try
                        BottomMarginInput.Value = CDec(Convert.ToDouble(BottomMarginInput.Value) * 0.394)
                    Catch ex As Exception
                        BottomMarginInput.Value = BottomMarginInput.Minimum
                    End Try
                    Try
                        PointSizeNumeric.Value = CDec(Convert.ToDouble(PointSizeNumeric.Value) * 0.394)
                    Catch ex As Exception
                        PointSizeNumeric.Value = PointSizeNumeric.Minimum
                    End Try
                    Try
                        RightMarginInput.Value = CDec(Convert.ToDouble(RightMarginInput.Value) * 0.394)
                    Catch ex As Exception
                        RightMarginInput.Value = RightMarginInput.Minimum
                    End Try
                    Try
                        BottomMarginUpDown.Value = CDec(Convert.ToDouble(BottomMarginUpDown.Value) * 0.394)
                    Catch ex As Exception
                        BottomMarginUpDown.Value = BottomMarginUpDown.Minimum
                    End Try
                    BottomMarginInput.Maximum = 5
                    PointSizeNumeric.Maximum = 5
                    RightMarginInput.Maximum = 5
                    BottomMarginUpDown.Maximum = 5
                ' The Maximum is raised to 12.7 before converting, so an inch value up to the old
                ' maximum of 5 fits once multiplied by 2.54. For example, 2 becomes 5.08. A Value
                ' assignment that throws falls back to that control's Minimum.
                Case StringTable.ReadString(32393)
                    BottomMarginInput.Maximum = 12.7D
                    PointSizeNumeric.Maximum = 12.7D
                    RightMarginInput.Maximum = 12.7D
                    BottomMarginUpDown.Maximum = 12.7D
                    Try
                        BottomMarginInput.Value = CDec(Convert.ToDouble(BottomMarginInput.Value) * _
                            2.54)
                    Catch ex As Exception
                        BottomMarginInput.Value = BottomMarginInput.Minimum
                    End Try
                    Try
                        PointSizeNumeric.Value = CDec(Convert.ToDouble(PointSizeNumeric.Value) * _
                            2.54)
                    Catch ex As Exception
                        PointSizeNumeric.Value = PointSizeNumeric.Minimum
                    End Try
                    Try
                        RightMarginInput.Value = CDec(Convert.ToDouble(RightMarginInput.Value) * _
                            2.54)
                    Catch ex As Exception
                        RightMarginInput.Value = RightMarginInput.Minimum
                    End Try
                    Try
                        BottomMarginUpDown.Value = CDec(Convert.ToDouble(BottomMarginUpDown.Value) * _
                            2.54)
                    Catch ex As Exception
                        BottomMarginUpDown.Value = BottomMarginUpDown.Minimum
                    End Try
            End Select
            ' This runs even when Units matches neither case. The unconverted control values are
            ' then written back. Each control feeds the margin LoadOptions shows in it.
            With FormatCommand.Options
                .PageSetup.PageMargins.Bottom = PointSizeNumeric.Value
                .PageSetup.PageMargins.Top = BottomMarginInput.Value
                .PageSetup.PageMargins.Right = BottomMarginUpDown.Value
                .PageSetup.PageMargins.Left = RightMarginInput.Value
            End With
        Catch ex As Exception
            FormatCommand.LogError(ex, source)
        End Try

    End Sub

    ''' <summary>
    ''' Shrinks the tab headers to 1 by 1 pixel and adds 20 to the control's height. Pages are then
    ''' chosen through SelectTabForNode, which sets SelectedIndex.
    ''' </summary>
    Friend Sub HideTabHeaders()

        MainTabControl.ItemSize = New Size(1, 1)
        MainTabControl.Height += 20

    End Sub

    Private Sub RangeRadioButton_CheckedChanged(sender As Object, e As EventArgs)

        Dim rbt As RadioButton

        ' The sender is assumed to be a RadioButton; any other sender type makes this assignment
        ' throw.
        rbt = sender

        If Not FormatCommand.IsLoading Then
            If rbt.Checked Then
                ' The style is picked by testing the three buttons in this order, not taken from
                ' the sender. If the sender is none of them, the style stays unchanged but the
                ' report is still reprinted.
                If CustomRangeRadioButton.Checked Then
                    FormatCommand.Options.Scaling.Style = FormatCommand.TextAlignment.Custom
                ElseIf CurrentPageRadioButton.Checked Then
                    FormatCommand.Options.Scaling.Style = FormatCommand.TextAlignment.CurrentPage
                ElseIf AllPagesRadioButton.Checked Then
                    FormatCommand.Options.Scaling.Style = FormatCommand.TextAlignment.AllPages
                End If
                PrintReport(False, Defaults.MarkupKind.None)
            End If
        End If

    End Sub

End Class
End Namespace
