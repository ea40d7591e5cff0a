' Walks the solution tree view and turns checked nodes into print documents that are appended to
' the shared multi-document preview. PrintSelectedNode starts at the locator's root and calls
' ProcessNode with children forced in. ProcessNode recurses and picks a branch by the kind of DTE
' object in each node's Tag, setting the shared FormatCommand context (active solution, project
' and item) before any rendering. Nodes already flagged IsSelected are skipped, and several
' branches flag nodes once they are printed, so later visits in the same walk do nothing.
' PrintSolution instead builds one project report document for each project in the solution. Under
' Option Compare Text, the item-kind string comparisons here ignore case.
Option Compare Text

Imports EnvDTE
Imports BelveNex.PrintPreview
Imports System.Windows.Forms

Namespace App
Partial Friend Class CodeElementPrinter


#Region " S1PrintDocument.VB "

#Region " Member Variables "

#End Region


#Region " Enumerate Solution "

    ''' <summary>
    ''' Handles one node and, through recursion, its subtree. The tier comes from the node's check
    ''' state unless includeChildren is True, which forces Tertiary so every unselected node in the
    ''' subtree is printed. Only unselected Tertiary nodes produce output, but every unselected node
    ''' still has its children visited at the end.
    ''' </summary>
    Private Sub ProcessNode(ByVal node As TreeNode, ByVal includeChildren As Boolean)
        Dim methodName As String = ""
        Dim nodeInfo As FormatCommand.ControlProperties = node.Tag
        Try

            ' BeginAction is paired with Logger.Reset in the Finally block, so each nested
            ' recursive call also resets the logger as it returns.
            FormatCommand.Logger.BeginAction(StringTable.ReadString(1242), StringTable.ReadString(12962), "")

            Dim tier As Tier = _nodeLocator.SolutionView.GetNodeCheckState(node)

            If includeChildren Then
                tier = Tier.Tertiary
            End If

            ' Skipping selected nodes keeps an item from being printed twice, because sibling code
            ' elements and folder children are flagged below once printed.
            If Not (nodeInfo.IsSelected) Then
                If tier = Tier.Tertiary Then
                    If TypeOf nodeInfo.DTE2Object Is EnvDTE.Solution Then

                        FormatCommand.ActiveSolution = DirectCast(nodeInfo.DTE2Object, EnvDTE.Solution)

                        ' Children are processed before the solution document is built, so their
                        ' documents are added to the multi-document ahead of the solution-level
                        ' index.
                        If node.Nodes.Count > 0 Then
                            Dim childNode As TreeNode = node.FirstNode
                            While Not (childNode Is Nothing)
                                ProcessNode(childNode, includeChildren)
                                childNode = childNode.NextNode
                            End While
                        End If


                        ' A solution-wide document with anchor and index is built only when the
                        ' root marker option names the solution.
                        If FormatCommand.Options.CollapseSettings.RootMarker = FormatCommand.ContentAlignment2.Solution Then

                            Dim print_doc As S1PrintDocument = New S1PrintDocument(FormatCommand.Options.Fonts, FormatCommand.Options.PageSetup.Grouping.GroupDocuments)

                            Me.AddSolutionAnchor(print_doc, FormatCommand.Dte.Solution)

                            ApplyPrinterSettings(print_doc)

                            BuildDocument(print_doc, _renderSource)

                            FormatCommand.OutputMode = FormatCommand.BorderStyle2.NoLineNumbers

                            ' The index area is created after BuildDocument has filled the body
                            ' and is appended as the body's last child.
                            DirectCast(print_doc, C1.C1Preview.C1PrintDocument).Body.Children.Add(_indexBuilder.CreateRenderArea(print_doc, _renderSource.getStyle(CType(70, enFonts))))

                            AddWatermark(print_doc)

                            AddReservedNotice(print_doc)

                            Logger.CurrentStatus = FormatCommand.Messages.ResolveText(StringTable.ReadString(5202))

                            _multiDocument.AddDocument(print_doc, False)

                            Logger.CurrentStatus = ""
                        End If

                        ' MarkTreeNodes runs on each child after the solution is handled, and the
                        ' loop at the end of this method then visits the same children again.
                        For Each n As TreeNode In node.Nodes
                            MarkTreeNodes(n)
                        Next

                    ElseIf TypeOf nodeInfo.DTE2Object Is EnvDTE.Project Then
                        FormatCommand.CurrentProject = DirectCast(nodeInfo.DTE2Object, EnvDTE.Project)
                        FormatCommand.ActiveSolution = FormatCommand.CurrentProject.DTE.Solution

                        ' ProcessProject is called with 1, 1 before any project-level document is
                        ' built, and that document is built only when the root marker names the
                        ' project.
                        ProcessProject(FormatCommand.CurrentProject, 1, 1)

                        If FormatCommand.Options.CollapseSettings.RootMarker = FormatCommand.ContentAlignment2.Project Then

                            ' Print the project to the print document
                            Dim print_doc As S1PrintDocument = New S1PrintDocument(FormatCommand.Options.Fonts, FormatCommand.Options.PageSetup.Grouping.GroupDocuments)

                            ' Unlike the solution branch, no watermark or reserved notice is added
                            ' to this document.
                            AddProjectAnchor(print_doc, FormatCommand.CurrentProject)

                            ApplyPrinterSettings(print_doc)

                            BuildDocument(print_doc, _renderSource)

                            FormatCommand.OutputMode = FormatCommand.BorderStyle2.NoLineNumbers

                            Dim i As Integer = DirectCast(print_doc, C1.C1Preview.C1PrintDocument).Body.Children.Add(_indexBuilder.CreateRenderArea(print_doc, _renderSource.getStyle(CType(70, enFonts))))

                            _multiDocument.AddDocument(print_doc, False)

                        End If


                        For Each n As TreeNode In node.Nodes
                            MarkTreeNodes(n)
                        Next

                    ElseIf TypeOf nodeInfo.DTE2Object Is EnvDTE.ProjectItem AndAlso (FormatCommand.GetItemKind(DirectCast(nodeInfo.DTE2Object, EnvDTE.ProjectItem)) = StringTable.ReadString(12999) Or FormatCommand.GetItemKind(DirectCast(nodeInfo.DTE2Object, EnvDTE.ProjectItem)) = StringTable.ReadString(13076) Or FormatCommand.GetItemKind(DirectCast(nodeInfo.DTE2Object, EnvDTE.ProjectItem)) = StringTable.ReadString(13153)) Then
                        ' Recurse if this is a project or project item

                        For Each n As TreeNode In node.Nodes
                            ' Each child is processed first and then flagged as selected, so the
                            ' loop at the end of this method finds them selected and prints
                            ' nothing for them a second time.
                            ProcessNode(n, includeChildren)
                            If Not (n Is Nothing) Then
                                Dim childInfo As FormatCommand.ControlProperties = n.Tag
                                childInfo.IsSelected = True
                                n.Tag = childInfo
                            End If
                        Next


                    ElseIf TypeOf nodeInfo.DTE2Object Is EnvDTE.ProjectItem Then

                        FormatCommand.ActiveProjectItem = DirectCast(nodeInfo.DTE2Object, EnvDTE.ProjectItem)

                        ' A project item with no containing project is not printed, and the user
                        ' gets a warning naming the item and its language instead.
                        FormatCommand.CurrentProject = FormatCommand.GetContainingProject(FormatCommand.ActiveProjectItem)
                        If FormatCommand.CurrentProject Is Nothing Then
                            FormatCommand.ShowMessage(String.Format(FormatCommand.Messages.ResolveText(StringTable.ReadString(5098)), FormatCommand.ActiveProjectItem.Name, FormatCommand.GetLanguageDisplayName(FormatCommand.ActiveProjectItem.Kind), FormatCommand.GetItemLanguage(FormatCommand.ActiveProjectItem).ToString()), MsgBoxStyle.Exclamation)

                        Else
                            FormatCommand.ActiveSolution = FormatCommand.CurrentProject.DTE.Solution

                            ' PrintProjectItem handles the whole item, so its child nodes are
                            ' passed to MarkTreeNodes rather than processed one by one.
                            PrintProjectItem(FormatCommand.ActiveProjectItem, True)

                            For Each n As TreeNode In node.Nodes
                                MarkTreeNodes(n)
                            Next
                        End If

                    ElseIf TypeOf nodeInfo.DTE2Object Is EnvDTE.CodeNamespace Or TypeOf nodeInfo.DTE2Object Is EnvDTE.CodeClass Or TypeOf nodeInfo.DTE2Object Is EnvDTE.CodeFunction Or TypeOf nodeInfo.DTE2Object Is EnvDTE.CodeProperty Then

                        nodeInfo.IsSelected = True
                        node.Tag = nodeInfo

                        ' One fresh document is built for the group of sibling elements, with
                        ' grouping off at construction, and it becomes the shared _printDocument
                        ' used by the render source below.
                        _printDocument = New S1PrintDocument(FormatCommand.Options.Fonts, False)

                        ApplyPrinterSettings(_printDocument)

                        ' The project item comes from the code element itself, so the containing
                        ' project and solution are resolved from the file that holds it.
                        FormatCommand.ActiveProjectItem = DirectCast(nodeInfo.DTE2Object, CodeElement).ProjectItem
                        FormatCommand.CurrentProject = FormatCommand.GetContainingProject(FormatCommand.ActiveProjectItem)

                        If FormatCommand.CurrentProject Is Nothing Then
                            FormatCommand.ShowMessage(String.Format(FormatCommand.Messages.ResolveText(StringTable.ReadString(5098)), FormatCommand.ActiveProjectItem.Name, FormatCommand.GetLanguageDisplayName(FormatCommand.ActiveProjectItem.Kind), FormatCommand.GetItemLanguage(FormatCommand.ActiveProjectItem).ToString()), MsgBoxStyle.Exclamation)
                        Else
                            FormatCommand.ActiveSolution = FormatCommand.CurrentProject.DTE.Solution


                            _renderSource = New S1RenderSourceCode(_printDocument)

                            Me.ApplyHeaderFooter(FormatCommand.BuildFooter(), FormatCommand.BuildHeader(), 0, False, False)

                            ' Outlines from the item's editor document are loaded into
                            ' _outlinesByLine, which the four renderers then share as their
                            ' end-line outline map.
                            Me.LoadOutlines(FormatCommand.ActiveProjectItem.Document, _outlinesByLine)

                            BuildDocument(_printDocument, _renderSource)

                            _basicRenderer.OutlinesByEndLine = _outlinesByLine
                            _previewRenderer.OutlinesByEndLine = _outlinesByLine
                            _sourceCodeRenderer.OutlinesByEndLine = _outlinesByLine
                            _basicSourceRenderer.OutlinesByEndLine = _outlinesByLine

                            _renderSource.ProcessingMarkupLanguage = False
                            _renderSource.Trace = FormatCommand.Options.Diagnostics.HasEnd

                            Dim nodesByLine As SortedList = New SortedList()
                            ' All nodes under the parent are indexed, so the clicked element's
                            ' siblings are printed into the same document in the key order of the
                            ' sorted list.
                            _nodeLocator.IndexNodesByLine(node.Parent, nodesByLine)

                            ' The alignment of Entries(1) is forced to Left while the elements
                            ' print, then restored from the saved value.
                            Dim savedAlignment As FormatCommand.PageAlignment = FormatCommand.Options.Entries(1).Alignment
                            FormatCommand.Options.Entries(1).Alignment = FormatCommand.PageAlignment.Left

                            Dim index As Integer
                            Dim n As TreeNode
                            Dim siblingInfo As FormatCommand.ControlProperties
                            Dim siblingElement As CodeElement

                            For index = 0 To nodesByLine.Count - 1

                                n = DirectCast(nodesByLine.GetByIndex(index), TreeNode)

                                siblingInfo = n.Tag
                                ' Flagging each sibling makes the caller's loop over the parent's
                                ' children skip them, so the group yields one document rather than
                                ' one per element.
                                siblingInfo.IsSelected = True
                                n.Tag = siblingInfo

                                siblingElement = DirectCast(siblingInfo.DTE2Object, CodeElement)
                                PrintCodeElement(siblingElement, False)

                            Next index

                            FormatCommand.Options.Entries(1).Alignment = savedAlignment

                            ' FinaliseSourceCodeLines runs once after all siblings are printed and
                            ' before the watermark and notice are appended.
                            _renderSource.FinaliseSourceCodeLines()

                            AddWatermark(_printDocument)

                            AddReservedNotice(_printDocument)

                            Logger.CurrentStatus = FormatCommand.Messages.ResolveText(StringTable.ReadString(5202))

                            ' This document is added with the GroupDocuments option, whereas the
                            ' solution and project documents pass False.
                            _multiDocument.AddDocument(_printDocument, FormatCommand.Options.PageSetup.Grouping.GroupDocuments)

                        End If
                    End If
                End If

                ' Runs for every unselected node whatever its tier, so checked descendants of an
                ' unchecked folder are still reached.
                For Each n As TreeNode In node.Nodes
                    ProcessNode(n, includeChildren)
                Next
            End If

        Catch ex As Exception
            ' Any failure is logged and not rethrown, so a bad node ends work on its own subtree
            ' while the caller's loop goes on to the next sibling.
            FormatCommand.LogError(ex, methodName)

        Finally
            FormatCommand.Logger.Reset()
        End Try


    End Sub

#End Region

#Region " Helper Methods "

    ''' <summary>
    ''' Starts at the root node from the locator and passes includeChildren as True, so the whole
    ''' tree is treated as Tertiary and every node not yet selected is printed.
    ''' </summary>
    Private Sub PrintSelectedNode()
        '' Node has been highlighted in treeview to select the node and its child nodes
        Dim methodName As String = ""
        Dim node As TreeNode

        Try
            FormatCommand.Logger.BeginAction(StringTable.ReadString(1242), StringTable.ReadString(13230), "")
            node = _nodeLocator.GetRootNode()

            ' With no root node there is nothing to walk, and only a warning is shown.
            If node Is Nothing Then
                FormatCommand.ShowMessage(String.Format(StringTable.ReadString(13259)), MsgBoxStyle.Exclamation)

            Else
                ' write single file, folder and project
                ProcessNode(node, True)

            End If


        Catch ex As Exception
            FormatCommand.LogError(ex, methodName)

        Finally
            FormatCommand.Logger.Reset()
        End Try
    End Sub


    ''' <summary>
    ''' Prints every project of the open solution as its own report document, regardless of the
    ''' tree's check states.
    ''' </summary>
    Private Sub PrintSolution()
        Dim methodName As String = ""
        Dim builder As ProjectReportBuilder

        Try
            FormatCommand.Logger.BeginAction(StringTable.ReadString(1242), StringTable.ReadString(13413), "")

            builder = New ProjectReportBuilder()

            ' Node anchors are cleared once, before any project report is built.
            ClearNodeAnchors()

            For Each prj As EnvDTE.Project In FormatCommand.Dte.Solution.Projects
                FormatCommand.CurrentProject = prj
                FormatCommand.ActiveSolution = prj.DTE.Solution

                ' A new builder and a new document are created for each project, and the builder
                ' made before the loop is replaced on the first pass.
                builder = New ProjectReportBuilder()

                _printDocument = New S1PrintDocument(FormatCommand.Options.Fonts, False)

                ApplyPrinterSettings(_printDocument)

                builder.BuildProjectReport(prj, _printDocument, _nodeLocator)

                _multiDocument.AddDocument(_printDocument, False)

                builder = Nothing

                ' Cancellation is checked only after a project's document has been added, so the
                ' project in progress is still included before the loop stops.
                If FormatCommand.CancelRequested Then
                    Exit For
                End If
            Next

        Catch ex As Exception
            FormatCommand.LogError(ex, methodName)

        Finally
            FormatCommand.Logger.Reset()
        End Try
    End Sub


#End Region


#End Region

End Class
End Namespace
