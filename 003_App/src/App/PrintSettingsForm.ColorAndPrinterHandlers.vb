' Handles the print settings form's color pickers, printer and paper lists, browse buttons and
' confirm button, writing each choice into FormatCommand.Options. Most handlers return at once
' while FormatCommand.SuppressOptionEvents is set, so that control updates made in code do not
' feed back into the options. After changing an option, they call PrintReport to redraw the
' preview. LoadPrintSettings fills the printer list from InstalledPrinters and rebuilds the paper
' list from GetPaperSizes for Options.Printer.Name, which PrinterChanged sets before calling it.
' ConfirmSettings saves the settings file and closes the dialog with OK.
Imports System.Drawing.Printing
Imports System.Windows.Forms
Imports BelveNex.PrintPreview

Namespace App
Partial Friend Class PrintSettingsForm
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Sets the alternate-line color and redraws the preview. The suppress flag is raised around
    ''' PrintReport so that option events fired during the redraw are ignored. It is also cleared in
    ''' the Catch block, so a failed redraw does not leave every handler switched off.
    ''' </summary>
    Private Sub ApplyColorChanged(ByVal sender As Object, ByVal e As VScodePrint.ColorEventArgs)

        Dim errorText As String = ""

        If FormatCommand.SuppressOptionEvents Then
            Exit Sub
        End If
        Try
            FormatCommand.Options.AlternateLines.Color = e.color
            FormatCommand.SuppressOptionEvents = True
            PrintReport(False, Defaults.MarkupKind.Normal)
            FormatCommand.SuppressOptionEvents = False
        Catch ex As Exception
            FormatCommand.SuppressOptionEvents = False
            FormatCommand.LogError(ex, errorText)
        End Try
    End Sub

    ''' <summary>
    ''' Sets the connecting-line pen color and repaints ColorTargetBox before the preview. This
    ''' handler has no Try block, so its exceptions reach the caller instead of LogError.
    ''' </summary>
    Private Sub RefreshColorPreview(ByVal sender As Object, ByVal e As VScodePrint.ColorEventArgs)
        If FormatCommand.SuppressOptionEvents Then
            Exit Sub
        End If

        FormatCommand.Options.ConnectingLines.Pen.Color = e.color
        ColorTargetBox.Refresh()
        PrintReport(False, Defaults.MarkupKind.Normal)
    End Sub

    ''' <summary>
    ''' Applies the picked color to the pen of every selected element, using each item's Value
    ''' converted to an Integer as the index into Options.Entries. With nothing selected, no pen
    ''' changes, but the preview still redraws unless _suppressRefresh is set.
    ''' </summary>
    Private Sub ApplyElementColors(ByVal sender As Object, ByVal e As VScodePrint.ColorEventArgs)
        Dim errorText As String = ""
        Try
            If Not FormatCommand.SuppressOptionEvents Then
                ColorLevelCombo.Refresh()
                For Each col As ColorItem In ElementList.SelectedItems
                    FormatCommand.Options.Entries(CInt(col.Value)).Pen.Color = e.color
                Next
                If Not _suppressRefresh Then
                    PrintReport(False, Defaults.MarkupKind.Normal)
                End If
            End If
        Catch ex As Exception
            FormatCommand.LogError(ex, errorText)
        End Try
    End Sub

    ''' <summary>
    ''' Colors are stored as HTML color strings from ColorTranslator.ToHtml. When ColorUsing is not
    ''' UseCustomSettings, the editor item and the custom item are both written so they stay equal;
    ''' otherwise only the custom item changes. SuppressPreview, not _suppressRefresh, gates the
    ''' redraw here.
    ''' </summary>
    Private Sub ApplyFontBackground(ByVal sender As Object, ByVal e As VScodePrint.ColorEventArgs)
        Dim errorText As String = ""
        Try
            If Not FormatCommand.SuppressOptionEvents Then
                For Each col As ColorItem In FontItemList.SelectedItems
                    If Not (FormatCommand.Options.Fonts.ColorUsing = BelveNex.PrintPreview.enColorUsing.UseCustomSettings) Then
                        Dim obj As clsFontItem = FormatCommand.Options.Fonts.EditorFontItems(col.Value)
                        obj.Background = System.Drawing.ColorTranslator.ToHtml(e.color)
                        obj = FormatCommand.Options.Fonts.CustomFontItems.Font(col.Value)
                        obj.Background = System.Drawing.ColorTranslator.ToHtml(e.color)
                    Else
                        Dim obj As clsFontItem = FormatCommand.Options.Fonts.CustomFontItems.Font(col.Value)
                        obj.Background = System.Drawing.ColorTranslator.ToHtml(e.color)
                    End If
                Next
                If Not FormatCommand.SuppressPreview Then
                    PrintReport(False, Defaults.MarkupKind.Normal)
                End If
            End If
        Catch ex As Exception
            FormatCommand.LogError(ex, errorText)
        End Try
    End Sub

    ''' <summary>
    ''' Same steps as ApplyFontBackground, but for the Foreground string of each selected font item.
    ''' </summary>
    Private Sub ApplyFontForeground(ByVal sender As Object, ByVal e As VScodePrint.ColorEventArgs)
        Dim errorText As String = ""
        Try
            If Not FormatCommand.SuppressOptionEvents Then
                For Each col As ColorItem In FontItemList.SelectedItems
                    If Not (FormatCommand.Options.Fonts.ColorUsing = BelveNex.PrintPreview.enColorUsing.UseCustomSettings) Then
                        Dim obj As clsFontItem = FormatCommand.Options.Fonts.EditorFontItems(col.Value)
                        obj.Foreground = System.Drawing.ColorTranslator.ToHtml(e.color)
                        obj = FormatCommand.Options.Fonts.CustomFontItems.Font(col.Value)
                        obj.Foreground = System.Drawing.ColorTranslator.ToHtml(e.color)
                    Else
                        Dim obj As clsFontItem = FormatCommand.Options.Fonts.CustomFontItems.Font(col.Value)
                        obj.Foreground = System.Drawing.ColorTranslator.ToHtml(e.color)
                    End If
                Next
                If Not FormatCommand.SuppressPreview Then
                    PrintReport(False, Defaults.MarkupKind.Normal)
                End If
            End If
        Catch ex As Exception
            FormatCommand.LogError(ex, errorText)
        End Try
    End Sub

    ''' <summary>
    ''' PaperSizeComboBox2 holds printer names, filled by LoadPrintSettings. The name is stored
    ''' first, because LoadPrintSettings reads Options.Printer.Name to rebuild the paper list before
    ''' the preview redraws.
    ''' </summary>
    Private Sub PrinterChanged(ByVal sender As Object, ByVal e As System.EventArgs)
        If FormatCommand.SuppressOptionEvents Then
            Exit Sub
        End If

        FormatCommand.Options.Printer.Name = PaperSizeComboBox2.SelectedItem.ToString()
        LoadPrintSettings()
        PrintReport(False, Defaults.MarkupKind.Normal)
    End Sub

    ''' <summary>
    ''' FontComboBox holds the paper sizes, and each item's Value is the RawKind text stored by
    ''' LoadPrintSettings. For example, "9" becomes PaperKind.A4.
    ''' </summary>
    Private Sub PaperSizeChanged(ByVal sender As Object, ByVal e As System.EventArgs)
        Dim item As ColorItem
        If FormatCommand.SuppressOptionEvents Then
            Exit Sub
        End If

        item = CType(FontComboBox.SelectedItem, ColorItem)
        FormatCommand.Options.PageSetup.PaperSize = CType(CInt(item.Value), System.Drawing.Printing.PaperKind)
        PrintReport(False, Defaults.MarkupKind.Normal)
    End Sub

    ''' <summary>
    ''' The dialog opens at the current image folder. On Cancel, selectedPath stays empty, so
    ''' neither the text box nor the option changes.
    ''' </summary>
    Private Sub BrowseFolder(ByVal sender As Object, ByVal e As System.EventArgs)
        Dim selectedPath As String = ""

        With FolderDialog
            .Description = FormatCommand.Messages.GetTextByEnum(FormatCommand.SymbolKind.General, StringTable.ReadString(48695))
            .ShowNewFolderButton = False
            .SelectedPath = FormatCommand.Options.PrintOptions.ImageFolder
            If FolderDialog.ShowDialog() = DialogResult.OK Then
                selectedPath = FolderDialog.SelectedPath
            End If
        End With
        If Not selectedPath = "" Then
            FilePathTextBox.Text = selectedPath
            FormatCommand.Options.PrintOptions.ImageFolder = selectedPath
        End If
    End Sub

    ''' <summary>
    ''' FilterIndex is 1-based, so 2 preselects the second description/pattern pair of the filter
    ''' string. On Cancel, HeaderText.Title and HeaderInput keep their values.
    ''' </summary>
    Private Sub BrowseTemplate(ByVal sender As Object, ByVal e As System.EventArgs)
        With SourceFileDialog
            .ReadOnlyChecked = True
            .Filter = FormatCommand.Messages.GetTextByEnum(FormatCommand.SymbolKind.General, StringTable.ReadString(48744))
            .Title = FormatCommand.Messages.GetTextByEnum(FormatCommand.SymbolKind.General, StringTable.ReadString(48787))
            .FilterIndex = 2
            .RestoreDirectory = True
            .FileName = ""
            If .ShowDialog() = DialogResult.OK Then
                FormatCommand.Options.HeaderText.Title = .FileName
                HeaderInput.Text = .FileName
            End If
        End With

    End Sub

    ''' <summary>
    ''' Apply and Browse are disabled before saving, so they cannot be clicked again while the file
    ''' is written. Setting DialogResult to OK closes the form when it is shown modally.
    ''' </summary>
    Private Sub ConfirmSettings(ByVal sender As Object, ByVal e As System.EventArgs)
        Dim errorText As String = ""

        Try
            FormatCommand.Logger.BeginAction(StringTable.ReadString(27930), StringTable.ReadString(48840), "")

            ApplyButton.Enabled = False
            BrowseButton.Enabled = False

            Me.Cursor = Cursors.WaitCursor
            ' The wait cursor covers only the save; it is restored before the dialog result is
            ' set.
            FormatCommand.Options.SaveSettingsFile(StringTable.ReadString(48863), "")
            Me.Cursor = Cursors.Default
            DialogResult = DialogResult.OK
        Catch ex As Exception
            FormatCommand.LogError(ex, errorText)
        End Try
    End Sub

    ''' <summary>
    ''' Same dialog setup as BrowseTemplate, but the chosen file goes to FooterText.Title and
    ''' DataPathBox.
    ''' </summary>
    Private Sub BrowseDataFile(ByVal sender As Object, ByVal e As System.EventArgs)
        With SourceFileDialog
            .ReadOnlyChecked = True
            .Filter = FormatCommand.Messages.GetTextByEnum(FormatCommand.SymbolKind.General, StringTable.ReadString(48906))
            .FilterIndex = 2
            .Title = FormatCommand.Messages.GetTextByEnum(FormatCommand.SymbolKind.General, StringTable.ReadString(48947))
            .FileName = ""
            .RestoreDirectory = True
            If .ShowDialog() = DialogResult.OK Then
                FormatCommand.Options.FooterText.Title = .FileName
                DataPathBox.Text = .FileName
            End If
        End With

    End Sub

    ''' <summary>
    ''' Builds a new 1-based Collection on each read, keyed by printer name.
    ''' </summary>
    Private ReadOnly Property InstalledPrinters() As Collection
        Get
            Dim col As New Collection
            Dim prnName As String
            For i As Integer = 0 To Printing.PrinterSettings.InstalledPrinters.Count - 1
                prnName = Printing.PrinterSettings.InstalledPrinters(i)
                col.Add(prnName, prnName)
            Next
            Return col
        End Get
    End Property
    ''' <summary>
    ''' Returns the paper sizes of the named printer, keyed by RawKind. Only sizes whose Kind is a
    ''' defined PaperKind value are kept, and a RawKind already added is skipped, so each kind
    ''' appears once. For a name that PrinterSettings reports as not valid, the result is an empty
    ''' collection.
    ''' </summary>
    Private Function GetPaperSizes(ByVal printerName As String) As Collection
        Dim col As New Collection
        Dim prn As New PrintDocument, prnSet As New PrinterSettings
        prnSet.PrinterName = printerName
        If prnSet.IsValid Then
            For Each ps As PaperSize In prnSet.PaperSizes()
                If [Enum].IsDefined(ps.Kind.GetType, ps.Kind) Then
                    If Not col.Contains(ps.RawKind) Then
                        col.Add(ps, ps.RawKind)
                    End If
                End If
            Next
        End If
        prn.Dispose()
        prnSet = Nothing
        Return col
    End Function
    ''' <summary>
    ''' Called on load and from PrinterChanged. The printer list is filled only while it is empty,
    ''' so later calls keep the user's list and only rebuild the paper sizes.
    ''' </summary>
    Private Sub LoadPrintSettings()
        Dim errorText As String = ""
        Dim printerNames As Collection
        Dim s1Doc As New S1MultiDocument

        Try
            FormatCommand.Logger.BeginAction(StringTable.ReadString(27930), StringTable.ReadString(48998), "")

            If PaperSizeComboBox2.Items.Count = 0 Then
                printerNames = InstalledPrinters
                ' VB Collection indexes start at 1, so the loop runs from 1 to Count.
                For i As Integer = 1 To printerNames.Count
                    PaperSizeComboBox2.Items.Add(printerNames(i))
                Next
            End If

            ' Paper sizes are reloaded only when a printer is listed. With no
            ' printer, the list is left as it was.
            If PaperSizeComboBox2.Items.Count > 0 Then
                ' Options.PaperSizes is cleared here, but this method does not refill it; only the
                ' combo box is filled again.
                FontComboBox.Items.Clear()
                FormatCommand.Options.PaperSizes.Clear()
                For Each ps As PaperSize In GetPaperSizes(FormatCommand.Options.Printer.Name)
                    ' A failure on one paper entry is swallowed, so the remaining sizes are still
                    ' listed.
                    Try
                        FontComboBox.Items.Add(New ColorItem(ps.PaperName, CStr(ps.RawKind)))
                    Catch ex As Exception
                    End Try
                Next
            End If

        Catch ex As Exception
            FormatCommand.LogError(ex, errorText)
        End Try
    End Sub
End Class
End Namespace
