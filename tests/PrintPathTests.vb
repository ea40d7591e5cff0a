' The preview / print path of 003 reading what its settings and buttons set.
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
    ' by (PrintOptions.ImageFolder / Alignment, BasicRenderer.vb:703-729, PreviewRenderer.vb:751-772): the centre
    ' button is FlowAlignEnum.Center.
    <Fact>
    Public Sub TheOptionsDialogSetsTheImageFolderAndAlignmentTheRenderersRead()
        FormatCommand.Options = New DocumentPropertySync()
        FormatCommand.Messages = New VScodePrint.clsMessages()
        Dim folder As String = System.IO.Path.GetTempPath()
        ' With no settings loaded (README: hidden texts), the first LoadOptions stops partway and shows the add-in's error
        ' report (a modal form, closed by a timer); PopulateControls then fills the dialog and clears the flag its handlers skip under.
        Using timer As Timer = StartClosingModalForms(), dialog As New PrintSettingsForm()
            FillOptionsDialog(dialog)
            dialog.FilePathTextBox.Text = folder
            Dim bar As ToolBar = dialog.AlignmentToolBar
            GetType(ToolBar).GetMethod("OnButtonClick", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance) _
                .Invoke(bar, {New ToolBarButtonClickEventArgs(bar.Buttons(1))})
        End Using
        Assert.Equal(folder, FormatCommand.Options.PrintOptions.ImageFolder)
        Assert.Equal(CInt(FlowAlignEnum.Center), CInt(FormatCommand.Options.PrintOptions.Alignment))
    End Sub

    ' The print path reads a document's collapsed regions through the host's document table. For a file it does not hold,
    ' the table answers S_FALSE with no document: the read gives no regions rather than throwing into the print run.
    <Fact>
    Public Sub CollapsedRegionsOfAFileTheHostDoesNotHoldAreNone()
        Dim dte As New DocumentTableHost(System.IO.Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "Sample", "Sample.sln"))
        dte.Solution.Projects.Item(1).ProjectItems.Item("Greeter.vb").Open(EnvDTE.Constants.vsViewKindCode).Activate()
        Dim regions As SortedList = New BelveNex.Outlines.Outlines().GetCollapsedRegions(System.IO.Path.Combine(System.IO.Path.GetTempPath(), "Closed.vb"), dte)
        Assert.Equal(0, regions.Count)
    End Sub

    ' The print path parses the rich text a code window copies: the font table is skipped, colours come from the colour
    ' table by \cf, and each \par ends a line.
    <Fact>
    Public Sub TheRtfParserReadsTheLinesAndColoursOfTheCopiedRichText()
        Dim rtf As String = "{\rtf1\ansi\ansicpg1252\deff0{\fonttbl{\f0\fnil\fcharset0 Consolas;}}{\colortbl ;\red0\green0\blue255;}" &
            "\pard\f0\fs20 \cf1 Module\cf0  A\par" & vbCrLf & "End Module\par" & vbCrLf & "}"
        Dim parser As New CodeWindowRtfParser()
        parser.ParseRtfText(rtf)
        Assert.Equal({"Module A", "End Module"}, TextLines(parser))
        Dim first As VScodePrint.clsLineToken = CType(parser.TokenLines.Lines(0), VScodePrint.clsLine).LineTokens.Cast(Of VScodePrint.clsLineToken).First(Function(token) token.HasContent)
        Assert.Equal(New RgbColor(0, 0, 255).ToString(), parser.GetColorTable().GetColor(first.ForegroundColor).ToString())
    End Sub

    ' A destination group marked \* in the copied rich text (here the writer's generator name) holds no text of the
    ' code: the parser's lines are the code's lines alone.
    <Fact>
    Public Sub TheRtfParserSkipsTheMarkedDestinationGroupsOfTheCopiedRichText()
        Dim rtf As String = "{\rtf1\ansi\ansicpg1252\deff0{\fonttbl{\f0\fnil\fcharset0 Consolas;}}{\*\generator Riched20 10.0;}" &
            "\viewkind4\uc1\pard\f0\fs20 Module A\par" & vbCrLf & "End Module\par" & vbCrLf & "}"
        Dim parser As New CodeWindowRtfParser()
        parser.ParseRtfText(rtf)
        Assert.Equal({"Module A", "End Module"}, TextLines(parser))
    End Sub

    ' The copied rich text's colours are named as the print path writes them: each channel is two hex digits, so black,
    ' red and orange keep their zeros, and a colour listed by name gets its own name.
    <Fact>
    Public Sub TheRtfColourTableNamesColoursWithChannelsBelowSixteen()
        Dim parser As New CodeWindowRtfParser()
        parser.ParseRtfText("{\rtf1\ansi{\colortbl ;\red0\green0\blue0;\red255\green0\blue0;\red128\green128\blue0;\red255\green128\blue0;}" &
            "\pard\cf1 A\par" & vbCrLf & "}")
        Assert.Equal({"Black", "Red", "Olive", "FF8000"}, {1, 2, 3, 4}.Select(Function(key) parser.GetColorTable().GetColor(key).ToString()))
    End Sub

    ' The project report's detail table (ProjectReportBuilder, as the project-details print runs it) fills the printable
    ' width: its indent columns, the remainder and the value column add up to it, so the table ends at the right margin.
    <Fact>
    Public Sub TheProjectReportsDetailTableFillsThePrintableWidth()
        FormatCommand.Options = New DocumentPropertySync()
        FormatCommand.Messages = New VScodePrint.clsMessages()
        FormatCommand.Dte = New VsHost.HostDte(System.IO.Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "Sample", "Sample.sln"))
        Using timer As Timer = StartClosingModalForms(), loader As New SolutionTreeLoader(New ImageList())
            loader.LoadSolution(CType(loader.CreateTree(New ImageList()), CheckableTreeView), False, False)
            Dim doc As New S1PrintDocument(FormatCommand.Options.Fonts, False)
            Dim project = FormatCommand.Dte.Solution.Projects.Cast(Of EnvDTE.Project)().First(Function(p) p.Name = "VbLib")
            Call New ProjectReportBuilder().BuildProjectReport(project, doc, loader)
            Dim table = doc.Body.Children.OfType(Of S1RenderArea)().Single().Children.OfType(Of RenderTable)().Last()
            Dim page = doc.PageLayout.PageSettings, width As Double = 0
            For i = 0 To table.Cols.Count - 1
                width += table.Cols(i).Width.ConvertUnit(UnitTypeEnum.Twip)
            Next
            Assert.Equal(CLng(page.Width.ConvertUnit(UnitTypeEnum.Twip)) - CLng(page.LeftMargin.ConvertUnit(UnitTypeEnum.Twip)) -
                         CLng(page.RightMargin.ConvertUnit(UnitTypeEnum.Twip)), CLng(width))
        End Using
    End Sub

    ' The print path's member cache takes a type's lines up to its first procedure; its scan stops at a compiler
    ' directive (#If) among them, so the range starts after that line and never past its own end.
    <Fact>
    Public Sub ATypesLineRangeStartsAfterItsCompilerDirective()
        Dim dir As String = System.IO.Path.Combine(System.IO.Path.GetTempPath(), "linerange-" & Guid.NewGuid().ToString("N"))
        My.Computer.FileSystem.CopyDirectory(System.IO.Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "Sample"), dir)
        Try
            System.IO.File.WriteAllLines(System.IO.Path.Combine(dir, "VbLib", "Shapes.vb"), {"Namespace Shapes", "Public Class Area",
                "#If DEBUG Then", "    Public Width As Integer", "#End If", "    Public Function Compute() As Integer", "        Return 1",
                "    End Function", "End Class", "End Namespace"})
            Dim dte As New VsHost.HostDte(System.IO.Path.Combine(dir, "Sample.sln"))
            Dim area As EnvDTE.CodeElement = CType(dte.Solution.Projects.Item(1).ProjectItems.Item("Shapes.vb").FileCodeModel.CodeElements.Item(1), EnvDTE.CodeNamespace).Members.Item(1)
            Dim first, last As Integer
            Call New VScodePrint.clsProjectItemMembers().FindElementLineRange(area, first, last)
            Assert.Equal({4, 5}, {first, last})
        Finally
            System.IO.Directory.Delete(dir, True)
        End Try
    End Sub

    ' The member cache keeps an element that starts on a line already taken (a type and its first procedure on one
    ' line): it is stored, with its name, under the line that the cache's search gives it.
    <Fact>
    Public Sub TheMemberCacheKeepsAProcedureOnItsTypesLine()
        FormatCommand.Options = New DocumentPropertySync()
        FormatCommand.Messages = New VScodePrint.clsMessages()
        Dim dir As String = System.IO.Path.Combine(System.IO.Path.GetTempPath(), "sameline-" & Guid.NewGuid().ToString("N"))
        My.Computer.FileSystem.CopyDirectory(System.IO.Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "Sample"), dir)
        Try
            System.IO.File.WriteAllLines(System.IO.Path.Combine(dir, "VbLib", "Shapes.vb"), {"Namespace Shapes",
                "Public Class Area : Public Sub Go()", "    End Sub", "End Class", "End Namespace"})
            Dim dte As New VsHost.HostDte(System.IO.Path.Combine(dir, "Sample.sln"))
            FormatCommand.Dte = dte
            Dim item As EnvDTE.ProjectItem = dte.Solution.Projects.Item(1).ProjectItems.Item("Shapes.vb")
            FormatCommand.ActiveProjectItem = item
            Dim flags = Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance
            Dim members As New VScodePrint.clsProjectItemMembers()
            ' RebuildCache opens the file's window by a hidden view name first, which the host refuses (README).
            For Each element As EnvDTE.CodeElement In item.FileCodeModel.CodeElements
                GetType(VScodePrint.clsProjectItemMembers).GetMethod("ResolveMemberData", flags).Invoke(members, {element, item})
            Next
            Dim cache = CType(GetType(VScodePrint.clsProjectItemMembers).GetField("m_htMembers", flags).GetValue(members), SortedList)
            Assert.Contains("Go", cache.Values.Cast(Of FormatCommand.CodeElementInfo).Select(Function(entry) entry.strItemName))
        Finally
            System.IO.Directory.Delete(dir, True)
        End Try
    End Sub

    ' A print request made while a job is printing, here with that job's Cancel pending, stops at once and leaves the
    ' running job's state as it was: its printing flag and the cancel request it has still to read.
    <Fact>
    Public Sub ARequestDuringARunningJobLeavesThatJobsStateAlone()
        FormatCommand.Options = New DocumentPropertySync()
        FormatCommand.Messages = New VScodePrint.clsMessages()
        FormatCommand.Dte = New VsHost.HostDte(System.IO.Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "Sample", "Sample.sln"))
        Dim printing = GetType(CodeElementPrinter).GetField("_isPrinting", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance)
        Using printer As New CodeElementPrinter()
            printing.SetValue(printer, True)
            FormatCommand.CancelRequested = True
            Try
                printer.RunPrintPreview(FormatCommand.ScopeKind.ActiveDocument, Nothing, False)
                Assert.True(CBool(printing.GetValue(printer)))
                Assert.True(FormatCommand.CancelRequested)
            Finally
                FormatCommand.CancelRequested = False
            End Try
        End Using
    End Sub

    ' With line numbering restarting per member, a printed class's lines are numbered by their line in the file until
    ' its property, which is numbered 1, and the lines after it count on from there (CodeElementPrinter.PrintCodeElement).
    ' Each line lies in a collapsed outline and prints as its banner, so the Basic parser, which splits on hidden
    ' characters, is not reached.
    <Fact>
    Public Sub PerMemberNumberingRestartsAtAProperty()
        FormatCommand.Options = New DocumentPropertySync()
        FormatCommand.Messages = New VScodePrint.clsMessages()
        FormatCommand.Options.Entries = New FormatCommand.ElementFormat(15) {}
        For Each font In [Enum].GetNames(GetType(enFonts))
            FormatCommand.Options.Fonts.CurrentFontItems.Add(New clsFontItem(font, 0, font, "DejaVu Sans Mono", 10, "Black", "Transparent", False, False, False, True, False, False))
        Next
        With FormatCommand.Options.LineNumbering
            .Enabled = True
            .Interval = 1
            .isLineNumberRendered = True
            .RestartMode = FormatCommand.TextAlignment.PerMember
        End With
        Dim dir As String = System.IO.Path.Combine(System.IO.Path.GetTempPath(), "permember-" & Guid.NewGuid().ToString("N"))
        My.Computer.FileSystem.CopyDirectory(System.IO.Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "Sample"), dir)
        Try
            System.IO.File.WriteAllLines(System.IO.Path.Combine(dir, "VbLib", "Shapes.vb"), {"Namespace Shapes", "Public Class Area",
                "    Public Width As Integer", "    Public Property Size As Integer", "    Public Height As Integer", "End Class", "End Namespace"})
            Dim dte As New VsHost.HostDte(System.IO.Path.Combine(dir, "Sample.sln"))
            FormatCommand.Dte = dte
            Dim item As EnvDTE.ProjectItem = dte.Solution.Projects.Item(1).ProjectItems.Item("Shapes.vb")
            Dim area As EnvDTE.CodeElement = CType(item.FileCodeModel.CodeElements.Item(1), EnvDTE.CodeNamespace).Members.Item(1)
            Dim flags = Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance
            Using printer As New CodeElementPrinter(), progress As New ProgressForm()
                Dim members As New VScodePrint.clsProjectItemMembers()
                printer.ProjectMembers = members
                GetType(CodeElementPrinter).GetProperty("Logger", flags).SetValue(printer, progress)
                ' RebuildCache opens the file's window by a hidden view name first, which the host refuses (README); the
                ' cache is filled by the member walk it runs after that.
                For Each element As EnvDTE.CodeElement In item.FileCodeModel.CodeElements
                    GetType(VScodePrint.clsProjectItemMembers).GetMethod("ResolveMemberData", flags).Invoke(members, {element, item})
                Next
                Dim outlines = CType(GetType(CodeElementPrinter).GetField("_outlinesByLine", flags).GetValue(printer), SortedList)
                For line = 2 To 6
                    outlines.Add(line, New Outline With {.StartLine = line, .EndLine = line, .IsCollapsed = True, .BannerText = "Line" & line})
                Next
                Dim doc As New S1PrintDocument(FormatCommand.Options.Fonts, False)
                Dim source As New S1RenderSourceCode(doc)
                printer.BuildDocument(doc, source)
                printer.PrintCodeElement(area, 0, True, Nothing, False)
                source.Generate(doc)
                Dim numbers As New List(Of String)
                For Each table In doc.Body.Children.OfType(Of RenderTable)()
                    For row = 0 To table.Rows.Count - 1
                        For col = 0 To table.Cols.Count - 1
                            If TypeOf table.Cells(row, col).RenderObject Is RenderText Then numbers.Add(CType(table.Cells(row, col).RenderObject, RenderText).Text)
                        Next
                    Next
                Next
                Assert.Equal({2, 3, 1, 2, 3}.Select(Function(n) n.ToString(StringTable.ReadString(1071))), numbers)
            End Using
        Finally
            System.IO.Directory.Delete(dir, True)
        End Try
    End Sub

    ' The host with a document table that holds no document.
    ' The parser's lines as text, the empty ones left out, each trimmed.
    Private Shared Function TextLines(parser As CodeWindowRtfParser) As IEnumerable(Of String)
        Return parser.TokenLines.Lines.Cast(Of VScodePrint.clsLine).
            Select(Function(line) String.Concat(line.LineTokens.Cast(Of VScodePrint.clsLineToken).Select(Function(token) token.GetContent(True, 0)))).
            Where(Function(line) line <> "").Select(Function(line) line.Trim())
    End Function

    Private Class DocumentTableHost
        Inherits VsHost.HostDte
        Implements Microsoft.VisualStudio.OLE.Interop.IServiceProvider, IVsRunningDocumentTable

        Public Sub New(solutionFile As String)
            MyBase.New(solutionFile)
        End Sub

        Public Function QueryService(ByRef guidService As Guid, ByRef riid As Guid, ByRef ppvObject As IntPtr) As Integer Implements Microsoft.VisualStudio.OLE.Interop.IServiceProvider.QueryService
            ppvObject = IntPtr.Zero
            If guidService <> GetType(SVsRunningDocumentTable).GUID Then Return VSConstants.E_NOINTERFACE
            ppvObject = Runtime.InteropServices.Marshal.GetIUnknownForObject(Me)
            Return VSConstants.S_OK
        End Function

        Public Function FindAndLockDocument(dwRDTLockType As UInteger, pszMkDocument As String, ByRef ppHier As IVsHierarchy, ByRef pitemid As UInteger, ByRef ppunkDocData As IntPtr, ByRef pdwCookie As UInteger) As Integer Implements IVsRunningDocumentTable.FindAndLockDocument
            ppunkDocData = IntPtr.Zero
            Return VSConstants.S_FALSE
        End Function

        Public Function RegisterAndLockDocument(grfRDTLockType As UInteger, pszMkDocument As String, pHier As IVsHierarchy, itemid As UInteger, punkDocData As IntPtr, ByRef pdwCookie As UInteger) As Integer Implements IVsRunningDocumentTable.RegisterAndLockDocument
            Throw New NotImplementedException()
        End Function
        Public Function LockDocument(grfRDTLockType As UInteger, dwCookie As UInteger) As Integer Implements IVsRunningDocumentTable.LockDocument
            Throw New NotImplementedException()
        End Function
        Public Function UnlockDocument(grfRDTLockType As UInteger, dwCookie As UInteger) As Integer Implements IVsRunningDocumentTable.UnlockDocument
            Throw New NotImplementedException()
        End Function
        Public Function RenameDocument(pszMkDocumentOld As String, pszMkDocumentNew As String, pHier As IntPtr, itemidNew As UInteger) As Integer Implements IVsRunningDocumentTable.RenameDocument
            Throw New NotImplementedException()
        End Function
        Public Function AdviseRunningDocTableEvents(pSink As IVsRunningDocTableEvents, ByRef pdwCookie As UInteger) As Integer Implements IVsRunningDocumentTable.AdviseRunningDocTableEvents
            Throw New NotImplementedException()
        End Function
        Public Function UnadviseRunningDocTableEvents(dwCookie As UInteger) As Integer Implements IVsRunningDocumentTable.UnadviseRunningDocTableEvents
            Throw New NotImplementedException()
        End Function
        Public Function GetDocumentInfo(docCookie As UInteger, ByRef pgrfRDTFlags As UInteger, ByRef pdwReadLocks As UInteger, ByRef pdwEditLocks As UInteger, ByRef pbstrMkDocument As String, ByRef ppHier As IVsHierarchy, ByRef pitemid As UInteger, ByRef ppunkDocData As IntPtr) As Integer Implements IVsRunningDocumentTable.GetDocumentInfo
            Throw New NotImplementedException()
        End Function
        Public Function NotifyDocumentChanged(dwCookie As UInteger, grfDocChanged As UInteger) As Integer Implements IVsRunningDocumentTable.NotifyDocumentChanged
            Throw New NotImplementedException()
        End Function
        Public Function NotifyOnAfterSave(dwCookie As UInteger) As Integer Implements IVsRunningDocumentTable.NotifyOnAfterSave
            Throw New NotImplementedException()
        End Function
        Public Function GetRunningDocumentsEnum(ByRef ppenum As IEnumRunningDocuments) As Integer Implements IVsRunningDocumentTable.GetRunningDocumentsEnum
            Throw New NotImplementedException()
        End Function
        Public Function SaveDocuments(grfSaveOpts As UInteger, pHier As IVsHierarchy, itemid As UInteger, docCookie As UInteger) As Integer Implements IVsRunningDocumentTable.SaveDocuments
            Throw New NotImplementedException()
        End Function
        Public Function NotifyOnBeforeSave(dwCookie As UInteger) As Integer Implements IVsRunningDocumentTable.NotifyOnBeforeSave
            Throw New NotImplementedException()
        End Function
        Public Function RegisterDocumentLockHolder(grfRDLH As UInteger, dwCookie As UInteger, pLockHolder As IVsDocumentLockHolder, ByRef pdwLHCookie As UInteger) As Integer Implements IVsRunningDocumentTable.RegisterDocumentLockHolder
            Throw New NotImplementedException()
        End Function
        Public Function UnregisterDocumentLockHolder(dwLHCookie As UInteger) As Integer Implements IVsRunningDocumentTable.UnregisterDocumentLockHolder
            Throw New NotImplementedException()
        End Function
        Public Function ModifyDocumentFlags(docCookie As UInteger, grfFlags As UInteger, fSet As Integer) As Integer Implements IVsRunningDocumentTable.ModifyDocumentFlags
            Throw New NotImplementedException()
        End Function
    End Class

End Class
