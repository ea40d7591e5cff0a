' The preview / print path of 003 reading what its settings and buttons set (issue 16).
Public Class PrintPathTests

    ' Each menu scope is the PrintTag whose branch in CodeElementPrinter.RunPrintPreview prints that scope.
    <Theory>
    <InlineData(FormatCommand.PrintTag.CurrentSolution, FormatCommand.PrintTag.SelectedNodes)>
    <InlineData(FormatCommand.PrintTag.CurrentProject, FormatCommand.PrintTag.SelectedProject)>
    <InlineData(FormatCommand.PrintTag.CurrentSolutionDetails, FormatCommand.PrintTag.Solution)>
    <InlineData(FormatCommand.PrintTag.CurrentProjectDetails, FormatCommand.PrintTag.ActiveProject)>
    <InlineData(FormatCommand.PrintTag.CustomSelection, FormatCommand.PrintTag.SolutionTree)>
    Public Sub EachScopeTagIsTheBranchThatPrintsItsScope(scope As Integer, branch As Integer)
        Assert.Equal(branch, scope)
    End Sub

    ' The keyword table answers for a token only when its table holds it: the Basic parser's Operator kind reads
    ' its language's table (file named by a hidden entry beside the add-in), kinds with no table hold nothing.
    <Fact>
    Public Sub KeywordTableCountsOnlyTheTokensItHolds()
        Dim file As String = FormatCommand.GetAssemblyDirectory() & StringTable.ReadString(20265)
        System.IO.File.WriteAllText(file, "<S20367 S20386=""AndAlso"" S20395=""1, 2"" S20408=""0, 0, 0"" S20423=""0"" />")
        Try
            Dim table As New KeywordTable
            Assert.True(table.Find("andalso", Defaults.MarkupKind.Operator))
            Assert.False(table.Find("total", Defaults.MarkupKind.Operator))
            Assert.False(table.Find("andalso", Defaults.MarkupKind.Text2))
        Finally
            System.IO.File.Delete(file)
        End Try
    End Sub

    ' The line numbering the settings file and the Options dialog hold (LineNumbering.Enabled / Interval) is what
    ' the document a run builds numbers lines by (CodeElementPrinter.BuildDocument).
    <Fact>
    Public Sub ARunNumbersLinesByTheIntervalTheSettingsHold()
        FormatCommand.Options = New DocumentPropertySync()
        FormatCommand.Options.LineNumbering.Enabled = True
        FormatCommand.Options.LineNumbering.Interval = 3
        FormatCommand.Options.Fonts.CurrentFontItems.Add(New clsFontItem("Column", 0, "Column", "DejaVu Sans Mono", 8, "Green", "Transparent", False, False, False, True, False, False))
        Dim doc As New S1PrintDocument(FormatCommand.Options.Fonts, False)
        Dim source As New S1RenderSourceCode(doc)
        Using printer As New CodeElementPrinter() With {.ProjectMembers = New VScodePrint.clsProjectItemMembers()}
            printer.BuildDocument(doc, source)
        End Using
        Assert.True(source.OutputLineNumbers)
        Assert.Equal(3D, source.LineNumberIncrement)
    End Sub

    ' The image folder and alignment set through the Options dialog's own controls, on the dialog made as its job
    ' makes it (AddInCommandBars.ShowOptionsForm), are the values the renderers join an image's path to and align it
    ' by (PrintOptions.ImageFolder / Alignment, BasicRenderer.vb:706-729, PreviewRenderer.vb:750-770): the centre
    ' button is FlowAlignEnum.Center.
    <Fact>
    Public Sub TheOptionsDialogSetsTheImageFolderAndAlignmentTheRenderersRead()
        FormatCommand.Options = New DocumentPropertySync()
        FormatCommand.Messages = New VScodePrint.clsMessages()
        Dim folder As String = System.IO.Path.GetTempPath()
        ' With no settings loaded (README: hidden texts), filling the dialog shows the add-in's error reports (modal forms,
        ' closed by a timer) and stops before PopulateControls' last step, which clears the flag its handlers skip under.
        Using timer As New Timer With {.Interval = 200}, dialog As New PrintSettingsForm()
            AddHandler timer.Tick, Sub()
                                       For Each form As Form In New List(Of Form)(Application.OpenForms.Cast(Of Form))
                                           If form.Modal Then form.Close()
                                       Next
                                   End Sub
            timer.Start()
            dialog.LoadOptions()
            FormatCommand.Messages.ApplyTranslation(FormatCommand.SymbolKind.OptionsForm, dialog, True)
            dialog.PopulateControls(False)
            FormatCommand.IsAddInLoaded2 = False
            dialog.FilePathTextBox.Text = folder
            Dim bar As ToolBar = dialog.AlignmentToolBar
            GetType(ToolBar).GetMethod("OnButtonClick", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance) _
                .Invoke(bar, {New ToolBarButtonClickEventArgs(bar.Buttons(1))})
        End Using
        Assert.Equal(folder, FormatCommand.Options.PrintOptions.ImageFolder)
        Assert.Equal(CInt(FlowAlignEnum.Center), CInt(FormatCommand.Options.PrintOptions.Alignment))
    End Sub

End Class
