Option Compare Text

Imports System.Drawing.Printing
Imports C1.C1Preview
Imports C1.C1Report
Imports EnvDTE
Imports EnvDTE80
Imports System.IO
Imports System.Runtime.InteropServices.Marshal
Imports Microsoft.VisualStudio.CommandBars

Namespace App
Partial Friend Class CodeElementPrinter

#Region "CODE PRINTING"

    ''' <summary>
    ''' bAllLines only decides whether ShouldPrintItem is asked to set FormatCommand.PrintItemLines
    ''' for this item; when it is False, PrintItemLines keeps whatever value it already had until a
    ''' printing branch resets it to False. Any exception escaping the inner handlers is logged
    ''' through LogError with strError, and the Finally block resets the logger on every exit.
    ''' </summary>
    Private Sub PrintProjectItem(ByVal prjItem As EnvDTE.ProjectItem, _
                          ByVal bAllLines As Boolean)

        Dim blHeadingPrinted As Boolean
        Dim strError As String = ""
        blHeadingPrinted = False

        Try
            Dim blError As Boolean
            Dim objCodeElement As EnvDTE.CodeElement
            Dim objCodeElements As EnvDTE.CodeElements
            Dim strModuleName As String
            Dim blNoPrinting As Boolean
            Dim blCodeElementsFound As Boolean
            Dim strDocumentFilePath As String
            Dim strprojectFileName As String
            Dim strSectionName As String
            Dim blWindowWasOpen As Boolean
            Dim wndDocument As EnvDTE.Window
            Dim strProjectFileExt As String
            Dim strMatchedPattern As String
            Dim strExtension As String
            Dim blNoIndentFound As Boolean
            Dim strFilePath As String
            Dim blLastElement As Boolean
            Dim intLine As Integer
            Dim objEditPoint As EnvDTE.EditPoint
            Dim objTextDocument As EnvDTE.TextDocument
            Dim intStartLine As Integer
            Dim intEndLine As Integer
            Dim objSummaryDocument As BelveNex.PrintPreview.S1PrintDocument
            Dim prjOrg As EnvDTE.Project
            Dim prjParent As EnvDTE.Project

            ' Opens a logger action that the Finally block closes with Logger.Reset, so the action
            ' is closed on every path, including exceptions and early exits.
            FormatCommand.Logger.BeginAction(StringTable.ReadString(1242), StringTable.ReadString(10927), "")
            strModuleName = ""
            blNoPrinting = False
            strprojectFileName = ""
            strSectionName = ""
            blCodeElementsFound = False
            blError = False
            ' These start values matter for the window close near the end: it runs only when
            ' blWindowWasOpen is False and wndDocument is not Nothing, so a window is closed only
            ' if this call actually opened one.
            blWindowWasOpen = False
            wndDocument = Nothing

            ' When a cancel is already pending, nothing is printed or logged for the item, but the
            ' Finally block still resets the logger.
            If Not FormatCommand.CancelRequested Then

                '***************************************************************
                'Print the Project Item name 
                '***************************************************************
                FormatCommand.OutputMode = FormatCommand.BorderStyle2.Printing
                FormatCommand.PrintPass = 1
                ' Progress is reported with the counter's value before the increment, so the item
                ' reported as n is the one that moves ItemCounter from n to n + 1.
                Logger.UpdateProgress(FormatCommand.BorderSide.Items, FormatCommand.ItemCounter, "")
                FormatCommand.ItemCounter += 1
                blNoPrinting = False

                FormatCommand.Logger.AppendLog(String.Format(StringTable.ReadString(10962), prjItem Is Nothing))
                ' The outline index is cleared for every item, even one that is later skipped, so
                ' outline entries from the previous file never reach this file's renderers.
                _outlinesByLine.Clear()

                ' Only three cases are vetted here: a missing item, an item with no files, and an
                ' item of the printable kind. Items of any other kind pass with blNoPrinting False
                ' and reach the recursion branch further down, which handles their sub-project or
                ' children.
                If prjItem Is Nothing Then
                    Me.WriteLog(StringTable.ReadString(10927), String.Format(StringTable.ReadString(7202)))
                ElseIf prjItem.FileCount = 0 Then
                    Me.WriteLog(StringTable.ReadString(10927), String.Format(StringTable.ReadString(7277), prjItem.Name))
                ElseIf FormatCommand.GetItemKind(prjItem) = StringTable.ReadString(7376) Then
                    blNoPrinting = False

                    'Check if the projectitem is one that should not be printed
                    strProjectFileExt = System.IO.Path.GetExtension(FormatCommand.GetProjectItemFileName(prjItem)).ToUpper

                    ' For an extension that is not listed, two rules can block the item: the
                    ' readme name rule, or the item being a plain file with neither a sub-project
                    ' nor child items. An unlisted item that has a SubProject or ProjectItems is
                    ' not blocked here.
                    If InStr(FormatCommand.Options.CollapseSettings.PrintFileTypes, strProjectFileExt, CompareMethod.Text) = 0 Then
                        ' String.Contains compares ordinally and ignores Option Compare, so the
                        ' lower-casing of the name is what makes this readme test
                        ' case-insensitive.
                        If FormatCommand.Options.CollapseSettings.PrintReadme = False And prjItem.Name.ToLower.Contains(StringTable.ReadString(7453)) = True Then
                            '**************************************************************************************************
                            'Print Readme file
                            '**************************************************************************************************
                            blNoPrinting = True
                            Me.WriteLog(StringTable.ReadString(10927), String.Format(StringTable.ReadString(10999), prjItem.Name, strProjectFileExt))
                        ElseIf prjItem.SubProject Is Nothing And prjItem.ProjectItems Is Nothing Then
                            '**************************************************************************************************
                            'Print projectitems that are not code or folder or project
                            '**************************************************************************************************
                            Me.WriteLog(StringTable.ReadString(10927), String.Format(StringTable.ReadString(11171), prjItem.Name, strProjectFileExt))
                            blNoPrinting = True
                        End If
                    Else
                        ' A listed extension does not exempt the item from the readme rule; it is
                        ' still blocked, but with a different log message from the unlisted case.
                        If FormatCommand.Options.CollapseSettings.PrintReadme = False And prjItem.Name.ToLower.Contains(StringTable.ReadString(7453)) = True Then
                            Me.WriteLog(StringTable.ReadString(10927), String.Format(StringTable.ReadString(11423), prjItem.Name))
                            blNoPrinting = True
                        End If
                    End If
                End If

                ' Exclude patterns are tested only for items that passed the checks above and have
                ' at least one file. strMatchedPattern is reset before the call and then used in the
                ' log message.
                If blNoPrinting = False And prjItem.FileCount > 0 Then
                    '///////////////////////////////////////////
                    'PRINT A SINGLE FILE PRINT DOCUMENT
                    '///////////////////////////////////////////
                    strDocumentFilePath = FormatCommand.GetProjectItemFileName(prjItem)
                    strMatchedPattern = ""
                    If FormatCommand.MatchesExcludePattern(strDocumentFilePath, strMatchedPattern) = True Then
                        Me.WriteLog(StringTable.ReadString(10927), String.Format(StringTable.ReadString(5695), prjItem.Name, strMatchedPattern))
                        blNoPrinting = True
                    End If
                End If

                ' A skipped item only gets a status message here; nothing below runs for it,
                ' including the recursion into its children.
                If blNoPrinting = True Then
                    Logger.StatusMessage = String.Format(FormatCommand.Messages.ResolveText(StringTable.ReadString(8076)), prjItem.Name)
                Else
                    ' Only items of the printable kind get a document window opened. A failure to
                    ' open sets blError, which skips all further handling of the item.
                    If FormatCommand.GetItemKind(prjItem) = StringTable.ReadString(7376) Then
                        strExtension = System.IO.Path.GetExtension(FormatCommand.GetProjectItemFileName(prjItem)).ToUpper
                        Try
                            If FormatCommand.GetItemKind(prjItem) = StringTable.ReadString(7376) And FormatCommand.Options.CollapseSettings.PrintMode <> FormatCommand.PrintTag.Outline And FormatCommand.Options.CollapseSettings.PrintMode <> FormatCommand.PrintTag.Summary Then
                                ' blWindowWasOpen records whether the document was already open
                                ' before this call; the close in the fallback branch depends on
                                ' it. In Outline and Summary modes no window is opened,
                                ' and the fallback branch opens one for a file that is not open.
                                wndDocument = FormatCommand.OpenDocumentWindow(prjItem, blWindowWasOpen)
                            End If
                        Catch exOpen As Exception
                            ' The same open failure text, including the exception detail, goes to
                            ' both the action log and the WriteLog output.
                            FormatCommand.Logger.AppendLog(String.Format(StringTable.ReadString(11617), FormatCommand.GetProjectItemFileName(prjItem), StringTable.ReadString(3822), exOpen.ToString))
                            Me.WriteLog(String.Format(StringTable.ReadString(11617), FormatCommand.GetProjectItemFileName(prjItem), StringTable.ReadString(3822), exOpen.ToString))
                            blError = True
                        End Try
                    End If

                    If blError = False Then
                        ' ActiveProjectItem is set before the kind test so that the error message
                        ' in the recursion branch for other kinds names this item.
                        FormatCommand.ActiveProjectItem = prjItem

                        If FormatCommand.GetItemKind(prjItem) = StringTable.ReadString(7376) Then
                            FormatCommand.ActiveProjectItem = prjItem

                            'Set the Project Item Object DTE
                            FormatCommand.CurrentProject = FormatCommand.GetContainingProject(FormatCommand.ActiveProjectItem)

                            If FormatCommand.CurrentProject Is Nothing Then
                                Dim vsMsgBoxResult As MsgBoxResult = FormatCommand.ShowMessage(String.Format(FormatCommand.Messages.ResolveText(StringTable.ReadString(5098)), FormatCommand.ActiveProjectItem.Name, FormatCommand.GetLanguageDisplayName(FormatCommand.ActiveProjectItem.Kind).ToString, FormatCommand.GetItemLanguage(FormatCommand.ActiveProjectItem)), MsgBoxStyle.Exclamation)
                                blError = True
                            Else
                                ' ActiveSolution is taken from the project's own DTE object rather
                                ' than from a stored environment reference.
                                FormatCommand.ActiveSolution = FormatCommand.CurrentProject.DTE.Solution
                                FormatCommand.OutputMode = FormatCommand.BorderStyle2.Printing
                                ' A new document is created for each item, with the orientation
                                ' argument False. Every printing branch below passes it to
                                ' AddDocument and then sets the field back to Nothing, so between
                                ' items the field holds no document.
                                _printDocument = New BelveNex.PrintPreview.S1PrintDocument(FormatCommand.Options.Fonts, False)
                                ' Printer settings are applied to the document before the render
                                ' source is created on top of it and before headers and footers
                                ' are set.
                                ApplyPrinterSettings(_printDocument)

                                'Create the VSCode render class
                                _renderSource = New BelveNex.PrintPreview.S1RenderSourceCode(_printDocument)
                                'Initialize some parameters for the VSCode render class
                                ApplyHeaderFooter(FormatCommand.BuildFooter(), FormatCommand.BuildHeader(), 0, False, False)
                                _renderSource.ProcessingMarkupLanguage = False
                                ' Tracing in the render source follows the diagnostics option for
                                ' every item.
                                _renderSource.Trace = FormatCommand.Options.Diagnostics.HasEnd

                                ' CurrentLanguage is set once here, before the indent chain and
                                ' before any rendering path runs.
                                FormatCommand.CurrentLanguage = FormatCommand.GetItemLanguage(FormatCommand.ActiveProjectItem)

                                ' First match wins. A file for which IsUnsupportedLanguage is True gets
                                ' DefaultIndent even if the XML, XAML, CSS or C++ test would also
                                ' match, and a JavaScript file already takes JavaScriptIndent in
                                ' the J# test above.
                                blNoIndentFound = False
                                If FormatCommand.IsBasicFile(prjItem) = True Then
                                    _renderSource.IndentSize = FormatCommand.Options.BasicIndent
                                ElseIf FormatCommand.IsCSharpFile(prjItem) = True Then
                                    _renderSource.IndentSize = FormatCommand.Options.CSharpIndent
                                ElseIf FormatCommand.IsJSharpFile(prjItem) = True Or FormatCommand.IsJavaScriptFile(prjItem) = True Then
                                    _renderSource.IndentSize = FormatCommand.Options.JavaScriptIndent
                                ElseIf FormatCommand.IsUnsupportedLanguage(prjItem) = True Then
                                    _renderSource.IndentSize = FormatCommand.Options.DefaultIndent
                                ElseIf FormatCommand.IsXmlFile(prjItem) = True Then
                                    _renderSource.IndentSize = FormatCommand.Options.XmlIndent
                                ElseIf FormatCommand.IsXamlFile(prjItem) = True Then
                                    _renderSource.IndentSize = FormatCommand.Options.XamlIndent
                                ElseIf FormatCommand.IsCssFile(prjItem) = True Then
                                    _renderSource.IndentSize = FormatCommand.Options.CssIndent
                                ElseIf FormatCommand.IsCppFile(prjItem) = True Then
                                    _renderSource.IndentSize = FormatCommand.Options.CppIndent
                                ElseIf FormatCommand.IsJavaScriptFile(prjItem) = True Then
                                    _renderSource.IndentSize = FormatCommand.Options.JavaScriptIndent
                                Else
                                    ' When no language test matches, the whole If below is
                                    ' skipped. For such a file nothing is printed, the document
                                    ' created above is never added, and its sub-project and
                                    ' children are not processed.
                                    blNoIndentFound = True
                                End If

                                If blNoIndentFound = False Then

                                    ' The outlines must be loaded before the index is handed to
                                    ' the four line renderers below, so that each of them sees this
                                    ' file's entries.
                                    Me.LoadOutlines(prjItem.Document, _outlinesByLine)
                                    BuildDocument(_printDocument, _renderSource)

                                    _basicRenderer.OutlinesByEndLine = _outlinesByLine
                                    _previewRenderer.OutlinesByEndLine = _outlinesByLine
                                    _sourceCodeRenderer.OutlinesByEndLine = _outlinesByLine
                                    _basicSourceRenderer.OutlinesByEndLine = _outlinesByLine

                                    ' ShouldPrintItem receives the RTF parser and logger and
                                    ' decides PrintItemLines for this item only; each printing
                                    ' branch sets it back to False afterwards.
                                    If bAllLines = True Then
                                        FormatCommand.PrintItemLines = FormatCommand.ShouldPrintItem(prjItem, _rtfParser, Logger)
                                    End If

                                    If FormatCommand.Options.LineNumbering.Enabled = True Then
                                        ' Only the PerFile and PerItem positions restart numbering
                                        ' at 1 for each item. Other positions continue counting
                                        ' from the previous file.
                                        If FormatCommand.Options.LineNumbering.Position = FormatCommand.TextAlignment.PerFile OrElse FormatCommand.Options.LineNumbering.Position = FormatCommand.TextAlignment.PerItem Then
                                            FormatCommand.CurrentLineNumber = 1
                                        End If
                                    End If

                                    ' The log entry records the item's kind string as well as its
                                    ' name before dispatch.
                                    FormatCommand.Logger.AppendLog(String.Format(StringTable.ReadString(11676), prjItem.Name, FormatCommand.GetItemKind(prjItem)))

                                    ' The first test that returns True picks the rendering path,
                                    ' in this order: text, CSS, C++, JavaScript, unsupported
                                    ' language, and otherwise the code-model walk. The C++ and
                                    ' JavaScript paths rebuild the member cache before printing.
                                    ' The text path adds no anchor, while the CSS, C++,
                                    ' JavaScript, unsupported and code-model paths each add a
                                    ' project-item anchor first.
                                    If FormatCommand.IsTextFile(prjItem) = True Then
                                        FormatCommand.ActiveProjectItem = prjItem
                                        FormatCommand.CurrentProject = FormatCommand.GetContainingProject(FormatCommand.ActiveProjectItem)
                                        ' A missing project here shows the warning and sets
                                        ' blError, but the sub-project and child processing after
                                        ' this chain still runs, because blError is tested only
                                        ' once, before this block.
                                        If FormatCommand.CurrentProject Is Nothing Then
                                            FormatCommand.ShowMessage(String.Format(FormatCommand.Messages.ResolveText(StringTable.ReadString(5098)), FormatCommand.ActiveProjectItem.Name, FormatCommand.GetLanguageDisplayName(FormatCommand.ActiveProjectItem.Kind).ToString, FormatCommand.GetItemLanguage(FormatCommand.ActiveProjectItem)), MsgBoxStyle.Exclamation)
                                            blError = True
                                        Else
                                            Me.WriteLog(String.Format(StringTable.ReadString(11808), prjItem.Name))
                                            FormatCommand.ActiveSolution = FormatCommand.CurrentProject.DTE.Solution
                                            FormatCommand.OutputMode = FormatCommand.BorderStyle2.Printing
                                            FormatCommand.Logger.AppendLog(String.Format(StringTable.ReadString(11857), prjItem.Name))
                                            ' After the text is printed, PrintItemLines is reset
                                            ' to False so that the choice made by ShouldPrintItem
                                            ' applies only to this item.
                                            PrintTextFile(prjItem)
                                            FormatCommand.PrintItemLines = False
                                            ' Every branch closes its document in the same order:
                                            ' finalise the source lines, add the watermark and the
                                            ' reserved notice, store the file path in UserData,
                                            ' then hand the document to AddDocument and clear the
                                            ' field.
                                            _renderSource.FinaliseSourceCodeLines()
                                            AddWatermark(_printDocument)
                                            AddReservedNotice(_printDocument)
                                            Logger.CurrentStatus = FormatCommand.Messages.ResolveText(StringTable.ReadString(5202))
                                            ' The file path is stored in the document's UserData
                                            ' before the hand-off, so the added document carries
                                            ' the path of the file it came from.
                                            DirectCast(_printDocument, C1PrintDocument).UserData = FormatCommand.GetProjectItemFileName(prjItem)
                                            ' Whether the document starts on a new page follows
                                            ' the StartOnNewPage option. The C++ branch passes
                                            ' False at this point instead.
                                            AddDocument(_printDocument, FormatCommand.Options.PageSetup.Sheet.StartOnNewPage)
                                            _printDocument = Nothing
                                            Logger.CurrentStatus = ""
                                            WriteLog(StringTable.ReadString(10067))
                                        End If

                                    ElseIf FormatCommand.IsCssFile(prjItem) = True Then
                                        FormatCommand.ActiveProjectItem = prjItem
                                        FormatCommand.CurrentProject = FormatCommand.GetContainingProject(FormatCommand.ActiveProjectItem)
                                        If FormatCommand.CurrentProject Is Nothing Then
                                            FormatCommand.ShowMessage(String.Format(FormatCommand.Messages.ResolveText(StringTable.ReadString(5098)), FormatCommand.ActiveProjectItem.Name, FormatCommand.GetLanguageDisplayName(FormatCommand.ActiveProjectItem.Kind).ToString, FormatCommand.GetItemLanguage(FormatCommand.ActiveProjectItem)), MsgBoxStyle.Exclamation)
                                            blError = True
                                        Else
                                            Me.WriteLog(String.Format(StringTable.ReadString(11808), prjItem.Name))
                                            FormatCommand.ActiveSolution = FormatCommand.CurrentProject.DTE.Solution
                                            FormatCommand.OutputMode = FormatCommand.BorderStyle2.Printing
                                            FormatCommand.Logger.AppendLog(String.Format(StringTable.ReadString(11924), prjItem.Name))
                                            ' Unlike the text path, the CSS path places a
                                            ' project-item anchor in the document before the
                                            ' markup is printed.
                                            AddProjectItemAnchor(_printDocument, prjItem)
                                            PrintMarkupFile(prjItem)
                                            FormatCommand.PrintItemLines = False
                                            _renderSource.FinaliseSourceCodeLines()
                                            AddWatermark(_printDocument)
                                            AddReservedNotice(_printDocument)
                                            Logger.CurrentStatus = FormatCommand.Messages.ResolveText(StringTable.ReadString(5202))
                                            DirectCast(_printDocument, C1PrintDocument).UserData = FormatCommand.GetProjectItemFileName(prjItem)
                                            AddDocument(_printDocument, FormatCommand.Options.PageSetup.Sheet.StartOnNewPage)
                                            _printDocument = Nothing
                                            Logger.CurrentStatus = ""
                                            Me.WriteLog(StringTable.ReadString(10067))
                                        End If

                                    ElseIf FormatCommand.IsCppFile(prjItem) = True Then
                                        FormatCommand.ActiveProjectItem = prjItem
                                        FormatCommand.CurrentProject = FormatCommand.GetContainingProject(FormatCommand.ActiveProjectItem)
                                        If FormatCommand.CurrentProject Is Nothing Then
                                            Dim vsMsgBoxResult As MsgBoxResult = FormatCommand.ShowMessage(String.Format(FormatCommand.Messages.ResolveText(StringTable.ReadString(5098)), FormatCommand.ActiveProjectItem.Name, FormatCommand.GetLanguageDisplayName(FormatCommand.ActiveProjectItem.Kind).ToString, FormatCommand.GetItemLanguage(FormatCommand.ActiveProjectItem)), MsgBoxStyle.Exclamation)
                                            blError = True
                                        Else
                                            Me.WriteLog(String.Format(StringTable.ReadString(11808), prjItem.Name))
                                            FormatCommand.ActiveSolution = FormatCommand.CurrentProject.DTE.Solution
                                            FormatCommand.OutputMode = FormatCommand.BorderStyle2.Printing
                                            ' The member cache is rebuilt for this item through
                                            ' the node locator before PrintCodeFile runs.
                                            _projectItemMembers.RebuildCache(prjItem, _nodeLocator, Logger)
                                            FormatCommand.Logger.AppendLog(String.Format(StringTable.ReadString(11979), prjItem.Name))
                                            AddProjectItemAnchor(_printDocument, prjItem)
                                            PrintCodeFile(prjItem)
                                            FormatCommand.PrintItemLines = False
                                            _renderSource.FinaliseSourceCodeLines()
                                            AddWatermark(_printDocument)
                                            AddReservedNotice(_printDocument)
                                            Logger.CurrentStatus = FormatCommand.Messages.ResolveText(StringTable.ReadString(5202))
                                            DirectCast(_printDocument, C1PrintDocument).UserData = FormatCommand.GetProjectItemFileName(prjItem)
                                            ' This C++ path always passes False for the new-page
                                            ' flag and ignores the StartOnNewPage option.
                                            AddDocument(_printDocument, False)
                                            _printDocument = Nothing
                                            Me.WriteLog(StringTable.ReadString(10067))
                                            Logger.CurrentStatus = ""
                                        End If

                                    ElseIf FormatCommand.IsJavaScriptFile(prjItem) = True Then
                                        FormatCommand.ActiveProjectItem = prjItem
                                        FormatCommand.CurrentProject = FormatCommand.GetContainingProject(FormatCommand.ActiveProjectItem)
                                        If FormatCommand.CurrentProject Is Nothing Then
                                            Dim vsMsgBoxResult As MsgBoxResult = FormatCommand.ShowMessage(String.Format(FormatCommand.Messages.ResolveText(StringTable.ReadString(5098)), FormatCommand.ActiveProjectItem.Name, FormatCommand.GetLanguageDisplayName(FormatCommand.ActiveProjectItem.Kind).ToString, FormatCommand.GetItemLanguage(FormatCommand.ActiveProjectItem)), MsgBoxStyle.Exclamation)
                                            blError = True
                                        Else
                                            Me.WriteLog(String.Format(StringTable.ReadString(11808), prjItem.Name))
                                            FormatCommand.ActiveSolution = FormatCommand.CurrentProject.DTE.Solution
                                            FormatCommand.OutputMode = FormatCommand.BorderStyle2.Printing
                                            ' JavaScript files reach this branch only when the
                                            ' text, CSS and C++ tests have already returned False.
                                            _projectItemMembers.RebuildCache(prjItem, _nodeLocator, Logger)
                                            FormatCommand.Logger.AppendLog(String.Format(StringTable.ReadString(12034), prjItem.Name))
                                            AddProjectItemAnchor(_printDocument, prjItem)
                                            PrintScriptFile(prjItem)
                                            FormatCommand.PrintItemLines = False
                                            _renderSource.FinaliseSourceCodeLines()
                                            AddWatermark(_printDocument)
                                            AddReservedNotice(_printDocument)
                                            Logger.CurrentStatus = FormatCommand.Messages.ResolveText(StringTable.ReadString(5202))
                                            DirectCast(_printDocument, C1PrintDocument).UserData = FormatCommand.GetProjectItemFileName(prjItem)
                                            AddDocument(_printDocument, FormatCommand.Options.PageSetup.Sheet.StartOnNewPage)
                                            _printDocument = Nothing
                                            Logger.CurrentStatus = ""
                                            Me.WriteLog(StringTable.ReadString(10067))
                                        End If

                                    ElseIf FormatCommand.IsUnsupportedLanguage(prjItem) = True Then
                                        ' Files in an unsupported language are logged first and
                                        ' then rendered through PreviewProjectItem rather than
                                        ' through a code-model walk.
                                        FormatCommand.Logger.AppendLog(String.Format(StringTable.ReadString(12097), prjItem.Name))
                                        FormatCommand.ActiveProjectItem = prjItem
                                        FormatCommand.CurrentProject = FormatCommand.GetContainingProject(FormatCommand.ActiveProjectItem)
                                        If FormatCommand.CurrentProject Is Nothing Then
                                            Dim vsMsgBoxResult As MsgBoxResult = FormatCommand.ShowMessage(String.Format(FormatCommand.Messages.ResolveText(StringTable.ReadString(5098)), FormatCommand.ActiveProjectItem.Name, FormatCommand.GetLanguageDisplayName(FormatCommand.ActiveProjectItem.Kind).ToString, FormatCommand.GetItemLanguage(FormatCommand.ActiveProjectItem)), MsgBoxStyle.Exclamation)
                                            blError = True
                                        Else
                                            Me.WriteLog(String.Format(StringTable.ReadString(11808), prjItem.Name))
                                            FormatCommand.ActiveSolution = FormatCommand.CurrentProject.DTE.Solution
                                            FormatCommand.OutputMode = FormatCommand.BorderStyle2.Printing
                                            AddProjectItemAnchor(_printDocument, prjItem)
                                            PreviewProjectItem(prjItem)
                                            FormatCommand.PrintItemLines = False
                                            _renderSource.FinaliseSourceCodeLines()
                                            AddWatermark(_printDocument)
                                            AddReservedNotice(_printDocument)
                                            Logger.CurrentStatus = FormatCommand.Messages.ResolveText(StringTable.ReadString(5202))
                                            DirectCast(_printDocument, C1PrintDocument).UserData = FormatCommand.GetProjectItemFileName(prjItem)
                                            AddDocument(_printDocument, FormatCommand.Options.PageSetup.Sheet.StartOnNewPage)
                                            _printDocument = Nothing
                                            Me.WriteLog(StringTable.ReadString(10067))
                                            Logger.CurrentStatus = ""
                                        End If

                                    Else
                                        ' This final branch walks the item line by line through
                                        ' its code model, and the file must exist on disk for that
                                        ' walk to run.
                                        strFilePath = FormatCommand.GetProjectItemFileName(prjItem)
                                        If System.IO.File.Exists(strFilePath) = True Then
                                            Try
                                                FormatCommand.Logger.AppendLog(String.Format(StringTable.ReadString(12184), prjItem.Name))
                                                ' Without a code model nothing is printed. A status
                                                ' message and a log entry are written, and the
                                                ' window close below still runs.
                                                If prjItem.FileCodeModel Is Nothing Then
                                                    Logger.StatusMessage = String.Format(FormatCommand.Messages.ResolveText(StringTable.ReadString(12261)), prjItem.Name)
                                                    Me.WriteLog(String.Format(StringTable.ReadString(12270), FormatCommand.ActiveProjectItem.Name, FormatCommand.GetLanguageDisplayName(FormatCommand.ActiveProjectItem.Kind).ToString, FormatCommand.GetItemLanguage(FormatCommand.ActiveProjectItem)), strError)
                                                Else
                                                    objCodeElements = prjItem.FileCodeModel.CodeElements
                                                    If objCodeElements Is Nothing Then
                                                        Me.WriteLog(String.Format(StringTable.ReadString(12452), FormatCommand.ActiveProjectItem.Name, FormatCommand.GetLanguageDisplayName(FormatCommand.ActiveProjectItem.Kind).ToString, FormatCommand.GetItemLanguage(FormatCommand.ActiveProjectItem)), strError)
                                                    Else
                                                        ' An empty code-element collection prints nothing
                                                        ' and writes no message.
                                                        If objCodeElements.Count > 0 Then
                                                            FormatCommand.ActiveProjectItem = prjItem
                                                            FormatCommand.CurrentProject = FormatCommand.GetContainingProject(FormatCommand.ActiveProjectItem)
                                                            If FormatCommand.CurrentProject Is Nothing Then
                                                                Dim vsMsgBoxResult As MsgBoxResult = FormatCommand.ShowMessage(String.Format(FormatCommand.Messages.ResolveText(StringTable.ReadString(5098)), FormatCommand.ActiveProjectItem.Name, FormatCommand.GetLanguageDisplayName(FormatCommand.ActiveProjectItem.Kind).ToString, FormatCommand.GetItemLanguage(FormatCommand.ActiveProjectItem)), MsgBoxStyle.Exclamation)
                                                                blError = True
                                                            Else
                                                                FormatCommand.ActiveSolution = FormatCommand.CurrentProject.DTE.Solution
                                                                FormatCommand.OutputMode = FormatCommand.BorderStyle2.Printing
                                                                AddProjectItemAnchor(_printDocument, prjItem)
                                                                ' The logger's project-item text shows the name of
                                                                ' the file being walked.
                                                                Logger.ProjectItemText = FormatCommand.ActiveProjectItem.Name

                                                                If FormatCommand.Options.CollapseSettings.PrintReadme = False And prjItem.Name.ToLower.Contains(StringTable.ReadString(7453)) = True Then
                                                                    Exit Sub
                                                                End If

                                                                If prjItem.SubProject IsNot Nothing Then
                                                                    ' The catch block is empty, so a failure while
                                                                    ' processing the sub-project does not stop this
                                                                    ' file's own lines from printing.
                                                                    Try
                                                                        FormatCommand.Logger.AppendLog(StringTable.ReadString(12563))
                                                                        Me.ProcessProject(prjItem.SubProject, 1, 1)
                                                                    Catch exProject As Exception
                                                                    End Try
                                                                End If

                                                                intStartLine = 1
                                                                intEndLine = 0
                                                                blLastElement = False

                                                                ' This restarts paging for PerFile and PerItem
                                                                ' positions even when line numbering is disabled.
                                                                ' CurrentLineNumber takes CurrentSourceLine, which is set to 1
                                                                ' just before.
                                                                If FormatCommand.Options.LineNumbering.Position = FormatCommand.TextAlignment.PerFile Or FormatCommand.Options.LineNumbering.Position = FormatCommand.TextAlignment.PerItem Then
                                                                    ' The line counters are only restarted here. The
                                                                    ' line walk itself starts from intLine, which is set
                                                                    ' to 1 further down.
                                                                    FormatCommand.CurrentSourceLine = 1
                                                                    FormatCommand.CurrentLineNumber = FormatCommand.CurrentSourceLine
                                                                End If

                                                                ' In Appended summary mode the index builder is
                                                                ' emptied before the walk, so the summary built
                                                                ' after the loop holds only this file's entries.
                                                                If FormatCommand.Options.CollapseSettings.SummaryMode = FormatCommand.ContentAlignment2.Appended Then
                                                                    _indexBuilder.Reset()
                                                                End If

                                                                ' Outline and Summary modes opened no window above, so a file that is not
                                                                ' open is opened here; the close after this branch closes it again.
                                                                If prjItem.Document Is Nothing Then wndDocument = FormatCommand.OpenDocumentWindow(prjItem, blWindowWasOpen)
                                                                objTextDocument = prjItem.Document.Object(StringTable.ReadString(12602))
                                                                ' The end point's line is the number of the last
                                                                ' line, and that becomes the walk's limit. For
                                                                ' example, a 120-line file gives intEndLine = 120,
                                                                ' which also becomes the maximum of the progress
                                                                ' bar.
                                                                objEditPoint = objTextDocument.EndPoint.CreateEditPoint
                                                                intEndLine = objEditPoint.Line
                                                                ' objEditPoint is replaced by an edit point at the
                                                                ' start of the text, and that edit point is passed
                                                                ' to PrintCodeElement on every pass of the loop.
                                                                objEditPoint = objTextDocument.StartPoint.CreateEditPoint

                                                                Logger.StartProgress(FormatCommand.BorderSide.Lines, intEndLine, prjItem.Name)
                                                                ' The member cache is rebuilt after the document is
                                                                ' open and before the walk begins, for the same
                                                                ' item.
                                                                _projectItemMembers.RebuildCache(prjItem, _nodeLocator, Logger)

                                                                ' The loop never changes intLine itself. It ends
                                                                ' only when PrintCodeElement advances intLine
                                                                ' through its argument until it reaches intEndLine,
                                                                ' or when CancelRequested turns True, so any change to
                                                                ' how PrintCodeElement takes intLine must keep that
                                                                ' advance.
                                                                intLine = 1
                                                                Me.WriteLog(String.Format(StringTable.ReadString(12627), prjItem.Name, FormatCommand.GetLanguageDisplayName(prjItem.Kind), FormatCommand.GetLanguageFromName(prjItem.Name).ToString))

                                                                ' Write Code lines
                                                                Do While True
                                                                    ' Cancel is checked at the top of each pass. A
                                                                    ' cancel in the middle of a file still finalises and
                                                                    ' adds the partial document below; only the appended
                                                                    ' summary is skipped.
                                                                    If FormatCommand.CancelRequested = True Then
                                                                        Exit Do
                                                                    End If

                                                                    objCodeElement = FindElementAtLine(objCodeElements, intLine)

                                                                    ' _outline is set anew on every pass to the entry
                                                                    ' keyed by the current line, or to Nothing, so an
                                                                    ' entry from an earlier line never carries over to a
                                                                    ' later one.
                                                                    If _outlinesByLine Is Nothing Then
                                                                        _outline = Nothing
                                                                    ElseIf _outlinesByLine.ContainsKey(intLine) Then
                                                                        _outline = _outlinesByLine(intLine)
                                                                        blCodeElementsFound = True
                                                                    Else
                                                                        _outline = Nothing
                                                                    End If

                                                                    ' The PrintComments option and the False flag are
                                                                    ' passed on each call, together with the shared edit
                                                                    ' point.
                                                                    PrintCodeElement(objCodeElement, intLine, FormatCommand.Options.CollapseSettings.PrintComments, objEditPoint, False)

                                                                    If intLine >= intEndLine Then
                                                                        Exit Do
                                                                    End If
                                                                Loop

                                                                _renderSource.FinaliseSourceCodeLines()
                                                                AddWatermark(_printDocument)
                                                                AddReservedNotice(_printDocument)
                                                                DirectCast(_printDocument, C1PrintDocument).UserData = FormatCommand.GetProjectItemFileName(prjItem)
                                                                Logger.CurrentStatus = FormatCommand.Messages.ResolveText(StringTable.ReadString(5202))
                                                                AddDocument(_printDocument, FormatCommand.Options.PageSetup.Sheet.StartOnNewPage)
                                                                _printDocument = Nothing
                                                                Logger.CurrentStatus = ""
                                                                ' Unlike the other paths, this path also hides the
                                                                ' lines progress bar that it started before the
                                                                ' walk.
                                                                Logger.HideProgressBars(FormatCommand.BorderSide.Lines)
                                                                FormatCommand.PrintItemLines = False

                                                                ' Only a walk that finished without a cancel gets an
                                                                ' appended summary.
                                                                If Not FormatCommand.CancelRequested Then
                                                                    If FormatCommand.Options.CollapseSettings.SummaryMode = FormatCommand.ContentAlignment2.Appended Then
                                                                        ' The summary is a separate document that takes the
                                                                        ' Landscape preference, whereas the file document is
                                                                        ' created with False. It goes straight to
                                                                        ' _multiDocument with False rather than through
                                                                        ' AddDocument.
                                                                        objSummaryDocument = New BelveNex.PrintPreview.S1PrintDocument(FormatCommand.Options.Fonts, FormatCommand.Options.PageSetup.Sheet.Landscape)
                                                                        ' The summary document also gets a project-item
                                                                        ' anchor, and printer settings are applied to it
                                                                        ' before its body is filled.
                                                                        AddProjectItemAnchor(objSummaryDocument, prjItem)
                                                                        ApplyPrinterSettings(objSummaryDocument)
                                                                        ' The index builder's render area, styled with the
                                                                        ' Summary font style, becomes the content of the
                                                                        ' summary document's body.
                                                                        Dim intIndex As Integer = objSummaryDocument.Body.Children.Add(_indexBuilder.CreateRenderArea(objSummaryDocument, _renderSource.getStyle(BelveNex.PrintPreview.enFonts.Summary)))
                                                                        Logger.CurrentStatus = FormatCommand.Messages.ResolveText(StringTable.ReadString(5202))
                                                                        _multiDocument.AddDocument(objSummaryDocument, False)
                                                                        Logger.CurrentStatus = ""
                                                                    End If
                                                                End If
                                                            End If
                                                        End If
                                                    End If
                                                End If
                                            Catch exPrint As Exception
                                                ' Exceptions from the code-model path are logged
                                                ' here, and execution continues to the window close.
                                                FormatCommand.LogError(exPrint, strError)
                                            End Try
                                        Else
                                            ' When the file is not on disk, a title in Heading1
                                            ' style and a line naming the path are created with
                                            ' _previewStyle, and UpdateClosedOutline follows each
                                            ' one.
                                            LoadFontStyle(BelveNex.PrintPreview.enFonts.Heading1)
                                            Dim roTitle As RenderObject = Me.CreateRenderObject(FormatCommand.Messages.ResolveText(StringTable.ReadString(12712)), _previewStyle)
                                            UpdateClosedOutline()
                                            Dim roFile As RenderObject = Me.CreateRenderObject(String.Format(StringTable.ReadString(12721), strFilePath), _previewStyle)
                                            UpdateClosedOutline()
                                        End If

                                        ' The window is closed only when this call opened it, and
                                        ' it is closed without saving. Because the close sits in
                                        ' this final branch, it runs only for the code-model path.
                                        If blWindowWasOpen = False Then
                                            If wndDocument IsNot Nothing Then
                                                wndDocument.Close(EnvDTE.vsSaveChanges.vsSaveChangesNo)
                                            End If
                                        End If
                                    End If

                                    ' After the item itself has been handled, its sub-project is
                                    ' processed if it has one; otherwise its children are
                                    ' processed through their tree nodes.
                                    If prjItem.SubProject IsNot Nothing Then
                                        ProcessProject(prjItem.SubProject, 1, 1)
                                    Else
                                        ' If no containing project is found, the warning names
                                        ' ActiveProjectItem, which was set to this item above.
                                        prjOrg = FormatCommand.GetContainingProject(prjItem)
                                        If prjOrg Is Nothing Then
                                            Dim vsMsgBoxResult As MsgBoxResult = FormatCommand.ShowMessage(String.Format(FormatCommand.Messages.ResolveText(StringTable.ReadString(5098)), FormatCommand.ActiveProjectItem.Name, FormatCommand.GetLanguageDisplayName(FormatCommand.ActiveProjectItem.Kind).ToString, FormatCommand.GetItemLanguage(FormatCommand.ActiveProjectItem)), MsgBoxStyle.Exclamation)
                                        Else
                                            If prjItem.ProjectItems IsNot Nothing Then
                                                If prjItem.ProjectItems.Count > 0 Then
                                                    ' Each child is looked up in the tree through the
                                                    ' node locator. Children that have no tree node are
                                                    ' skipped without any message.
                                                    For Each subItem As EnvDTE.ProjectItem In prjItem.ProjectItems
                                                        Dim subNode As System.Windows.Forms.TreeNode = _nodeLocator.FindProjectItemNode(subItem)
                                                        If subNode IsNot Nothing Then
                                                            ' The True argument is passed for every child node
                                                            ' reached from this item.
                                                            ProcessNode(subNode, True)
                                                        End If
                                                    Next
                                                End If
                                            End If
                                        End If
                                    End If
                                End If
                            End If
                        Else
                            ' Items that are not of the printable kind print nothing themselves;
                            ' they only lead on to their sub-project or to their child items.
                            If prjItem.SubProject IsNot Nothing Then
                                Me.ProcessProject(prjItem.SubProject, 1, 1)
                            Else
                                prjParent = FormatCommand.GetContainingProject(prjItem)
                                If prjParent Is Nothing Then
                                    Dim vsMsgBoxResult As MsgBoxResult = FormatCommand.ShowMessage(String.Format(FormatCommand.Messages.ResolveText(StringTable.ReadString(5098)), FormatCommand.ActiveProjectItem.Name, FormatCommand.GetLanguageDisplayName(FormatCommand.ActiveProjectItem.Kind).ToString, FormatCommand.GetItemLanguage(FormatCommand.ActiveProjectItem)), MsgBoxStyle.Exclamation)
                                Else
                                    If prjItem.ProjectItems IsNot Nothing Then
                                        If prjItem.ProjectItems.Count > 0 Then
                                            ' This child walk matches the one used after a printed
                                            ' item: only children that have a tree node are passed
                                            ' to ProcessNode.
                                            For Each subItem As EnvDTE.ProjectItem In prjItem.ProjectItems
                                                Dim subNode As System.Windows.Forms.TreeNode = _nodeLocator.FindProjectItemNode(subItem)
                                                If subNode IsNot Nothing Then
                                                    ProcessNode(subNode, True)
                                                End If
                                            Next
                                        End If
                                    End If
                                End If
                            End If
                        End If
                    End If
                End If
            End If

        Catch ex As Exception
            ' Any exception not caught by an inner handler ends the item's processing here and is
            ' logged through LogError.
            FormatCommand.LogError(ex, strError)
        Finally
            ' The logger is reset on every exit from the method: normal completion, an early exit,
            ' or an exception.
            FormatCommand.Logger.Reset()
        End Try
    End Sub
#End Region

    ''' <summary>
    ''' The first of elements whose lines include line, or Nothing when none does.
    ''' </summary>
    Private Function FindElementAtLine(ByVal elements As CodeElements, ByVal line As Integer) As CodeElement
        ' Only the given collection is searched, not the children of its elements. For a line
        ' inside a method of a class, the enclosing top-level element is returned. When elements
        ' overlap, the earlier one in the collection wins.
        For Each element As CodeElement In elements
            If element.StartPoint.Line <= line And element.EndPoint.Line >= line Then Return element
        Next
        Return Nothing
    End Function

End Class
End Namespace
