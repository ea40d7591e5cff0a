' Runs one print job for the add-in from start to finish. It first checks that the automation
' object, an open solution and a free _isPrinting flag are all present. It then resets the shared
' FormatCommand state and creates fresh progress, preview and document objects. A Select on the
' print target fills _multiDocument with body documents, after which a summary, a cover and a
' table of contents may be added around them. The finished document is then shown, printed or
' saved. Instance fields such as _isPrinting, _rtfParser and _documentCollection live across
' calls, so the Finally block puts them back for the next run. Option Compare Text makes every "="
' string comparison in this file case-insensitive.
Option Compare Text

Imports System.IO
Imports System.Windows.Forms
Imports EnvDTE
Imports EnvDTE80
Imports BelveNex.PrintPreview

Namespace App
Partial Friend Class CodeElementPrinter
    Implements IDisposable

#Region "UDM PRIVATE FUNCTIONS"

    ''' <summary>
    ''' Runs one print job for the configured PrintTarget and then previews, prints or exports it,
    ''' depending on OutputAction. When a run succeeds, the final document holds the cover (if
    ''' any), then the table of contents (if any), then the body documents, then the summary (if
    ''' any). A run that fails shows a message and produces no output.
    ''' </summary>
    Friend Sub RunPrintPreview(ByVal scope As FormatCommand.ScopeKind, treeLoader As SolutionTreeLoader, ByVal keepOpen As Boolean)

        ' Set before the Try, so even a run that leaves at the first checks updates this format
        ' text. The raw string passes through Messages.ResolveText before it is stored.
        _progressTextFormat = FormatCommand.Messages.ResolveText(StringTable.ReadString(3827))

        ' The print target is copied from the options once, just before the Select. The summary
        ' and TOC steps further down read the options again rather than this local copy.
        Dim l_printTarget As FormatCommand.PrintTag
        Dim l_activeProject As Project
        Dim l_progress As String = ""
        Dim l_ErrNumber As Integer = 0
        ' This flag decides how a run ends. When a branch sets it True, no output is produced, the
        ' progress form is disposed and, in Finally, the preview form is closed.
        Dim l_failed As Boolean
        ' A request made while another job is printing leaves that job's state alone at every
        ' early exit, the cancel exit included.
        Dim l_busy As Boolean = _isPrinting

        ' Stored before the Try so the loader is in place for BuildProjectReport, BuildTree, the
        ' TOC step and ResetNodeTags later in the run. Nothing in this method clears it on exit.
        _nodeLocator = treeLoader

        ' Every Exit Sub below still passes through the Finally block. Unless another job is
        ' already printing, that block resets the shared FormatCommand flags, clears _isPrinting,
        ' releases _rtfParser and closes the windows in _documentCollection, even when nothing
        ' was printed.
        Try
            ' Opens a logged action before any check, so even a run that exits early has a log
            ' entry.
            FormatCommand.Logger.BeginAction(StringTable.ReadString(1242), StringTable.ReadString(3836), "")
            FormatCommand.Logger.AppendLog(StringTable.ReadString(3849))

            ' An unsupported target is rejected before the busy test. Because l_busy was taken
            ' from _isPrinting at entry, this exit still resets the shared state in Finally unless
            ' a job was already printing.
            If FormatCommand.Options.CollapseSettings.PrintTarget = FormatCommand.PrintTag.Unsupported Then
                FormatCommand.ShowMessage(StringTable.ReadString(3874), StringTable.ReadString(3883), MsgBoxStyle.Critical)
                Exit Sub
            End If

            ' Validate active solution object
            If FormatCommand.Dte Is Nothing Then
                ' Without the automation object nothing below can reach the solution, so the run
                ' stops here with a critical message.
                FormatCommand.ShowMessage(StringTable.ReadString(3996), StringTable.ReadString(4005), MsgBoxStyle.Critical)
                Exit Sub
            End If

            ' A run requested while CancelRequested is set does nothing except reset OutputAction
            ' to NoAction.
            If (FormatCommand.CancelRequested) Then
                FormatCommand.OutputAction = FormatCommand.Corner.NoAction
                FormatCommand.Logger.AppendLog(StringTable.ReadString(4149))
                Cursor.Current = Cursors.Default
                WriteLog(StringTable.ReadString(3836), StringTable.ReadString(4228))
                Exit Sub
            End If

            ' Called between the cancel test and the busy test, so the _isPrinting check below
            ' reads the flag as it stands after this call returns.
            FormatCommand.ProcessMessages()

            ' A second guard against overlapping runs. Setting l_busy here makes Finally skip all
            ' of its resets, so the job already in progress keeps its forms, flags and parser.
            If _isPrinting Then
                FormatCommand.ShowMessage(StringTable.ReadString(4285), StringTable.ReadString(4294), MsgBoxStyle.Information)
                l_busy = True
                Exit Sub
            Else
                Dim l_solution As Solution2 = CType(FormatCommand.Dte.Solution, Solution2)
                ' The plain Or evaluates both sides. Either an empty solution or one that is not
                ' open stops the run, and because _isPrinting is still False, Finally runs its
                ' full reset.
                If (l_solution.Count = 0) Or (l_solution.IsOpen = False) Then
                    FormatCommand.ShowMessage(StringTable.ReadString(4385), StringTable.ReadString(4394), MsgBoxStyle.Exclamation)
                    Exit Sub
                End If
                ' _isPrinting is raised only after every precondition has passed. From here on,
                ' every path out of the method, normal or exceptional, reaches the Finally block
                ' that lowers it again.
                _isPrinting = True
            End If

            ' The wait cursor stays on through document building and is set back to Default after
            ' the Select and again in Finally.
            Cursor.Current = Cursors.WaitCursor

            l_failed = False

            FormatCommand.Logger.AppendLog(StringTable.ReadString(4540))

            ' Create objects for preview forms
            Logger = New ProgressForm
            Preview = New PreviewForm
            _multiDocument = New S1MultiDocument
            ' The status message is stored as the product version of the generated multi-document.
            _multiDocument.ProductVersion = FormatCommand.StatusMessage
            _multiDocument.ShowProgress = True

            ' Set the report printer name
            _previewControl = Preview.PreviewControl
            ' The printer name is set here so documents built during the run can use it. It is set
            ' again on the preview control just before the document is shown.
            _previewControl.PrinterName = FormatCommand.Options.ReportPrinter.Caption

            If FormatCommand.Options.HeaderText.Enabled Then
                ' The cover document exists only when header text is enabled. The cover step later
                ' in the method tests the same option before using it, so a disabled header never
                ' reaches a missing cover.
                _coverDocument = New S1PrintDocument(FormatCommand.Options.Fonts, False)
                ApplyPrinterSettings(_coverDocument)
            End If

            ' The contents document is always created, even when the TOC is disabled. Its second
            ' argument carries the StartOnNewPage setting, the same setting later used when the
            ' cover and TOC are inserted.
            _contentsDocument = New S1PrintDocument(FormatCommand.Options.Fonts, FormatCommand.Options.PageSetup.PageBreaks.StartOnNewPage)
            ApplyPrinterSettings(_contentsDocument)

            FormatCommand.Logger.AppendLog(StringTable.ReadString(4567))
            FormatCommand.IsPrinting = False
            FormatCommand.CurrentSourceLine = 1
            FormatCommand.CurrentLineNumber = 1
            FormatCommand.OutputMode = FormatCommand.BorderStyle2.None
            FormatCommand.CurrentProject = Nothing
            FormatCommand.CurrentLine = 1
            FormatCommand.CurrentColumn = 1
            FormatCommand.IsCancelled = False
            ' Clearing both cancel flags here means a cancel left over from an earlier run cannot
            ' stop this one. The cancel test above has already run by this point.
            FormatCommand.CancelRequested = False

            FormatCommand.CurrentLanguage = FormatCommand.LanguageKind.UNKNOWN

            ' The window list starts empty, so the Finally loop closes only windows added during
            ' this run.
            _documentCollection.Clear()

            ' The index builder is reset so the summary built after the Select holds entries from
            ' this run only.
            _indexBuilder.Reset()

            ' Maps the scope to an output action: None exports, SelectedProject prints,
            ' ActiveDocument previews. Any other scope leaves OutputAction as it was, and the
            ' Finally block sets it to NoAction at the end of each run.
            If scope = FormatCommand.ScopeKind.None Then
                FormatCommand.OutputAction = FormatCommand.Corner.Export
            ElseIf scope = FormatCommand.ScopeKind.SelectedProject Then
                FormatCommand.OutputAction = FormatCommand.Corner.Print
            ElseIf scope = FormatCommand.ScopeKind.ActiveDocument Then
                FormatCommand.OutputAction = FormatCommand.Corner.Preview
            End If

            l_printTarget = FormatCommand.Options.CollapseSettings.PrintTarget
            ' PromptBeforeSave is turned off while documents are processed. The old value is kept
            ' in _savedPromptBeforeSave and restored both after the Select and in Finally, so it
            ' comes back even after an exception.
            _savedPromptBeforeSave = PromptBeforeSave
            PromptBeforeSave = False

            ' ProjectCount becomes the maximum in each StartProgress call made by the branches of
            ' the Select.
            FormatCommand.ProjectCount = FormatCommand.Dte.Solution.Projects.Count
            _operationCount = 1
            If FormatCommand.Dte Is Nothing Then
                _isPrinting = False
                FormatCommand.ShowMessage(StringTable.ReadString(4594), StringTable.ReadString(4603), MsgBoxStyle.Exclamation)
            Else
                ' Runs before the RTF parser is created and before any branch of the Select.
                DetectLegacyVersion()

                ' A new parser is created for each run and released in Finally by setting the
                ' field to Nothing.
                _rtfParser = New CodeWindowRtfParser
                FormatCommand.Logger.AppendLog(StringTable.ReadString(4672))

                ' Each Case builds body documents for one kind of target. A target with no Case
                ' here, such as the summary or no-contents targets, adds no body document but
                ' still passes on to the cover, TOC and output steps.
                Select Case l_printTarget
                    Case FormatCommand.PrintTag.ActiveProject
                        Dim l_doc As Document = Nothing
                        ' Any exception raised while reading ActiveDocument is swallowed and
                        ' leaves l_doc as Nothing. A failed read is therefore handled the same as
                        ' having no active document, and the same pattern repeats in the later
                        ' Cases.
                        Try
                            l_doc = FormatCommand.Dte.ActiveDocument
                        Catch ex As Exception
                        End Try
                        ' With no active document, the project chosen in the IDE is printed
                        ' instead of the project that contains the open file.
                        If (l_doc Is Nothing) Then
                            l_activeProject = FormatCommand.GetSelectedProject()
                            If (l_activeProject Is Nothing) Then
                                ' The progress form is disposed before the message box is shown,
                                ' and the Nothing check lets the later failure cleanup skip it.
                                If Not Logger Is Nothing Then
                                    Logger.Dispose()
                                    Logger = Nothing
                                End If

                                FormatCommand.ShowMessage(StringTable.ReadString(4699), StringTable.ReadString(4708), MsgBoxStyle.Exclamation)

                                l_failed = True
                            Else
                                Dim l_builder As ProjectReportBuilder
                                l_builder = New ProjectReportBuilder
                                ' A fresh body document is built for the project and appended to
                                ' the multi-document. The False passed to AddDocument is the same
                                ' argument used for every appended body and summary document in
                                ' this method.
                                _printDocument = New S1PrintDocument(FormatCommand.Options.Fonts, False)
                                ApplyPrinterSettings(_printDocument)

                                WriteLog(StringTable.ReadString(3836), String.Format(StringTable.ReadString(4908), l_activeProject.Name))
                                l_builder.BuildProjectReport(l_activeProject, _printDocument, _nodeLocator)
                                WriteLog(StringTable.ReadString(3836), StringTable.ReadString(4965))

                                Logger.CurrentStatus = StringTable.ReadString(4976)

                                _multiDocument.AddDocument(_printDocument, False)
                                Logger.CurrentStatus = ""

                                ' The builder is disposed as soon as its document has been added,
                                ' and it is created again for each use.
                                l_builder.Dispose()
                                l_builder = Nothing
                            End If
                        Else
                            ' TypeOf returns False when ProjectItem is Nothing. An active document
                            ' with no project item therefore takes neither branch and leaves
                            ' l_failed False, so the run goes on to the output steps with no body
                            ' document.
                            If (TypeOf (FormatCommand.Dte.ActiveDocument.ProjectItem) Is ProjectItem) Then
                                Try
                                    ' l_progress names the current step. LogError in the Catch
                                    ' below receives it, so the error log shows how far the branch
                                    ' had got.
                                    l_progress = StringTable.ReadString(5007)

                                    l_activeProject = FormatCommand.GetContainingProject(FormatCommand.Dte.ActiveDocument.ProjectItem)

                                    If (l_activeProject Is Nothing) Then
                                        ' When no containing project is found, the message lists
                                        ' the item name, its display language and its language,
                                        ' all read from the project item's Kind.
                                        FormatCommand.ShowMessage(String.Format(FormatCommand.Messages.ResolveText(StringTable.ReadString(5098)), FormatCommand.Dte.ActiveDocument.ProjectItem.Name, FormatCommand.GetLanguageDisplayName(FormatCommand.Dte.ActiveDocument.ProjectItem.Kind).ToString(), FormatCommand.GetLanguageFromName(FormatCommand.Dte.ActiveDocument.ProjectItem.Kind)), MsgBoxStyle.Exclamation)
                                        l_failed = True
                                    Else
                                        Dim l_builder As ProjectReportBuilder
                                        l_builder = New ProjectReportBuilder
                                        _printDocument = New S1PrintDocument(FormatCommand.Options.Fonts, False)
                                        ApplyPrinterSettings(_printDocument)

                                        l_progress = StringTable.ReadString(5107)

                                        WriteLog(StringTable.ReadString(3836), String.Format(StringTable.ReadString(4908), l_activeProject.Name))
                                        l_builder.BuildProjectReport(l_activeProject, _printDocument, _nodeLocator)

                                        Logger.CurrentStatus = FormatCommand.Messages.ResolveText(StringTable.ReadString(5202))
                                        l_progress = StringTable.ReadString(5211)
                                        _multiDocument.AddDocument(_printDocument, False)

                                        WriteLog(StringTable.ReadString(3836), String.Format(StringTable.ReadString(4965), l_activeProject.Name))
                                        Logger.CurrentStatus = ""
                                        l_builder.Dispose()
                                        l_builder = Nothing
                                    End If

                                Catch ex As Exception

                                    If Not Logger Is Nothing Then
                                        Logger.Dispose()
                                        Logger = Nothing
                                    End If
                                    ' An exception in this branch is logged and marks the run as
                                    ' failed. It does not reach the outer Catch.
                                    FormatCommand.LogError(ex, l_progress)

                                    l_failed = True

                                End Try
                            End If
                        End If

                    ' Solution printing is handed entirely to PrintSolution. This Case only checks
                    ' that Dte and its Solution exist and logs before and after the call.
                    Case FormatCommand.PrintTag.Solution
                        If FormatCommand.Dte Is Nothing Then
                            FormatCommand.ShowMessage(StringTable.ReadString(4594), StringTable.ReadString(4603), MsgBoxStyle.Exclamation)
                            l_failed = True
                        Else
                            If FormatCommand.Dte.Solution Is Nothing Then
                                FormatCommand.ShowMessage(StringTable.ReadString(4594), StringTable.ReadString(5288), MsgBoxStyle.Exclamation)
                                l_failed = True
                            Else
                                WriteLog(StringTable.ReadString(3836), String.Format(StringTable.ReadString(5379)))
                                PrintSolution()
                                WriteLog(StringTable.ReadString(3836), StringTable.ReadString(4965))
                            End If
                        End If

                    Case FormatCommand.PrintTag.SelectedNodes
                        If FormatCommand.Dte.Solution Is Nothing Then
                            FormatCommand.ShowMessage(StringTable.ReadString(4594), StringTable.ReadString(5288), MsgBoxStyle.Exclamation)
                            l_failed = True
                        Else
                            ' The progress form is shown and brought forward, and pending messages
                            ' are processed, before StartProgress. The same order is used in the
                            ' later Cases.
                            Logger.Show()
                            Logger.BringToFront()
                            FormatCommand.ProcessMessages()
                            Logger.StartProgress(FormatCommand.BorderSide.Items, FormatCommand.ProjectCount, Title)
                            WriteLog(StringTable.ReadString(3836), String.Format(StringTable.ReadString(5426), Title))
                            ' PrintSelectedNode returns no status, so this Case can fail only
                            ' through the Solution check above or through an exception caught by
                            ' the outer Catch.
                            PrintSelectedNode()
                            WriteLog(StringTable.ReadString(3836), StringTable.ReadString(4965))
                        End If

                    Case FormatCommand.PrintTag.Selection
                        Dim l_doc As Document = Nothing
                        Try
                            l_doc = FormatCommand.Dte.ActiveDocument
                        Catch ex As Exception
                        End Try
                        If l_doc Is Nothing Then
                            FormatCommand.ShowMessage(StringTable.ReadString(5467), StringTable.ReadString(5476), MsgBoxStyle.Exclamation)
                            l_failed = True
                        Else
                            ' The active document's Selection is cast to TextSelection. A Nothing
                            ' result is reported with its own message.
                            Dim l_selection As TextSelection = CType(FormatCommand.Dte.ActiveDocument.Selection, TextSelection)
                            If l_selection Is Nothing Then
                                FormatCommand.ShowMessage(StringTable.ReadString(5587), StringTable.ReadString(5596), MsgBoxStyle.Exclamation)
                                l_failed = True
                            Else
                                Try
                                    FormatCommand.ActiveProjectItem = FormatCommand.Dte.ActiveDocument.ProjectItem
                                    ' Only items that have a file are tested against the exclude
                                    ' patterns. An item with FileCount 0 goes straight to the
                                    ' project lookup.
                                    If FormatCommand.ActiveProjectItem.FileCount > 0 Then
                                        Dim l_fileName As String = FormatCommand.GetProjectItemFileName(FormatCommand.ActiveProjectItem)
                                        Dim l_pattern As String = ""
                                        ' l_pattern goes in empty and is then written to the log
                                        ' and the message. After a match it holds the pattern that
                                        ' excluded the file.
                                        If FormatCommand.MatchesExcludePattern(l_fileName, l_pattern) Then
                                            WriteLog(StringTable.ReadString(3836), String.Format(StringTable.ReadString(5695), FormatCommand.ActiveProjectItem.Name, l_pattern))
                                            FormatCommand.ShowMessage(String.Format(FormatCommand.Messages.ResolveText(StringTable.ReadString(5877)), FormatCommand.ActiveProjectItem.Name, l_pattern), MsgBoxStyle.Exclamation)
                                            l_failed = True
                                        End If
                                    End If
                                    If Not l_failed Then
                                        l_progress = StringTable.ReadString(5886)
                                        WriteLog(StringTable.ReadString(3836), String.Format(StringTable.ReadString(5959), FormatCommand.ActiveProjectItem.Name))
                                        ' The containing project becomes CurrentProject, and its
                                        ' DTE's Solution becomes ActiveSolution, for use by the
                                        ' printing routine called below.
                                        FormatCommand.CurrentProject = FormatCommand.GetContainingProject(FormatCommand.ActiveProjectItem)
                                        If FormatCommand.CurrentProject Is Nothing Then
                                            FormatCommand.ShowMessage(String.Format(FormatCommand.Messages.ResolveText(StringTable.ReadString(5098)), FormatCommand.ActiveProjectItem.Name, FormatCommand.GetLanguageDisplayName(FormatCommand.ActiveProjectItem.Kind).ToString(), FormatCommand.GetItemLanguage(FormatCommand.ActiveProjectItem).ToString()), MsgBoxStyle.Exclamation)
                                            l_failed = True
                                        Else
                                            FormatCommand.ActiveSolution = FormatCommand.CurrentProject.DTE.Solution
                                            ' OutputMode is switched to Body before the selection
                                            ' is printed. The cover, contents and summary steps
                                            ' change it again later.
                                            FormatCommand.OutputMode = FormatCommand.BorderStyle2.Body
                                            Logger.Show()
                                            Preview.Refresh()
                                            Logger.BringToFront()
                                            FormatCommand.ProcessMessages()
                                            Logger.StartProgress(FormatCommand.BorderSide.Items, FormatCommand.ProjectCount, Title)
                                            l_progress = StringTable.ReadString(6020)
                                            WriteLog(StringTable.ReadString(3836), String.Format(StringTable.ReadString(6103), FormatCommand.ActiveProjectItem.Name))
                                            ' The printing routine's Boolean result is used
                                            ' directly as the failure flag, so True means the run
                                            ' fails and no output is produced.
                                            l_failed = PrintSelection(l_selection)
                                            WriteLog(StringTable.ReadString(3836), String.Format(StringTable.ReadString(6136), FormatCommand.ActiveProjectItem.Name))
                                        End If
                                    End If
                                Catch ex As Exception
                                    FormatCommand.LogError(ex, l_progress)
                                    l_failed = True
                                End Try
                            End If
                        End If

                    ' This Case follows the same checks as the Selection Case but calls
                    ' PrintCurrentElement with the project item and the selection. Unlike the
                    ' Selection Case, its Catch also disposes the progress form.
                    Case FormatCommand.PrintTag.CurrentElement
                        Dim l_doc As Document = Nothing
                        Try
                            l_doc = FormatCommand.Dte.ActiveDocument
                        Catch ex As Exception
                        End Try
                        If l_doc Is Nothing Then
                            FormatCommand.ShowMessage(StringTable.ReadString(5467), StringTable.ReadString(5476), MsgBoxStyle.Exclamation)
                            l_failed = True
                        Else
                            Dim l_selection As TextSelection = CType(FormatCommand.Dte.ActiveDocument.Selection, TextSelection)
                            If l_selection Is Nothing Then
                                FormatCommand.ShowMessage(StringTable.ReadString(6147), StringTable.ReadString(6156), MsgBoxStyle.Exclamation)
                                l_failed = True
                            Else
                                Try
                                    FormatCommand.ActiveProjectItem = FormatCommand.Dte.ActiveDocument.ProjectItem
                                    If FormatCommand.ActiveProjectItem.FileCount > 0 Then
                                        Dim l_fileName As String = FormatCommand.GetProjectItemFileName(FormatCommand.ActiveProjectItem)
                                        Dim l_pattern As String = ""
                                        If FormatCommand.MatchesExcludePattern(l_fileName, l_pattern) Then
                                            WriteLog(StringTable.ReadString(3836), String.Format(StringTable.ReadString(5695), FormatCommand.ActiveProjectItem.Name, l_pattern))
                                            FormatCommand.ShowMessage(String.Format(FormatCommand.Messages.ResolveText(StringTable.ReadString(6265)), FormatCommand.ActiveProjectItem.Name, l_pattern), MsgBoxStyle.Exclamation)
                                            l_failed = True
                                        End If
                                    End If
                                    If Not l_failed Then
                                        WriteLog(StringTable.ReadString(3836), String.Format(StringTable.ReadString(6274), FormatCommand.ActiveProjectItem.Name))
                                        FormatCommand.CurrentProject = FormatCommand.GetContainingProject(FormatCommand.ActiveProjectItem)
                                        If FormatCommand.CurrentProject Is Nothing Then
                                            FormatCommand.ShowMessage(String.Format(FormatCommand.Messages.ResolveText(StringTable.ReadString(5098)), FormatCommand.ActiveProjectItem.Name, FormatCommand.GetLanguageDisplayName(FormatCommand.ActiveProjectItem.Kind), FormatCommand.GetItemLanguage(FormatCommand.ActiveProjectItem).ToString()), MsgBoxStyle.Exclamation)
                                            l_failed = True
                                        Else
                                            WriteLog(StringTable.ReadString(3836), String.Format(StringTable.ReadString(6365), FormatCommand.ActiveProjectItem.Name, FormatCommand.CurrentProject.Name))
                                            FormatCommand.ActiveSolution = FormatCommand.CurrentProject.DTE.Solution
                                            FormatCommand.OutputMode = FormatCommand.BorderStyle2.Body
                                            Logger.Show()
                                            Preview.Refresh()
                                            Logger.BringToFront()
                                            FormatCommand.ProcessMessages()
                                            Logger.StartProgress(FormatCommand.BorderSide.Items, FormatCommand.ProjectCount, Title)
                                            l_progress = StringTable.ReadString(6426)
                                            ' As in the other element Cases, a True result from
                                            ' PrintCurrentElement marks the whole run as failed.
                                            l_failed = PrintCurrentElement(FormatCommand.ActiveProjectItem, l_selection)
                                        End If
                                    End If
                                Catch ex As Exception
                                    If Not Logger Is Nothing Then
                                        Logger.Dispose()
                                        Logger = Nothing
                                    End If
                                    FormatCommand.LogError(ex, l_progress)
                                    l_failed = True
                                End Try
                            End If
                        End If

                    ' This Case logs an extra entry before reading the active document. Otherwise
                    ' it mirrors CurrentElement and passes the item and the selection to
                    ' PrintSelectedElement.
                    Case FormatCommand.PrintTag.SelectedElement
                        FormatCommand.Logger.AppendLog(StringTable.ReadString(6515))
                        Dim l_doc As Document = Nothing
                        Try
                            l_doc = FormatCommand.Dte.ActiveDocument
                        Catch ex As Exception
                        End Try
                        If l_doc Is Nothing Then
                            FormatCommand.ShowMessage(StringTable.ReadString(5467), StringTable.ReadString(5476), MsgBoxStyle.Exclamation)
                            l_failed = True
                        Else
                            Dim l_selection As TextSelection = CType(FormatCommand.Dte.ActiveDocument.Selection, TextSelection)
                            If l_selection Is Nothing Then
                                FormatCommand.ShowMessage(StringTable.ReadString(6542), StringTable.ReadString(6551), MsgBoxStyle.Exclamation)
                                l_failed = True
                            Else
                                Try
                                    FormatCommand.ActiveProjectItem = FormatCommand.Dte.ActiveDocument.ProjectItem
                                    If FormatCommand.ActiveProjectItem.FileCount > 0 Then
                                        Dim l_fileName As String = FormatCommand.GetProjectItemFileName(FormatCommand.ActiveProjectItem)
                                        Dim l_pattern As String = ""
                                        If FormatCommand.MatchesExcludePattern(l_fileName, l_pattern) Then
                                            WriteLog(StringTable.ReadString(3836), String.Format(StringTable.ReadString(5695), FormatCommand.ActiveProjectItem.Name, l_pattern))
                                            FormatCommand.ShowMessage(String.Format(FormatCommand.Messages.ResolveText(StringTable.ReadString(6658)), FormatCommand.ActiveProjectItem.Name, l_pattern), MsgBoxStyle.Exclamation)
                                            l_failed = True
                                        End If
                                    End If
                                    If Not l_failed Then
                                        WriteLog(StringTable.ReadString(3836), String.Format(StringTable.ReadString(6274), FormatCommand.ActiveProjectItem.Name))
                                        FormatCommand.CurrentProject = FormatCommand.GetContainingProject(FormatCommand.ActiveProjectItem)
                                        If FormatCommand.CurrentProject Is Nothing Then
                                            FormatCommand.ShowMessage(String.Format(FormatCommand.Messages.ResolveText(StringTable.ReadString(5098)), FormatCommand.ActiveProjectItem.Name, FormatCommand.GetLanguageDisplayName(FormatCommand.ActiveProjectItem.Kind).ToString(), FormatCommand.GetItemLanguage(FormatCommand.ActiveProjectItem).ToString()), MsgBoxStyle.Exclamation)
                                            l_failed = True
                                        Else
                                            FormatCommand.ActiveSolution = FormatCommand.CurrentProject.DTE.Solution
                                            FormatCommand.OutputMode = FormatCommand.BorderStyle2.Body
                                            WriteLog(StringTable.ReadString(3836), String.Format(StringTable.ReadString(6365), FormatCommand.ActiveProjectItem.Name, FormatCommand.CurrentProject.Name))
                                            Logger.Show()
                                            Preview.Refresh()
                                            Logger.BringToFront()
                                            FormatCommand.ProcessMessages()
                                            Logger.StartProgress(FormatCommand.BorderSide.Items, FormatCommand.ProjectCount, Title)
                                            l_progress = StringTable.ReadString(6667)
                                            l_failed = PrintSelectedElement(FormatCommand.ActiveProjectItem, l_selection)
                                        End If
                                    End If
                                Catch ex As Exception
                                    FormatCommand.LogError(ex, l_progress)
                                    l_failed = True
                                End Try
                            End If
                        End If

                    ' The code-element Case uses its own exclusion message, and its result comes
                    ' from TrySelectCodeElement, where True again means failure.
                    Case FormatCommand.PrintTag.CodeElement
                        Dim l_doc As Document = Nothing
                        Try
                            l_doc = FormatCommand.Dte.ActiveDocument
                        Catch ex As Exception
                        End Try
                        If l_doc Is Nothing Then
                            FormatCommand.ShowMessage(StringTable.ReadString(5467), StringTable.ReadString(5476), MsgBoxStyle.Exclamation)
                            l_failed = True
                        Else
                            Dim l_selection As TextSelection = CType(FormatCommand.Dte.ActiveDocument.Selection, TextSelection)
                            If l_selection Is Nothing Then
                                FormatCommand.ShowMessage(StringTable.ReadString(6752), StringTable.ReadString(6761), MsgBoxStyle.Exclamation)
                                l_failed = True
                            Else
                                Try
                                    FormatCommand.ActiveProjectItem = FormatCommand.Dte.ActiveDocument.ProjectItem
                                    If FormatCommand.ActiveProjectItem.FileCount > 0 Then
                                        Dim l_fileName As String = FormatCommand.GetProjectItemFileName(FormatCommand.ActiveProjectItem)
                                        Dim l_pattern As String = ""
                                        If FormatCommand.MatchesExcludePattern(l_fileName, l_pattern) Then
                                            WriteLog(StringTable.ReadString(3836), String.Format(StringTable.ReadString(5695), FormatCommand.ActiveProjectItem.Name, l_pattern))
                                            FormatCommand.ShowMessage(String.Format(FormatCommand.Messages.ResolveText(StringTable.ReadString(6919)), FormatCommand.ActiveProjectItem.Name, l_pattern), MsgBoxStyle.Exclamation)
                                            l_failed = True
                                        End If
                                    End If
                                    If Not l_failed Then
                                        WriteLog(StringTable.ReadString(3836), String.Format(StringTable.ReadString(6274), FormatCommand.ActiveProjectItem.Name))
                                        FormatCommand.CurrentProject = FormatCommand.GetContainingProject(FormatCommand.ActiveProjectItem)
                                        If FormatCommand.CurrentProject Is Nothing Then
                                            FormatCommand.ShowMessage(String.Format(FormatCommand.Messages.ResolveText(StringTable.ReadString(5098)), FormatCommand.ActiveProjectItem.Name, FormatCommand.GetLanguageDisplayName(FormatCommand.ActiveProjectItem.Kind), FormatCommand.GetItemLanguage(FormatCommand.ActiveProjectItem).ToString()), MsgBoxStyle.Exclamation)
                                            l_failed = True
                                        Else
                                            FormatCommand.ActiveSolution = FormatCommand.CurrentProject.DTE.Solution
                                            FormatCommand.OutputMode = FormatCommand.BorderStyle2.Body
                                            WriteLog(StringTable.ReadString(3836), String.Format(StringTable.ReadString(6365), FormatCommand.ActiveProjectItem.Name, FormatCommand.CurrentProject.Name))
                                            Logger.Show()
                                            Preview.Refresh()
                                            Logger.BringToFront()
                                            FormatCommand.ProcessMessages()
                                            Logger.StartProgress(FormatCommand.BorderSide.Items, FormatCommand.ProjectCount, Title)
                                            l_progress = StringTable.ReadString(6928)
                                            l_failed = TrySelectCodeElement(FormatCommand.ActiveProjectItem, l_selection)
                                        End If
                                    End If
                                Catch ex As Exception
                                    FormatCommand.LogError(ex, l_progress)
                                    l_failed = True
                                End Try
                            End If
                        End If

                    ' The item comes from the active document when there is one. Otherwise it
                    ' comes from the selection in the IDE, through GetSelectedProjectItem2.
                    Case FormatCommand.PrintTag.ProjectItem
                        Dim l_item As ProjectItem = Nothing
                        Dim l_doc As Document = Nothing
                        Try
                            l_doc = FormatCommand.Dte.ActiveDocument
                        Catch ex As Exception
                        End Try
                        If l_doc Is Nothing Then
                            ' Here the fallback is a selected project item, unlike the
                            ' ActiveProject Case, which falls back to a selected project.
                            l_item = FormatCommand.GetSelectedProjectItem2()
                        Else
                            If TypeOf FormatCommand.Dte.ActiveDocument.ProjectItem Is ProjectItem Then
                                l_item = FormatCommand.Dte.ActiveDocument.ProjectItem
                            End If
                        End If
                        If l_item Is Nothing Then
                            If Not Logger Is Nothing Then
                                Logger.Dispose()
                                Logger = Nothing
                            End If
                            FormatCommand.ShowMessage(StringTable.ReadString(7027), StringTable.ReadString(7036), MsgBoxStyle.Exclamation)
                            l_failed = True
                        Else
                            FormatCommand.ProcessMessages()
                            Try
                                ' l_reason and l_matchedPattern record why an item was skipped.
                                ' Only one of them is filled, and l_reason being non-empty picks
                                ' which message is shown.
                                Dim l_skip As Boolean = False
                                Dim l_reason As String = ""
                                Dim l_matchedPattern As String = ""
                                Logger.Show()
                                Preview.Refresh()
                                Logger.BringToFront()
                                l_skip = False
                                Logger.StartProgress(FormatCommand.BorderSide.Items, FormatCommand.ProjectCount, Title)
                                If l_item Is Nothing Then
                                    WriteLog(StringTable.ReadString(3836), String.Format(StringTable.ReadString(7202)))
                                Else
                                    ' An item with no files is only logged. l_skip stays False,
                                    ' and because the test below needs FileCount > 0, such an item
                                    ' goes straight to PrintProjectItem.
                                    If l_item.FileCount = 0 Then
                                        WriteLog(StringTable.ReadString(3836), String.Format(StringTable.ReadString(7277), l_item.Name))
                                    Else
                                        ' Under Option Compare Text this kind comparison ignores
                                        ' case, so the result is the same whatever case
                                        ' GetItemKind returns.
                                        If FormatCommand.GetItemKind(l_item) = StringTable.ReadString(7376) Then
                                            ' The extension is upper-cased before the lookup. For
                                            ' a file named Form1.vb the value checked is ".VB".
                                            Dim l_extension As String = Path.GetExtension(FormatCommand.GetProjectItemFileName(l_item)).ToUpper()
                                            ' An extension counts as listed when the add-in knows it (FormatCommand.Extensions).
                                            If Not FormatCommand.Extensions.ContainsExtension(l_extension) Then
                                                ' Not binds tighter than And, so this reads (Not
                                                ' IncludeGeneratedFiles) And (name contains the
                                                ' marker). String.Contains is ordinal and is not
                                                ' affected by Option Compare Text, which is why the
                                                ' name is lower-cased first.
                                                If Not FormatCommand.Options.CollapseSettings.IncludeGeneratedFiles And l_item.Name.ToLower().Contains(StringTable.ReadString(7453)) Then
                                                    l_skip = True
                                                    l_reason = String.Format(StringTable.ReadString(7474), l_extension)
                                                Else
                                                    ' An item with an unlisted extension is skipped only
                                                    ' when it has neither a sub-project nor child items.
                                                    ' An unlisted item that contains children is still
                                                    ' printed.
                                                    If l_item.SubProject Is Nothing And l_item.ProjectItems Is Nothing Then
                                                        l_reason = String.Format(StringTable.ReadString(7573), l_extension)
                                                        l_skip = True
                                                    End If
                                                End If
                                            Else
                                                ' A listed extension can still be skipped by the
                                                ' generated-file name test, and the reason then
                                                ' names the item rather than the extension.
                                                If Not FormatCommand.Options.CollapseSettings.IncludeGeneratedFiles And l_item.Name.ToLower().Contains(StringTable.ReadString(7453)) Then
                                                    l_reason = String.Format(StringTable.ReadString(7753), l_item.Name)
                                                    l_skip = True
                                                End If
                                            End If
                                        End If
                                    End If
                                End If
                                ' Exclude patterns are tested only when no earlier rule has
                                ' skipped the item. A match fills l_matchedPattern and leaves
                                ' l_reason empty, which selects the pattern message below.
                                If Not l_skip And l_item.FileCount > 0 Then
                                    Dim l_fileName As String = FormatCommand.GetProjectItemFileName(l_item)
                                    Dim l_pattern As String = ""
                                    If FormatCommand.MatchesExcludePattern(l_fileName, l_pattern) Then
                                        l_matchedPattern = l_pattern
                                        l_skip = True
                                    End If
                                End If
                                If l_skip Then
                                    If l_reason.Length > 0 Then
                                        WriteLog(StringTable.ReadString(3836), String.Format(StringTable.ReadString(7872), l_item.Name, l_reason))
                                        ' Both skip messages mark the run as failed, so a skipped
                                        ' item produces no preview, print or export.
                                        l_failed = True
                                        FormatCommand.ShowMessage(String.Format(FormatCommand.Messages.ResolveText(StringTable.ReadString(7949)), l_item.Name, l_reason), MsgBoxStyle.Exclamation)
                                    Else
                                        WriteLog(StringTable.ReadString(3836), String.Format(StringTable.ReadString(7958), l_item.Name, l_matchedPattern))
                                        FormatCommand.ShowMessage(String.Format(FormatCommand.Messages.ResolveText(StringTable.ReadString(8067)), l_item.Name, l_matchedPattern), MsgBoxStyle.Exclamation)
                                        l_failed = True
                                    End If
                                    ' The status text is set after either message, whether the
                                    ' item was skipped for a reason or by a pattern.
                                    Logger.StatusMessage = String.Format(FormatCommand.Messages.ResolveText(StringTable.ReadString(8076)), l_item.Name)
                                Else
                                    ' The item passed every test and is printed. The True argument
                                    ' is the only value this method passes for the second
                                    ' parameter.
                                    PrintProjectItem(l_item, True)
                                End If
                                FormatCommand.ProcessMessages()
                            Catch ex As Exception
                                If Not Logger Is Nothing Then
                                    Logger.Dispose()
                                    Logger = Nothing
                                End If
                                FormatCommand.LogError(ex, l_progress)
                                l_failed = True
                            End Try
                        End If

                    Case FormatCommand.PrintTag.SelectedProject
                        Dim l_project As Project = Nothing
                        ' GetSelectedProject2 supplies the project here, and the progress form is
                        ' shown only when it returns one.
                        l_project = FormatCommand.GetSelectedProject2()
                        If Not l_project Is Nothing Then
                            Logger.Show()
                            Preview.Refresh()
                            Logger.BringToFront()
                            FormatCommand.ProcessMessages()
                            Logger.StartProgress(FormatCommand.BorderSide.Items, FormatCommand.ProjectCount, Title)
                            ' The whole project is processed with both counters starting at 1.
                            ProcessProject(l_project, 1, 1)
                        Else
                            If Not Logger Is Nothing Then
                                Logger.Dispose()
                                Logger = Nothing
                            End If
                            FormatCommand.ShowMessage(StringTable.ReadString(8085), StringTable.ReadString(8094), MsgBoxStyle.Exclamation)
                            l_failed = True
                        End If

                    ' This Case has no failure path of its own. It prints the checked solution
                    ' tree held by the loader passed into this method.
                    Case FormatCommand.PrintTag.SolutionTree
                        Logger.Show()
                        Logger.BringToFront()
                        Preview.Refresh()
                        FormatCommand.ProcessMessages()
                        Logger.StartProgress(FormatCommand.BorderSide.Items, FormatCommand.ProjectCount, Title)
                        Dim l_tree As CheckableTreeView = _nodeLocator.SolutionView
                        BuildTree(l_tree)

                End Select
            End If

            ' After the Select the saved PromptBeforeSave value is put back on the normal path.
            ' Finally restores it again for paths that leave through an exception.
            FormatCommand.ProcessMessages()
            PromptBeforeSave = _savedPromptBeforeSave
            Cursor.Current = Cursors.Default

            ' A failed run disposes the progress form and clears _isPrinting here. Finally then
            ' closes the preview form because l_failed is True.
            If l_failed Then
                If Not Logger Is Nothing Then
                    Logger.Dispose()
                    Logger = Nothing
                End If
                _isPrinting = False
            Else
                ' A summary is produced only when the layout is Summary and the target is one of
                ' the eight Summary targets. Each Or operand is evaluated, since plain Or does not
                ' short-circuit.
                If FormatCommand.Options.CollapseSettings.ReportLayout = FormatCommand.ContentAlignment2.Summary Then
                    If FormatCommand.Options.CollapseSettings.PrintTarget = FormatCommand.PrintTag.SummaryProject Or _
                       FormatCommand.Options.CollapseSettings.PrintTarget = FormatCommand.PrintTag.SummarySolution Or _
                       FormatCommand.Options.CollapseSettings.PrintTarget = FormatCommand.PrintTag.SummarySelection Or _
                       FormatCommand.Options.CollapseSettings.PrintTarget = FormatCommand.PrintTag.SummaryElement Or _
                       FormatCommand.Options.CollapseSettings.PrintTarget = FormatCommand.PrintTag.SummaryItem Or _
                       FormatCommand.Options.CollapseSettings.PrintTarget = FormatCommand.PrintTag.SummaryTree Or _
                       FormatCommand.Options.CollapseSettings.PrintTarget = FormatCommand.PrintTag.SummaryNodes Or _
                       FormatCommand.Options.CollapseSettings.PrintTarget = FormatCommand.PrintTag.SummaryCode Then

                        ' The summary needs _renderSource for its text style, so without it no
                        ' summary document is added.
                        If Not _renderSource Is Nothing Then
                            Dim objPrintDoc As S1PrintDocument
                            ' The summary page-break setting goes to the new document, in the same
                            ' way StartOnNewPage goes to the contents document.
                            objPrintDoc = New S1PrintDocument(FormatCommand.Options.Fonts, FormatCommand.Options.PageSetup.PageBreaks.SummaryOnNewPage)
                            ApplyPrinterSettings(objPrintDoc)

                            FormatCommand.OutputMode = FormatCommand.BorderStyle2.Summary
                            ' The summary body is one render area that the index builder creates
                            ' from the entries collected since it was reset at the start of the
                            ' run.
                            objPrintDoc.Body.Children.Add(_indexBuilder.CreateRenderArea(objPrintDoc, _renderSource.getStyle(CType(70, enFonts))))

                            Logger.CurrentStatus = FormatCommand.Messages.ResolveText(StringTable.ReadString(5202))
                            ' Appended at the end with the two-argument overload. The cover and
                            ' TOC added later are inserted at fixed positions before the body, so
                            ' the summary stays last.
                            _multiDocument.AddDocument(objPrintDoc, False)

                        End If

                        Logger.CurrentStatus = ""
                    End If
                End If

                ' CancelRequested is cleared before the cover step. The check before the TOC can
                ' therefore only see True if it is set during the cover step.
                FormatCommand.CancelRequested = False

                FormatCommand.OutputMode = FormatCommand.BorderStyle2.Contents
                Cursor.Current = Cursors.Hand
                Dim l_coverAdded As Boolean = False
                If FormatCommand.Options.HeaderText.Enabled Then
                    Dim l_report As ReportBuilder
                    l_report = New ReportBuilder
                    FormatCommand.OutputMode = FormatCommand.BorderStyle2.Cover
                    ' BuildReport's Boolean result decides whether the cover is added. If it
                    ' returns False, the TOC is inserted at position 0 instead.
                    If (l_report.BuildReport(_coverDocument)) Then
                        Logger.CurrentStatus = FormatCommand.Messages.ResolveText(StringTable.ReadString(5202))
                        ' Index 0 puts the cover ahead of every body document already added.
                        ' l_coverAdded records this so the TOC can be placed after it.
                        _multiDocument.AddDocument(_coverDocument, 0, FormatCommand.Options.PageSetup.PageBreaks.StartOnNewPage)
                        Logger.CurrentStatus = ""
                        l_coverAdded = True
                    End If
                End If

                If Not _renderSource Is Nothing Then
                    If Not FormatCommand.CancelRequested Then
                        ' The two no-contents targets leave the Then branch empty and go straight
                        ' to ShowProgressBars, so no TOC is built for them.
                        If FormatCommand.Options.CollapseSettings.PrintTarget = FormatCommand.PrintTag.NoContents Or _
                           FormatCommand.Options.CollapseSettings.PrintTarget = FormatCommand.PrintTag.NoContentsSummary Then

                        Else
                            ' The contents progress starts with a maximum of 0, unlike the item
                            ' progress, which uses ProjectCount.
                            Logger.StartProgress(FormatCommand.BorderSide.Contents, 0, FormatCommand.Messages.ResolveText(StringTable.ReadString(8280)))
                            ' A disabled TOC still goes through the progress start and the status
                            ' reset, but nothing is added to the multi-document.
                            If FormatCommand.Options.TocSettings.Enabled Then
                                FormatCommand.OutputMode = FormatCommand.BorderStyle2.Contents
                                Dim l_toc As TocBuilder
                                l_toc = New TocBuilder
                                Dim l_tree As TreeView = Nothing

                                If FormatCommand.Options.TocSettings.UseSolutionView Then
                                    l_tree = _nodeLocator.SolutionView
                                Else
                                    l_tree = _nodeLocator.CopyTree
                                End If

                                ' The TOC is rendered into _contentsDocument, which is always
                                ' created at the start of the run whether or not the TOC is
                                ' enabled. UseSolutionView selects the live solution tree instead
                                ' of the copied one.
                                l_toc.BuildToc(_multiDocument, _contentsDocument, l_tree, Preview, FormatCommand.Options.TocSettings.IncludeFunctions, FormatCommand.Options.TocSettings.IncludeProperties)

                                Logger.CurrentStatus = FormatCommand.Messages.ResolveText(StringTable.ReadString(5202))
                                ' Inserting at 1 after a cover, or at 0 without one, gives the
                                ' final order. With body documents A and B and summary S, the list
                                ' [A,B,S] becomes [C,A,B,S] after the cover and [C,T,A,B,S] after
                                ' the TOC.
                                If l_coverAdded Then
                                    _multiDocument.AddDocument(_contentsDocument, 1, FormatCommand.Options.PageSetup.PageBreaks.StartOnNewPage)
                                Else
                                    _multiDocument.AddDocument(_contentsDocument, 0, FormatCommand.Options.PageSetup.PageBreaks.StartOnNewPage)
                                End If

                            End If
                            Logger.CurrentStatus = ""
                        End If
                        ' On this path ShowProgressBars for the contents side is called here and
                        ' again just after ResetNodeTags.
                        Logger.ShowProgressBars(FormatCommand.BorderSide.Contents)
                    End If
                End If
                ' Node tags are reset only after the TOC has been built from the tree. This runs
                ' whether or not a TOC was produced.
                _nodeLocator.ResetNodeTags()
                Logger.ShowProgressBars(FormatCommand.BorderSide.Contents)

                ' The progress form is disposed before the preview control is configured, so it is
                ' already closed when the document appears or printing starts.
                If Not Logger Is Nothing Then
                    Logger.Dispose()
                    Logger = Nothing
                End If

                With _previewControl
                    ' Printing and saving from the preview control are both allowed or both
                    ' blocked by the same IsPrintSupported value.
                    .AllowPrint = FormatCommand.IsPrintSupported
                    .AllowSave = FormatCommand.IsPrintSupported
                    .ColorMode = FormatCommand.Options.Fonts.ColorMode
                    ' A default export name is set here. An export run replaces it with the
                    ' solution file name before saving.
                    .ExportFileName = StringTable.ReadString(8289)
                    ' Landscape is True only when the page orientation setting equals Landscape.
                    ' Any other orientation gives portrait.
                    .Landscape = FormatCommand.Options.PageSetup.Orientation = FormatCommand.MeasureUnit.Landscape
                    .PaperKind = FormatCommand.Options.PageSetup.PaperSize
                    .PrinterName = FormatCommand.Options.ReportPrinter.Caption
                    .ZoomMode = FormatCommand.Options.Preview.ZoomMode
                    .ZoomFactor = FormatCommand.Options.Preview.Scale
                End With

                ' The assembled multi-document is handed to the preview control on every
                ' successful run, whatever the output action.
                _previewControl.ShowDocument(_multiDocument)

                ' A preview run only shows the form. Print and export runs keep the form hidden,
                ' bring it forward and call Generate so the pages exist before printing or saving.
                If FormatCommand.OutputAction = FormatCommand.Corner.Preview Then
                    Preview.Show()
                Else
                    Preview.Refresh()
                    FormatCommand.ProcessMessages()

                    Preview.BringToFront()

                    _multiDocument.Generate()
                End If
                Cursor.Current = Cursors.WaitCursor

                ' Print and export share this block. OutputMode is set to None and then straight
                ' to Body before the document is sent out.
                If FormatCommand.OutputAction = FormatCommand.Corner.Print Or _
                  FormatCommand.OutputAction = FormatCommand.Corner.Export Then
                    FormatCommand.OutputMode = FormatCommand.BorderStyle2.None
                    FormatCommand.CancelRequested = False
                    FormatCommand.OutputMode = FormatCommand.BorderStyle2.Body
                    If FormatCommand.OutputAction = FormatCommand.Corner.Print Then
                        _previewControl.Document = _multiDocument
                        ' After printing, the preview form is disposed and cleared, so the Finally
                        ' check on Preview finds Nothing for a print run.
                        _previewControl.Print(True)

                        Preview.Dispose()
                        Preview = Nothing
                    ElseIf FormatCommand.OutputAction = FormatCommand.Corner.Export Then
                        ' Saving is skipped when there is no solution. The preview form is still
                        ' disposed below in that case.
                        If Not FormatCommand.Dte.Solution Is Nothing Then
                            _previewControl.Document = _multiDocument
                            ' The export name is the solution file name without its folder or
                            ' extension, so a solution file Shop.sln is saved under the name Shop.
                            _previewControl.ExportFileName = Path.GetFileNameWithoutExtension(FormatCommand.Dte.Solution.FullName)
                            _previewControl.Save(Path.GetFileNameWithoutExtension(FormatCommand.Dte.Solution.FullName))
                        End If
                        Cursor.Current = Cursors.Default
                        If Not Preview Is Nothing Then
                            Preview.Dispose()
                            Preview = Nothing
                        End If
                    End If
                End If
            End If

            Cursor.Current = Cursors.Default

        Catch ex As Exception
            ' The outer Catch handles exceptions not caught inside the Cases. It logs with the
            ' last step name recorded in l_progress and marks the run as failed, so Finally closes
            ' the preview form.
            FormatCommand.LogError(ex, l_progress)
            l_failed = True
            If Not Logger Is Nothing Then
                Logger.Dispose()
                Logger = Nothing
            End If

        Finally
          ' l_busy is True only when another job held _isPrinting at entry or at the second busy
          ' check. In that case everything below is skipped so the other job's state stays intact.
          If Not l_busy Then
            ' The preview form is closed for the SelectedProject scope or after a failure. A
            ' successful preview run leaves the form open for the user, and a print run has
            ' already set Preview to Nothing.
            If scope = FormatCommand.ScopeKind.SelectedProject Or l_failed Then
                If Not Preview Is Nothing Then
                    Preview.Close()
                    Preview.Dispose()
                    Preview = Nothing
                End If
            End If

            Cursor.Current = Cursors.Default

            ' The outline list is cleared on every exit, so the next run starts with an empty list.
            _outlinesByLine.Clear()
            ' Restoring PromptBeforeSave again here covers runs that left through the outer Catch
            ' before the normal restore after the Select.
            PromptBeforeSave = _savedPromptBeforeSave

            ' These shared flags are cleared on every exit that reaches this point, so the next
            ' run starts from the same state whether this one succeeded, failed or stopped early.
            FormatCommand.HelpTopic = ""
            FormatCommand.CancelRequested = False
            FormatCommand.IsAddInLoaded = False
            FormatCommand.IsReportClosed = False

            FormatCommand.OutputMode = FormatCommand.BorderStyle2.None
            ' OutputAction is returned to NoAction here, so the scope mapping at the start of the
            ' next run sets it afresh for Export, Print or Preview.
            FormatCommand.OutputAction = FormatCommand.Corner.NoAction

            ' Lowering _isPrinting here lets a new request pass the busy checks. Releasing
            ' _rtfParser means each run builds its own parser.
            _isPrinting = False
            _rtfParser = Nothing

            ' Runs on every exit, including the early ones above, except when another job is
            ' already printing. A window whose document is
            ' already saved is closed without saving. A window with unsaved changes is closed with
            ' vsSaveChangesYes, so those edits are written to disk rather than dropped.
            For Each wnd As Window In _documentCollection
                ' Entries that are Nothing are skipped. Each remaining window is closed according
                ' to whether its document is saved.
                If Not wnd Is Nothing Then
                    If wnd.Document.Saved Then
                        wnd.Close(vsSaveChanges.vsSaveChangesNo)
                    Else
                        wnd.Close(vsSaveChanges.vsSaveChangesYes)
                    End If
                End If
            Next
          End If

        End Try

    End Sub

#End Region


End Class
End Namespace
