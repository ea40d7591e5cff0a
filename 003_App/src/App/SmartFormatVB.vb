' Formats source files in Visual Studio through the automation model, with the scope taken from
' the current command mode: one project item, one project, every project in the solution, or the
' code element at the caret. RunFormatCommand reads the allowed file extensions from the
' SmartFormat option text, opens a progress window and dispatches on the mode. FormatSolution
' calls FormatProject, which walks items recursively through FormatProjectItems into
' FormatProjectItem. There each file is opened, checked against source control and read-only
' state, and formatted with EditPoint.SmartFormat. The extension list, the progress window and
' CancelRequested are shared module state, so FormatProjectItem depends on RunFormatCommand having
' filled the list and created the form first.
#If VS2010Above Then
Imports EnvDTE
Imports EnvDTE80
#Else
Imports EnvDTE 
#End If

Namespace App

    Partial Module FormatCommand

        Friend Enum ScopeKind
            None = 0
            ActiveDocument = 1
            SelectedProject = 2
            Solution = 3
        End Enum

        ''' <summary>
        ''' Values are explicit and not in declaration order, so a mode is known by its number, not
        ''' its position; for example Selection is 1 and Disabled is 6.
        ''' </summary>
        Friend Enum CommandMode
            Disabled = 6
            Project = 2
            ProjectItem = 3
            Document = 4
            Text = 5
            SolutionRoot = 0
            Selection = 1
            Files = 7
            Window = 8
            Lines = 9
        End Enum

    End Module

    Module FormatRunner
        Private Const ModuleName As String = "SmartFormat"
        Private progressForm As VScodePrint.frmFormatProgress
        ''' <summary>
        ''' Holds trimmed, lowercased lines from the option text, matched against the item's
        ''' extension including its dot, so an entry must read like ".vb" to match anything.
        ''' </summary>
        Private fileExtensions As New List(Of String)
        Private formattedCount As Integer = 0
        Private skippedCount As Integer = 0
        Private messageLog As New System.Text.StringBuilder()
        Private formattedFiles As New List(Of String)

        ''' <summary>
        ''' Runs one format command: it rebuilds the extension filter, shows the progress window,
        ''' does the work for the current mode and always disposes the window and clears the cancel
        ''' flag at the end.
        ''' </summary>
        Friend Sub RunFormatCommand()
            fileExtensions.Clear()  'clear this for retrieval
            ' Turning CR into LF before splitting makes each CRLF two separators, so ".vb" CRLF
            ' ".cs" splits into ".vb", "" and ".cs"; the empty entry is then dropped by the blank
            ' check below.
            Dim settingText As String = Options.SmartFormat.Label.Replace(Chr(13), Chr(10)) 'replace [vbcrlf =Chr(13) + Chr(10)] with [Chr(10)] getting rid of Chr13 
            Dim entries() As String = settingText.Split(Chr(10))
            Dim entry As String
            For i As Integer = 0 To entries.Length - 1
                entry = entries(i).Trim().ToLower()
                ' Blank lines and lines starting with // or ' count as comments in the option text
                ' and add no extension.
                If entry.Equals("") Or entry.StartsWith("//") Or entry.StartsWith("'") Then
                    'skip this item!
                Else
                    fileExtensions.Add(entry)
                End If
            Next

            Try
                ' FormatProjectItem and the Selection branch write ProjectName and ProjectItemName
                ' on this form, so it must exist before the dispatch below.
                progressForm = New VScodePrint.frmFormatProgress
                progressForm.StatusText = ""
                progressForm.Show()
                progressForm.Refresh()
                ProcessMessages()

                ' Only Text (one item), Document (one project), Project (whole solution) and
                ' Selection (the element at the caret) do work. Any other mode just shows and
                ' disposes the progress window.
                Select Case Options.CollapseSettings.CurrentMode 'used by toolbar controls to call this
                    Case CommandMode.Text
                        Dim selectedItem As EnvDTE.ProjectItem = Nothing
                        ' With no active document, the Solution Explorer selection supplies the
                        ' item; otherwise the document's own item is used. TypeOf is False for
                        ' Nothing, so a document outside any project leaves selectedItem Nothing
                        ' and leads to the message below.
                        If Dte.ActiveDocument Is Nothing Then
                            selectedItem = GetSelectedProjectItem2()
                        Else
                            If TypeOf (Dte.ActiveDocument.ProjectItem) Is EnvDTE.ProjectItem Then
                                selectedItem = Dte.ActiveDocument.ProjectItem
                            End If
                        End If

                        If selectedItem Is Nothing Then
                            ShowMessage(Messages.GetTextByEnum(SymbolKind.SelectItemMessage, "Please select a ProjectItem to run SmartFormat on."), "", MsgBoxStyle.Exclamation)
                        Else
                            ProcessMessages()
                            FormatProjectItem(selectedItem)
                            ProcessMessages()
                        End If
                    Case CommandMode.Document
                        Dim selectedProject As EnvDTE.Project = Nothing
                        'seems we can have a selected solutionexplorer project even if menu item is from & for code window so check proj selection 1st
                        selectedProject = GetSelectedProject2()   'get selectedprojectitem (if there /Projectitem else Project) 
                        ' A project selected in Solution Explorer wins over the active document;
                        ' the document's containing project is used only when no project is
                        ' selected.
                        If Not selectedProject Is Nothing Then
                            FormatProject(selectedProject)
                        Else
                            If Dte.ActiveDocument Is Nothing Then
                                ShowMessage("No document is active.", "Cancel operation", MsgBoxStyle.Critical Or MsgBoxStyle.Question Or MsgBoxStyle.MsgBoxSetForeground)
                            Else
                                If TypeOf (Dte.ActiveDocument.ProjectItem) Is EnvDTE.ProjectItem Then
                                    Try
                                        ' A failure to find or format the containing project shows
                                        ' a message instead of leaving the whole run.
                                        selectedProject = GetContainingProject(Dte.ActiveDocument.ProjectItem)
                                        FormatProject(selectedProject)
                                    Catch ex As Exception
                                        ShowMessage("An exception occurred", "Cancel operation", MsgBoxStyle.Critical Or MsgBoxStyle.Question Or MsgBoxStyle.MsgBoxSetForeground)
                                    End Try

                                End If
                            End If
                        End If
                    Case CommandMode.Project
                        FormatSolution(Dte.Solution.Projects)
                    Case CommandMode.Selection
                        ' PrintWhat chooses whether the namespace, the class or module, or the
                        ' procedure around the caret is formatted.
                        Dim selectedElement As EnvDTE.CodeElement = GetElementAtCaret(Options.CollapseSettings.PrintWhat)
                        If selectedElement Is Nothing Then
                            ShowMessage("No code element of this scope is at the caret.", "", MsgBoxStyle.Exclamation)
                        Else
                            progressForm.ProjectItemName = selectedElement.Name
                            ProcessMessages()
                            ' Only the text between the element's start and end points is
                            ' formatted, not the whole file.
                            selectedElement.StartPoint.CreateEditPoint().SmartFormat(selectedElement.EndPoint)
                            ProcessMessages()
                        End If
                End Select
            Catch ex As Exception
            Finally
                ' Runs whether the branch finished or threw, so no progress window outlives the
                ' command.
                If Not progressForm Is Nothing Then
                    progressForm.Dispose()
                    progressForm = Nothing
                End If
                ' The progress form's Cancel stops this run only.
                CancelRequested = False
            End Try
        End Sub

        ''' <summary>
        ''' The automation Projects collection is indexed from 1, so the loop runs from 1 to Count.
        ''' </summary>
        Private Sub FormatSolution(ByVal solutionProjects As Projects)
            Dim context As String = "SolutionItems"
            Try
                Logger.BeginAction("clear formatted file list", "solution-level", "")

                For i As Integer = 1 To solutionProjects.Count
                    Dim solutionProject As EnvDTE.Project = solutionProjects.Item(i)
                    FormatProject(solutionProject)
                    ' During printing a cancel only ends the current project and the next one
                    ' still runs; otherwise the remaining projects are skipped.
                    If CancelRequested Then
                        If IsPrinting Then
                            CancelRequested = False
                        Else
                            'shortcutting remaining projects if previous project failed big time.
                            Exit For
                        End If
                    End If
                Next
            Catch ex As Exception
                LogError(ex, context)
            End Try
        End Sub

        ''' <summary>
        ''' Formats one file if its extension is in the filter and it is a physical file. It opens
        ''' the file when needed, decides from source-control and read-only state whether it may be
        ''' changed, formats the whole text and closes again only a window it opened itself.
        ''' </summary>
        Private Sub FormatProjectItem(ByVal item As EnvDTE.ProjectItem)
            Dim context As String = "fmt"
            Try
                Logger.BeginAction("clear formatted file list", "projectItem", "")
                Dte.StatusBar.Text = "fmt File " & item.Name

                ' A name without a dot is passed over with no status message at all.
                If item.Name.Contains(".") Then
                    ' Takes the text from the last dot, so "Form1.Designer.vb" gives ".vb" and is
                    ' filtered as a VB file.
                    Dim extension As String = item.Name.Substring(item.Name.LastIndexOf(".")).ToLower()
                    If fileExtensions.Contains(extension) Then
                        'process it if vb, possibly just does all like resx, etc
                        If GetItemKind(item) = ProjectItemKindPhysicalFile Then
                            Dim wasOpen As Boolean = False
                            Dim itemWindow As EnvDTE.Window = Nothing

                            Logger.AppendLog(String.Format("open projectitem & it's document {0}", item.Name))
                            Try
                                ' Remembers whether the user already had the code view open, so
                                ' the Finally block leaves such a window alone.
                                wasOpen = item.IsOpen(EnvDTE.Constants.vsViewKindCode)
                                If wasOpen Then
                                    ' An already open file is found in the Documents collection by
                                    ' its item name.
                                    Dim openDocument As EnvDTE.Document = Dte.Documents.Item(item.Name)
                                    itemWindow = openDocument.ActiveWindow
                                Else
                                    ' A file that was not open gets a code window opened and
                                    ' activated here; the Finally block closes it again.
                                    itemWindow = item.Open(EnvDTE.Constants.vsViewKindCode)
                                    itemWindow.Activate()
                                End If

                                ' A file not under source control may be formatted, as may one
                                ' that is checked out; a controlled file that is not checked out
                                ' is formatted only when the IsDefault option is set.
                                Dim canFormat As Boolean = False
                                Dim fileName As String = GetProjectItemFileName(item)
                                If IsUnderSourceControl(fileName) Then
                                    If IsCheckedOutInSourceControl(fileName) Then
                                        canFormat = True
                                    Else
                                        If Options.SmartFormat.IsDefault Then
                                            canFormat = True
                                        End If

                                    End If
                                Else
                                    canFormat = True
                                End If
                                ' A read-only file is made writable first when the IsVisible
                                ' option is set. In both branches canFormat ends True, so
                                ' read-only state overrides the source-control result above.
                                If IsReadOnlyFile(fileName) Then
                                    If Options.SmartFormat.IsVisible Then
                                        ClearReadOnly(fileName)
                                        canFormat = True
                                    Else
                                        canFormat = True
                                    End If
                                End If
                                If canFormat Then
                                    Try
                                        progressForm.ProjectName = GetContainingProject(item).Name
                                        progressForm.ProjectItemName = item.Name
                                        ' The "TEXT" object of the document is its TextDocument,
                                        ' whose start and end points span the entire file.
                                        Dim formatDocument As EnvDTE.TextDocument = item.Document.Object("TEXT")
                                        Dim startPoint As EnvDTE.EditPoint = formatDocument.StartPoint.CreateEditPoint()
                                        Dim endPoint As EnvDTE.EditPoint = formatDocument.EndPoint.CreateEditPoint()
                                        startPoint.SmartFormat(endPoint)

                                    Catch ex As Exception
                                        'do nothing here, external code not formatable...

                                    End Try
                                Else
                                    ' Shows on the progress form that the file was left
                                    ' unformatted.
                                    progressForm.ProjectItemName = String.Format(Messages.ResolveText("{0} is excluded item."), item.Name)
                                End If

                                ProcessMessages()
                            Catch ex As Exception
                            Finally
                                If Not wasOpen Then
                                    ' Saves the formatted text while closing a window this method
                                    ' opened. Files the user already had open stay open with their
                                    ' changes unsaved.
                                    If Not itemWindow Is Nothing Then itemWindow.Close(EnvDTE.vsSaveChanges.vsSaveChangesYes)
                                End If
                            End Try
                        End If
                    Else
                        ' The extension is not in the filter, so the file is only reported as
                        ' excluded.
                        progressForm.ProjectItemName = String.Format(Messages.ResolveText("{0} is excluded item."), item.Name)
                    End If
                End If
            Catch ex As Exception
                LogError(ex, context)
            End Try
        End Sub

        Private Sub FormatProject(ByVal targetProject As Project)
            ' A Nothing project, for example from a failed lookup, is silently ignored.
            If Not targetProject Is Nothing Then
                FormatProjectItems(targetProject.ProjectItems)
            End If
        End Sub

        ''' <summary>
        ''' Formats each item, then the items under it: a folder's files and a file's dependent
        ''' files, at any depth.
        ''' </summary>
        Private Sub FormatProjectItems(ByVal items As ProjectItems)
            If Not items Is Nothing Then
                For Each childItem As ProjectItem In items
                    FormatProjectItem(childItem)
                    ' Recursing after the parent means a file is formatted before its dependent
                    ' files, and a folder's contents follow the folder.
                    FormatProjectItems(childItem.ProjectItems)
                    ' CancelRequested acts as a stop flag, so the remaining items of this project
                    ' are skipped once it is set.
                    If CancelRequested Then
                        Exit For
                    Else
                        ProcessMessages()
                    End If
                Next
            End If
        End Sub

        ''' <summary>
        ''' The namespace, class (or module) or procedure (or property) around the caret of the
        ''' active document, as the scope's button asks, found through the file's code model as
        ''' the print path finds it; Nothing when there is none.
        ''' </summary>
        Private Function GetElementAtCaret(ByVal scope As PrintTag) As EnvDTE.CodeElement
            ' Kinds are tried in order and the first enclosing element wins, so in class scope a
            ' class is preferred over a module.
            Dim kinds() As vsCMElement
            Select Case scope
                Case PrintTag.CurrentNamespace : kinds = {vsCMElement.vsCMElementNamespace}
                Case PrintTag.CurrentClass : kinds = {vsCMElement.vsCMElementClass, vsCMElement.vsCMElementModule}
                ' Any other PrintTag value means procedure scope, where a function is tried before
                ' a property.
                Case Else : kinds = {vsCMElement.vsCMElementFunction, vsCMElement.vsCMElementProperty}
            End Select
            Dim document As EnvDTE.Document = Dte.ActiveDocument
            If document Is Nothing Then Return Nothing
            ' ActivePoint is the caret end of the selection, so with text selected the element is
            ' found from where the caret sits.
            Dim point As EnvDTE.TextPoint = CType(document.Selection, EnvDTE.TextSelection).ActivePoint
            For Each kind As vsCMElement In kinds
                Try
                    Dim element As EnvDTE.CodeElement = document.ProjectItem.FileCodeModel.CodeElementFromPoint(point, kind)
                    If element IsNot Nothing Then Return element
                Catch
                    ' CodeElementFromPoint throws when no element of this kind encloses the point.
                End Try
            Next
            ' Reached when no kind in the list encloses the caret, and the caller then shows its
            ' message.
            Return Nothing
        End Function

    End Module

End Namespace
