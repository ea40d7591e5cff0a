' Builds and maintains a checkable tree of a Visual Studio solution through the EnvDTE automation
' model, along with a plain TreeView copy of it. LoadSolution drives an enumerator whose Changed
' event adds one node per solution element, each tagged with a FormatCommand.ControlProperties;
' every project item also gets a hidden placeholder child. The tree is then pruned of excluded and
' empty nodes, sorted and cloned into the copy tree. Code members are added later, one file at a
' time: PruneItemNode swaps a file's placeholder for its namespaces, classes, modules, functions
' and properties, which AddMembersToTV writes into both trees in step. The two trees are matched
' through the FullName kept in each tag, and the Find methods search them depth first from the
' single root.
Imports EnvDTE
Imports System.IO
Namespace App
Friend Class SolutionTreeLoader : Implements IDisposable
    Private Const ClassName As String = "clsSolutionLoader"

    ''' <summary>
    ''' The checkable tree that holds the solution; it is Nothing until CreateTree or LoadSolution
    ''' assigns it, and most members use it without checking.
    ''' </summary>
    Private WithEvents m_trwSolution As CheckableTreeView
    ''' <summary>
    ''' Plain tree holding clones of m_trwSolution's nodes: CopyNodesToCopyTree fills it after a
    ''' load and AddMembersToTV adds a clone of each code-member node it creates, so both trees
    ''' carry matching FullName tags.
    ''' </summary>
    Private m_tvView As TreeView
    ''' <summary>
    ''' Raised by LoadSolution once before and once after the load, with the node counter and a
    ''' status text.
    ''' </summary>
    Public Event ProgressChanged As ProgressHandler
    ''' <summary>
    ''' Counts nodes raised by the enumerator during LoadSolution, starting at 1; it throttles the
    ''' progress form's status text and is the counter sent with ProgressChanged.
    ''' </summary>
    Private intNodeCount As Integer
    Private _frmProgress As SolutionLoaderProgressForm
    ''' <summary>
    ''' Walks the solution on LoadSolution; its Changed event is handled by
    ''' m_SolutionHierarchy_NodeAdded, which creates every node.
    ''' </summary>
    Private WithEvents m_SolutionHierarchy As BelveNex.SolutionEnumerator.EnumerateSolution
    ''' <summary>
    ''' Image list searched for project icons in m_SolutionHierarchy_NodeAdded.
    ''' </summary>
    Private _objImageList As ImageList

    ''' <summary>
    ''' Creates the enumerator over FormatCommand.Dte with the image list, the progress form and an
    ''' empty copy tree; the checkable tree is left for CreateTree or LoadSolution to supply.
    ''' </summary>
    Public Sub New(objImageList As ImageList)
        m_SolutionHierarchy = New BelveNex.SolutionEnumerator.EnumerateSolution(FormatCommand.Dte, objImageList, True)
        _frmProgress = New SolutionLoaderProgressForm
        _objImageList = objImageList
        m_tvView = New TreeView
    End Sub

    ''' <summary>
    ''' Any earlier tree has its nodes cleared before it is replaced, so a caller still holding it
    ''' sees an empty control. The new tree is kept as m_trwSolution and returned as Object.
    ''' </summary>
    Public Function CreateTree(objImageList As ImageList) As Object
        If m_trwSolution IsNot Nothing Then
            m_trwSolution.Nodes.Clear()
            m_trwSolution = Nothing
        End If
        m_trwSolution = New CheckableTreeView(objImageList)
        Return m_trwSolution
    End Function

    ''' <summary>
    ''' Collects every descendant whose check state is Tier.Tertiary into CollapsedNodes, keyed by
    ''' the start line of the code element in its tag. Each such node's tag must hold a CodeElement,
    ''' and SortedList.Add throws on a key already present, so two such elements starting on the
    ''' same line end the walk with an ArgumentException.
    ''' </summary>
    Friend Sub IndexNodesByLine(parentNode As TreeNode, ByRef CollapsedNodes As SortedList)
        Dim tvNode As TreeNode
        Dim objItem As FormatCommand.ControlProperties
        Dim enmState As Tier
        Dim objElement As CodeElement
        ' Only descendants of parentNode are examined, depth first. The node passed in is not tested
        ' itself.
        For Each tvNode In parentNode.Nodes
            enmState = m_trwSolution.GetNodeCheckState(tvNode)
            objItem = CType(tvNode.Tag, FormatCommand.ControlProperties)
            If enmState = Tier.Tertiary Then
                objElement = CType(objItem.Element, CodeElement)
                CollapsedNodes.Add(objElement.StartPoint.Line, tvNode)
            End If
            ' Recursion goes below every child, Tertiary or not, so nested members are indexed
            ' too.
            IndexNodesByLine(tvNode, CollapsedNodes)
        Next
    End Sub

    Friend ReadOnly Property SolutionView() As CheckableTreeView
        Get
            Return m_trwSolution
        End Get
    End Property

    Friend ReadOnly Property CopyTree() As TreeView
        Get
            Return m_tvView
        End Get
    End Property

    ''' <summary>
    ''' Empties both the checkable tree and the copy tree; m_trwSolution must already be assigned.
    ''' </summary>
    Friend Sub ClearTrees()
        m_trwSolution.Nodes.Clear()
        m_tvView.Nodes.Clear()
    End Sub

    ''' <summary>
    ''' Rebuilds the copy tree from scratch: TreeNode.Clone copies each root with its whole subtree,
    ''' so after a load the copy mirrors the sorted, pruned solution tree.
    ''' </summary>
    Friend Sub CopyNodesToCopyTree()
        Dim tvNode As TreeNode
        m_tvView.Nodes.Clear()

        For Each tvNode In m_trwSolution.Nodes
            m_tvView.Nodes.Add(CType(tvNode.Clone, TreeNode))
        Next tvNode
    End Sub

    ''' <summary>
    ''' Returns the part of FullName after a separator read from the string table, via
    ''' FormatCommand.GetTextAfter.
    ''' </summary>
    Private Function GetFullSolutionName(FullName As String) As String
        Dim strSeparator As String = StringTable.ReadString(36427)
        Return FormatCommand.GetTextAfter(FullName, strSeparator)
    End Function

    ''' <summary>
    ''' Writes one log line per node, then recurses into its children one level deeper. The indent
    ''' is three spaces per level, so a node at level 2 gets six spaces; the line also carries the
    ''' node text and its check state from SolutionView.
    ''' </summary>
    Friend Sub PrintTree(tvNode As TreeNode, intLevel As Integer)
        Dim objItem As FormatCommand.ControlProperties = CType(tvNode.Tag, FormatCommand.ControlProperties)
        FormatCommand.Logger.WriteRawLine(String.Format(StringTable.ReadString(37345), New String(" "c, intLevel * 3), tvNode.Text, SolutionView.GetNodeCheckState(tvNode)))
        Dim tvChild As TreeNode
        If tvNode.Nodes.Count > 0 Then
            intLevel += 1
            For Each tvChild In tvNode.Nodes
                PrintTree(tvChild, intLevel)
            Next
        End If
        intLevel -= 1
    End Sub

    ''' <summary>
    ''' Replaces a file node's placeholder with its code members, at most once per node. Nodes whose
    ''' tag already has SolutionLoading set, and nodes whose element is not a ProjectItem, are left
    ''' alone. Members are loaded only when FormatCommand.IsDocumentCheckable accepts the item, but
    ''' the placeholder is removed either way. Errors are logged, not thrown.
    ''' </summary>
    Friend Sub PruneItemNode(tvNode As TreeNode)
        Dim strName As String = ""
        Dim objItem As FormatCommand.ControlProperties
        Dim objProjectItem As ProjectItem
        Dim tvDummyNode As TreeNode
        Try
            FormatCommand.Logger.BeginAction(StringTable.ReadString(27709), StringTable.ReadString(37372), "")
            objItem = CType(tvNode.Tag, FormatCommand.ControlProperties)
            If Not objItem.SolutionLoading Then
                If TypeOf objItem.Element Is ProjectItem Then
                    objProjectItem = CType(objItem.Element, ProjectItem)
                    ' The placeholder is recognised by the FullName in its tag, which
                    ' m_SolutionHierarchy_NodeAdded sets to this same string-table entry.
                    tvDummyNode = tvNode.Nodes.Cast(Of TreeNode)().FirstOrDefault(Function(tvChild) CType(tvChild.Tag, FormatCommand.ControlProperties).FullName = StringTable.ReadString(10914))
                    If tvDummyNode IsNot Nothing Then
                        ' The placeholder is added as the item's first child when the node is
                        ' created, but sorting may move it; only the item's own children are
                        ' searched, so the placeholders of its subfolders and files stay.
                        tvDummyNode.Remove()
                    End If
                    If FormatCommand.IsDocumentCheckable(objProjectItem) Then
                        LoadProjectItemNodes(tvNode, objProjectItem)
                        ' Setting SolutionLoading and writing the tag back makes later calls skip
                        ' this node, so its members are not added twice; the write-back stores the
                        ' flag on the node whether ControlProperties is a class or a structure.
                        objItem.SolutionLoading = True
                        tvNode.Tag = objItem
                    End If
                End If
            End If
        Catch ex As Exception
            FormatCommand.LogError(ex, strName)
        End Try
    End Sub

    ''' <summary>
    ''' Fills a file node with nodes for the code elements of its FileCodeModel. While it works, the
    ''' node's text is rewritten through a string-table format and painted yellow; the Finally block
    ''' restores both and ends the tree update, even after an error. A node whose tag already has
    ''' SolutionLoading set gets no new children. A missing file is reported in a message box, and
    ''' an item without a code model is only logged.
    ''' </summary>
    Friend Sub LoadProjectItemNodes(tvNode As TreeNode, objProjectItem As ProjectItem)
        Dim clrBackColor As Color
        Dim strText As String
        Dim strName As String = ""
        strText = tvNode.Text
        clrBackColor = tvNode.BackColor
        Dim objElement As CodeElement
        Dim objElements As CodeElements
        Dim objItem As FormatCommand.ControlProperties
        Dim blnWasOpen As Boolean
        Dim objWindow As Window
        Dim objTag As FormatCommand.ControlProperties
        Try
            FormatCommand.Logger.BeginAction(StringTable.ReadString(27709), StringTable.ReadString(37393), "")
            blnWasOpen = False
            objWindow = Nothing
            tvNode.Text = String.Format(StringTable.ReadString(37448), strText)
            tvNode.BackColor = Color.Yellow
            objItem = CType(tvNode.Tag, FormatCommand.ControlProperties)
            If Not objItem.SolutionLoading Then
                m_trwSolution.BeginUpdate()
                If FormatCommand.FileExists(FormatCommand.GetProjectItemFileName(objProjectItem)) Then
                    If FormatCommand.GetItemKind(objProjectItem) = StringTable.ReadString(7376) Then
                        ' Items of this kind are opened in a document window first; blnWasOpen
                        ' reports whether the window was already open, which decides below whether
                        ' it is closed again.
                        objWindow = FormatCommand.OpenDocumentWindow(objProjectItem, blnWasOpen)
                    End If
                    If objProjectItem.FileCodeModel Is Nothing Then
                        FormatCommand.Logger.AppendLog(String.Format(StringTable.ReadString(37531), FormatCommand.GetProjectItemFileName(objProjectItem)))
                    Else
                        objTag = CType(tvNode.Tag, FormatCommand.ControlProperties)
                        ' SolutionLoading is set before the members are added, so a later call for
                        ' the same node adds nothing.
                        objTag.SolutionLoading = True
                        tvNode.Tag = objTag
                        objElements = objProjectItem.FileCodeModel.CodeElements
                        If objElements IsNot Nothing Then
                            ' Each top-level element goes to AddMembersToTV, which recurses into
                            ' nested types and members.
                            For Each objElement In objElements
                                AddMembersToTV(tvNode, objProjectItem, objElement)
                            Next
                        End If
                    End If
                Else
                    FormatCommand.ShowMessage(String.Format(FormatCommand.Messages.ResolveText(StringTable.ReadString(37646)), FormatCommand.GetProjectItemFileName(objProjectItem)), "", MsgBoxStyle.MsgBoxSetForeground)
                End If
                ' Only a window this call opened is closed, and without saving, so documents the
                ' user already had open stay open.
                If Not blnWasOpen Then
                    If objWindow IsNot Nothing Then
                        objWindow.Close(vsSaveChanges.vsSaveChangesNo)
                    End If
                End If
            End If
        Catch ex As Exception
            FormatCommand.LogError(ex, strName)
        Finally
            m_trwSolution.EndUpdate()
            tvNode.Text = strText
            tvNode.BackColor = clrBackColor
        End Try
    End Sub

    ''' <summary>
    ''' Drops the special-named nodes, excluded or childless folder-like items, and files whose
    ''' extension the add-in does not know (FormatCommand.Extensions).
    ''' </summary>
    Private Sub RemoveExcludedNodes(blnFilter As Boolean)
        Dim strName As String = ""
        Dim lstNodes As List(Of TreeNode)
        Dim strPattern As String
        Dim objProjectItem As ProjectItem
        Dim tvNode As TreeNode
        Dim objItem As FormatCommand.ControlProperties
        Dim strFileName As String
        Dim strExtension As String
        Dim strFile As String
        Try
            ' strName records the current step and is what LogError receives if anything below
            ' throws.
            FormatCommand.Logger.BeginAction(StringTable.ReadString(27709), StringTable.ReadString(37655), "")
            If m_trwSolution.Nodes.Count > 0 Then
                strName = StringTable.ReadString(37704)
                ' GetAllNodes takes a snapshot of all descendants of the root before any removal,
                ' so the Remove calls in the loop do not disturb the iteration. A removed node's
                ' descendants are still in the list and are tested in turn, though they are no
                ' longer in the tree.
                lstNodes = GetAllNodes(m_trwSolution.Nodes(0))
                strPattern = ""
                strName = StringTable.ReadString(37767)
                For Each tvNode In lstNodes
                    objItem = CType(tvNode.Tag, FormatCommand.ControlProperties)
                    ' Nodes whose lowered text equals this entry are dropped outright;
                    ' m_SolutionHierarchy_NodeAdded gives elements with that name ElementGroup 0.
                    If tvNode.Text.ToLower = StringTable.ReadString(37792) Then
                        strName = String.Format(StringTable.ReadString(37813), tvNode.Text)
                        tvNode.Remove()
                    ElseIf TypeOf objItem.Element Is ProjectItem AndAlso (FormatCommand.GetItemKind(CType(objItem.Element, ProjectItem)) = StringTable.ReadString(12999) _
                        Or FormatCommand.GetItemKind(CType(objItem.Element, ProjectItem)) = StringTable.ReadString(13076) _
                        Or FormatCommand.GetItemKind(CType(objItem.Element, ProjectItem)) = StringTable.ReadString(13153)) Then
                        ' For the three folder-like item kinds (the kinds
                        ' m_SolutionHierarchy_NodeAdded puts in ElementGroup 1), the node goes
                        ' when its file name matches the exclude pattern or when it has no
                        ' descendants at all; GetNodeCount(True) counts placeholders too.
                        objProjectItem = CType(objItem.Element, ProjectItem)
                        strFileName = FormatCommand.GetProjectItemFileName(objProjectItem)
                        If FormatCommand.MatchesExcludePattern(strFileName, strPattern) Or tvNode.GetNodeCount(True) = 0 Then
                            strName = String.Format(StringTable.ReadString(37840), tvNode.Text)
                            tvNode.Remove()
                        End If
                    ElseIf TypeOf objItem.Element Is ProjectItem Then
                        ' Other project items are filtered only when they are of the kind that
                        ' LoadProjectItemNodes opens in a document window.
                        objProjectItem = CType(objItem.Element, ProjectItem)
                        If FormatCommand.GetItemKind(objProjectItem) = StringTable.ReadString(7376) Then
                            strFile = FormatCommand.GetProjectItemFileName(objProjectItem)
                            ' The extension is upper-cased with its leading dot before the lookup,
                            ' so Form1.vb gives .VB.
                            strExtension = Path.GetExtension(strFile).ToUpper
                            ' A file is kept when its extension is one the add-in knows (FormatCommand.Extensions).
                            If Not FormatCommand.Extensions.ContainsExtension(strExtension) Then
                                strName = String.Format(StringTable.ReadString(37867), tvNode.Text)
                                tvNode.Remove()
                            Else
                                strPattern = ""
                                ' A file with a known extension can still be dropped by the
                                ' exclude pattern.
                                If FormatCommand.MatchesExcludePattern(strFile, strPattern) Then
                                    strName = String.Format(StringTable.ReadString(37894), tvNode.Text)
                                    tvNode.Remove()
                                End If
                            End If
                        End If
                    End If
                Next
            End If
        Catch ex As Exception
            FormatCommand.LogError(ex, strName)
        End Try
    End Sub

    ''' <summary>
    ''' Rebuilds the whole solution tree into tvSolution. It resets the counter, shows the progress
    ''' form and clears both trees. The enumerator then raises one Changed event per node;
    ''' afterwards excluded and empty nodes are pruned, the tree is sorted with NodeComparer, and
    ''' the result is cloned into the copy tree. blnExpand is passed on to the enumerator.
    ''' </summary>
    Friend Sub LoadSolution(tvSolution As CheckableTreeView, blnExpand As Boolean, blnFilter As Boolean)
        m_trwSolution = tvSolution
        intNodeCount = 1
        RaiseEvent ProgressChanged(intNodeCount, FormatCommand.Messages.GetTextByEnum(FormatCommand.SymbolKind.Status, StringTable.ReadString(37921)))
        m_trwSolution.Nodes.Clear()
        _frmProgress.Show()
        _frmProgress.BringToFront()
        m_tvView.Nodes.Clear()
        _frmProgress.SetWarningText(FormatCommand.Messages.GetTextByEnum(FormatCommand.SymbolKind.Warning, StringTable.ReadString(37934)))
        ' Every node arrives through m_SolutionHierarchy_NodeAdded during this call, which also
        ' advances intNodeCount.
        m_SolutionHierarchy.LoadSolution(blnExpand, False)
        RemoveExcludedNodes(blnFilter)
        If m_trwSolution.Nodes.Count > 0 Then
            ' RemoveCollapsedNodes tests a folder before its children, so a folder emptied by
            ' removals in one pass is only removed by a later pass. The repeated calls strip
            ' nested empty folders about one level per pass: a folder holding only a subfolder
            ' that holds only its placeholder loses the subfolder in the first pass and goes
            ' itself in the second.
            RemoveCollapsedNodes(m_trwSolution.Nodes(0))
        End If
        If m_trwSolution.Nodes.Count > 0 Then
            RemoveCollapsedNodes(m_trwSolution.Nodes(0))
        End If
        If m_trwSolution.Nodes.Count > 0 Then
            RemoveCollapsedNodes(m_trwSolution.Nodes(0))
        End If
        If m_trwSolution.Nodes.Count > 0 Then
            RemoveCollapsedNodes(m_trwSolution.Nodes(0))
        End If
        If m_trwSolution.Nodes.Count > 0 Then
            RemoveCollapsedNodes(m_trwSolution.Nodes(0))
        End If
        If m_trwSolution.Nodes.Count > 0 Then
            RemoveCollapsedNodes(m_trwSolution.Nodes(0))
        End If
        If m_trwSolution.Nodes.Count > 0 Then
            RemoveCollapsedNodes(m_trwSolution.Nodes(0))
        End If
        If m_trwSolution.Nodes.Count > 0 Then
            RemoveCollapsedNodes(m_trwSolution.Nodes(0))
        End If
        If m_trwSolution.Nodes.Count > 0 Then
            RemoveCollapsedNodes(m_trwSolution.Nodes(0))
        End If
        If m_trwSolution.Nodes.Count > 0 Then
            RemoveCollapsedNodes(m_trwSolution.Nodes(0))
        End If
        ' TreeView.Sort applies NodeComparer to every level of siblings; it runs after pruning, so
        ' only kept nodes are ordered.
        m_trwSolution.TreeViewNodeSorter = New NodeComparer
        m_trwSolution.Sort()
        ' The copy is taken after sorting, so both trees hold the same order.
        CopyNodesToCopyTree()
        FormatCommand.IsReady = False
        _frmProgress.Hide()
        ' The progress form's Cancel stops this load only.
        FormatCommand.CancelRequested = False
        RaiseEvent ProgressChanged(intNodeCount, FormatCommand.Messages.GetTextByEnum(FormatCommand.SymbolKind.Status, StringTable.ReadString(37955)))
    End Sub

    ''' <summary>
    ''' Removes folder-like item nodes that hold nothing. Such a node either has no children at all,
    ''' or has a placeholder as both its first and last child, which with the single placeholder
    ''' m_SolutionHierarchy_NodeAdded adds means nothing else is there. Other nodes are kept, and
    ''' the walk then descends into the node's children in either case.
    ''' </summary>
    Private Sub RemoveCollapsedNodes(node As TreeNode)
        Dim tvNode As TreeNode
        Dim objItem As FormatCommand.ControlProperties
        If node IsNot Nothing Then
            objItem = CType(node.Tag, FormatCommand.ControlProperties)
            If TypeOf objItem.Element Is ProjectItem AndAlso (FormatCommand.GetItemKind(CType(objItem.Element, ProjectItem)) = StringTable.ReadString(12999) _
                Or FormatCommand.GetItemKind(CType(objItem.Element, ProjectItem)) = StringTable.ReadString(13076) _
                Or FormatCommand.GetItemKind(CType(objItem.Element, ProjectItem)) = StringTable.ReadString(13153)) Then
                If node.FirstNode Is Nothing Then
                    node.Remove()
                ElseIf node.FirstNode.Text = StringTable.ReadString(10914) And node.LastNode.Text = StringTable.ReadString(10914) Then
                    node.Remove()
                End If
            End If
            For Each tvNode In node.Nodes
                RemoveCollapsedNodes(tvNode)
            Next
        End If
    End Sub

    ''' <summary>
    ''' Resets the tree links and the server flag in the tag of objNode and of all its descendants,
    ''' writing each tag back to its node. Every node in the subtree must carry a ControlProperties
    ''' tag.
    ''' </summary>
    Friend Sub ClearNodeTags(objNode As TreeNode)
        Dim objItem As FormatCommand.ControlProperties
        objItem = CType(objNode.Tag, FormatCommand.ControlProperties)
        objItem.TreeNode = Nothing
        objItem.ParentNode = Nothing
        objItem.IsServerItem = False
        objNode.Tag = objItem
        If objNode.Nodes.Count > 0 Then
            For Each node As TreeNode In objNode.Nodes
                ClearNodeTags(node)
            Next
        End If
    End Sub

    ''' <summary>
    ''' Clears the tags under the first root of each tree; the loader gives each tree a single root,
    ''' so this reaches every node. A tree that is Nothing or empty is skipped, and errors are
    ''' logged.
    ''' </summary>
    Friend Sub ResetNodeTags()
        Dim strName As String = ""
        Try
            FormatCommand.Logger.BeginAction(StringTable.ReadString(27709), StringTable.ReadString(37968), "")
            If Not m_trwSolution Is Nothing Then
                If m_trwSolution.Nodes.Count > 0 Then
                    ClearNodeTags(m_trwSolution.Nodes.Item(0))
                End If
            End If
            If Not m_tvView Is Nothing Then
                If m_tvView.Nodes.Count > 0 Then
                    ClearNodeTags(m_tvView.Nodes.Item(0))
                End If
            End If
        Catch ex As Exception
            FormatCommand.LogError(ex, strName)
        End Try
    End Sub

    ''' <summary>
    ''' Looks up an image by key in the solution tree's image list and falls back to index 0 when
    ''' the key is absent; callers convert the Object result with CInt.
    ''' </summary>
    Private Function GetToolboxImage(key As String) As Object
        If m_trwSolution.ImageList.Images.ContainsKey(key) Then
            Return m_trwSolution.ImageList.Images.IndexOfKey(key)
        Else
            Return 0
        End If
    End Function

    ''' <summary>
    ''' Adds a node for one code element under tnParentNode, plus a clone under the copy-tree node
    ''' whose tag FullName matches the parent's, then recurses. A namespace descends into nested
    ''' classes, modules and namespaces; a class or module descends into nested classes, functions
    ''' and properties. Functions and properties are leaves, and other kinds or elements from
    ''' another project item add nothing. New nodes take the parent's check state, and a pending
    ''' cancel stops the walk at the next call.
    ''' </summary>
    Private Sub AddMembersToTV(tnParentNode As TreeNode, objProjectItem As ProjectItem, objCodeElement As CodeElement)
        Dim intCount As Integer
        Dim member As CodeElement
        Dim MyMembers As CodeElements
        Dim enmState As Tier
        Dim objProject As EnvDTE.Project
        Dim strDisplay As String = ""
        Dim objItem As New FormatCommand.ControlProperties
        objProject = FormatCommand.GetContainingProject(objProjectItem)
        ' The parent's check state is read once and given to every node this call creates.
        enmState = m_trwSolution.GetNodeCheckState(tnParentNode)
        Dim ctlChildNode As TreeNode

        Try
            FormatCommand.Logger.BeginAction(StringTable.ReadString(27709), StringTable.ReadString(37995), "")

            If FormatCommand.CancelRequested Then
                Exit Sub
            End If

            If objCodeElement IsNot Nothing Then
                ' Only the item's Name is compared with the element's own project item; elements
                ' whose item name differs are skipped.
                If objProjectItem.Name = objCodeElement.ProjectItem.Name Then
                    ' Get the tag of the parent node.
                    Dim objFileTag As FormatCommand.ControlProperties = CType(tnParentNode.Tag, FormatCommand.ControlProperties)

                    ' Find the matching node in the copy tree.
                    Dim objTVNode As TreeNode = FindNodeByName(Me.m_tvView.Nodes(0), objFileTag.FullName)
                    Dim objElementKind As vsCMElement = objCodeElement.Kind
                    If objElementKind = vsCMElement.vsCMElementNamespace Then
                        Dim NamespaceCodeElement As CodeNamespace

                        NamespaceCodeElement = CType(objCodeElement, CodeNamespace)
                        ctlChildNode = m_trwSolution.AddCheckableNode(tnParentNode.Nodes, NamespaceCodeElement.Name, 0, enmState)
                        FormatCommand.ProcessMessages()

                        ' Create the new item and assign to ctlChildNode.Tag.
                        objItem.Caption = NamespaceCodeElement.Name
                        objItem.ElementKind = NamespaceCodeElement.Kind
                        objItem.Element = NamespaceCodeElement
                        ' This FullName is the key FindNodeByName uses to find the copy of this
                        ' node when its own members are added.
                        objItem.FullName = FormatCommand.BuildMethodSignature(objProject, objCodeElement)
                        objItem.IsCodeElement = True
                        objItem.TreeNode = Nothing
                        objItem.FileName = FormatCommand.GetProjectItemFileName(objProjectItem)
                        objItem.Mode = FormatCommand.AnchorMode.Member
                        objItem.SolutionLoading = True
                        ctlChildNode.Tag = (objItem)

                        ctlChildNode.ImageIndex = CInt(GetToolboxImage(StringTable.ReadString(38028)))
                        ctlChildNode.SelectedImageIndex = ctlChildNode.ImageIndex

                        ' The clone is taken before any members are added, so it holds only this
                        ' node. The recursive calls for the members find this clone by its
                        ' FullName and add their own clones under it, which builds the same shape
                        ' in the copy tree.
                        objTVNode.Nodes.Add(ctlChildNode.Clone)

                        MyMembers = NamespaceCodeElement.Members
                        FormatCommand.ProcessMessages()

                        ' Determine the amount of children
                        For Each member In MyMembers
                            Select Case member.Kind
                                Case vsCMElement.vsCMElementClass, vsCMElement.vsCMElementModule, vsCMElement.vsCMElementNamespace
                                    If Not member.StartPoint Is Nothing Then
                                        ' strDisplay describes the member about to be added and is
                                        ' what LogError receives if this frame fails after this
                                        ' point.
                                        strDisplay = String.Format(StringTable.ReadString(38047), System.Enum.GetName(GetType(vsCMElement), member.Kind), member.FullName, member.StartPoint.Line)
                                        Me.AddMembersToTV(ctlChildNode, objProjectItem, member)
                                        intCount += 1
                                    End If
                            End Select
                        Next member

                    ElseIf objElementKind = vsCMElement.vsCMElementClass Then
                        Dim ClassCodeElement As CodeClass

                        ClassCodeElement = CType(objCodeElement, CodeClass)
                        ctlChildNode = m_trwSolution.AddCheckableNode(tnParentNode.Nodes, ClassCodeElement.Name, 0, enmState)

                        ' Create the new item and assign to ctlChildNode.Tag.
                        objItem.Caption = ClassCodeElement.Name
                        objItem.ElementKind = ClassCodeElement.Kind
                        objItem.Element = ClassCodeElement
                        objItem.IsCodeElement = True
                        objItem.FullName = FormatCommand.BuildMethodSignature(objProject, objCodeElement)
                        objItem.TreeNode = Nothing
                        objItem.FileName = FormatCommand.GetProjectItemFileName(objProjectItem)
                        objItem.Mode = FormatCommand.AnchorMode.Member
                        objItem.SolutionLoading = True
                        ctlChildNode.Tag = (objItem)

                        ctlChildNode.ImageIndex = CInt(GetToolboxImage(StringTable.ReadString(38084)))
                        ctlChildNode.SelectedImageIndex = ctlChildNode.ImageIndex

                        objTVNode.Nodes.Add(ctlChildNode.Clone)

                        MyMembers = ClassCodeElement.Members
                        FormatCommand.ProcessMessages()

                        ' Determine the amount of children
                        intCount = 1
                        For Each member In MyMembers
                            Select Case member.Kind
                                Case vsCMElement.vsCMElementClass, vsCMElement.vsCMElementFunction, vsCMElement.vsCMElementProperty
                                    If Not member.StartPoint Is Nothing Then
                                        strDisplay = String.Format(StringTable.ReadString(38047), member.Kind.ToString, member.FullName, member.StartPoint.Line)
                                        intCount += 1
                                        Me.AddMembersToTV(ctlChildNode, objProjectItem, member)
                                    End If
                            End Select
                        Next member

                    ElseIf objElementKind = vsCMElement.vsCMElementModule Then
                        Dim ModuleCodeElement As CodeClass

                        ModuleCodeElement = CType(objCodeElement, CodeClass)
                        ' Module nodes show a string-table suffix after the name, while Caption
                        ' keeps the bare name.
                        ctlChildNode = m_trwSolution.AddCheckableNode(tnParentNode.Nodes, ModuleCodeElement.Name & StringTable.ReadString(33077), 0, enmState)

                        ' Create the new item and assign to ctlChildNode.Tag.
                        objItem.Caption = ModuleCodeElement.Name
                        objItem.ElementKind = ModuleCodeElement.Kind
                        objItem.Element = ModuleCodeElement
                        objItem.IsCodeElement = True
                        objItem.FullName = FormatCommand.BuildMethodSignature(objProject, objCodeElement)
                        objItem.TreeNode = Nothing
                        objItem.FileName = FormatCommand.GetProjectItemFileName(objProjectItem)
                        objItem.Mode = FormatCommand.AnchorMode.Member
                        objItem.SolutionLoading = True
                        ctlChildNode.Tag = (objItem)

                        ctlChildNode.ImageIndex = CInt(GetToolboxImage(StringTable.ReadString(38095)))
                        ctlChildNode.SelectedImageIndex = ctlChildNode.ImageIndex

                        objTVNode.Nodes.Add(ctlChildNode.Clone)
                        FormatCommand.ProcessMessages()

                        MyMembers = ModuleCodeElement.Members

                        ' Determine the amount of children
                        intCount = 1
                        For Each member In MyMembers
                            Select Case member.Kind
                                Case vsCMElement.vsCMElementClass, vsCMElement.vsCMElementFunction, vsCMElement.vsCMElementProperty
                                    If Not member.StartPoint Is Nothing Then
                                        strDisplay = String.Format(StringTable.ReadString(38047), member.Kind.ToString, member.FullName, member.StartPoint.Line)
                                        intCount += 1
                                        Me.AddMembersToTV(ctlChildNode, objProjectItem, member)
                                    End If
                            End Select
                        Next member

                    ElseIf objElementKind = vsCMElement.vsCMElementFunction Then
                        Dim parameterList As String = ""
                        Dim parameter As CodeParameter
                        Dim FunctionCodeElement As CodeFunction

                        'Get the parameters of a function to display in the treenode
                        FunctionCodeElement = CType(objCodeElement, CodeFunction)
                        ' Builds the parameter text from each parameter's name, a separator and
                        ' the type's AsString, with a second separator between parameters and none
                        ' before the first; a function without parameters gets an empty list.
                        For Each parameter In FunctionCodeElement.Parameters
                            If parameterList = "" Then
                                parameterList = parameter.Name & StringTable.ReadString(38108) & parameter.Type.AsString
                            Else
                                parameterList = parameterList & StringTable.ReadString(38117) & parameter.Name & StringTable.ReadString(38108) & parameter.Type.AsString
                            End If
                        Next parameter
                        ' The display text wraps parameterList in two string-table pieces after
                        ' the name, and the same list is kept in Signature.
                        ctlChildNode = m_trwSolution.AddCheckableNode(tnParentNode.Nodes, FunctionCodeElement.Name & StringTable.ReadString(38122) & parameterList & StringTable.ReadString(33077), 0, enmState)

                        ' Create the new item and assign to ctlChildNode.Tag.
                        objItem.Caption = FunctionCodeElement.Name
                        objItem.ElementKind = FunctionCodeElement.Kind
                        objItem.Signature = parameterList
                        objItem.Element = FunctionCodeElement
                        objItem.IsCodeElement = True
                        objItem.FullName = FormatCommand.BuildMethodSignature(objProject, objCodeElement)
                        objItem.TreeNode = Nothing
                        objItem.FileName = FormatCommand.GetProjectItemFileName(objProjectItem)
                        objItem.Mode = FormatCommand.AnchorMode.Member
                        objItem.SolutionLoading = True
                        FormatCommand.ProcessMessages()
                        ctlChildNode.Tag = (objItem)

                        ctlChildNode.ImageIndex = CInt(GetToolboxImage(StringTable.ReadString(38127)))
                        ctlChildNode.SelectedImageIndex = ctlChildNode.ImageIndex

                        objTVNode.Nodes.Add(ctlChildNode.Clone)

                    ElseIf objElementKind = vsCMElement.vsCMElementProperty Then
                        Dim PropertyCodeElement As CodeProperty
                        Dim parameterList As String

                        PropertyCodeElement = CType(objCodeElement, CodeProperty)
                        ' Properties get an empty parameter list, so their text has the same shape
                        ' as a parameterless function's.
                        parameterList = ""

                        ctlChildNode = m_trwSolution.AddCheckableNode(tnParentNode.Nodes, PropertyCodeElement.Name & StringTable.ReadString(38122) & parameterList & StringTable.ReadString(33077), 0, enmState)

                        ' Create the new item and assign to ctlChildNode.Tag.
                        objItem.Caption = PropertyCodeElement.Name
                        objItem.ElementKind = PropertyCodeElement.Kind
                        objItem.Element = PropertyCodeElement
                        objItem.IsCodeElement = True
                        objItem.FullName = FormatCommand.BuildMethodSignature(objProject, objCodeElement)
                        objItem.TreeNode = Nothing
                        objItem.FileName = FormatCommand.GetProjectItemFileName(objProjectItem)
                        objItem.Mode = FormatCommand.AnchorMode.Member
                        objItem.SolutionLoading = True

                        ctlChildNode.Tag = (objItem)
                        FormatCommand.ProcessMessages()
                        ctlChildNode.ImageIndex = CInt(GetToolboxImage(StringTable.ReadString(38140)))
                        ctlChildNode.SelectedImageIndex = ctlChildNode.ImageIndex

                        objTVNode.Nodes.Add(ctlChildNode.Clone)
                    End If
                End If
            End If
        Catch ex As System.Exception
            FormatCommand.LogError(ex, strDisplay)
        End Try
    End Sub

    ''' <summary>
    ''' Handles the enumerator's Changed event once per solution element and hands the created node
    ''' back through newNode. Every node gets a ControlProperties tag whose ElementGroup feeds
    ''' NodeComparer's sort key. The group is 1 for the solution, projects and the three folder-like
    ''' item kinds, and 0 for other elements whose lowered name matches the entry
    ''' RemoveExcludedNodes drops. Everything else gets 2.
    ''' </summary>
    Private Sub m_SolutionHierarchy_NodeAdded(parentNode As TreeNode, ByRef newNode As TreeNode, element As Object, ElementName As String, canonicalName As String, ByRef closeIconIndex As Integer) Handles m_SolutionHierarchy.Changed
        Dim objItem As New FormatCommand.ControlProperties
        Dim objSolution As EnvDTE.Solution
        Dim objSolutionClass As EnvDTE.SolutionClass
        Dim strExtension As String
        Dim strImageKey As String
        Dim objProject As EnvDTE.Project
        Dim strPathName As String
        Dim objProjectItem As EnvDTE.ProjectItem
        ' The first node raised becomes the single root, and every later node goes under the node
        ' passed in. newNode returns the new node to the enumerator.
        If m_trwSolution.Nodes.Count = 0 Then
            newNode = m_trwSolution.Nodes.Add(ElementName)
        Else
            newNode = parentNode.Nodes.Add(ElementName)
        End If

        ' closeIconIndex stays -1 unless a project image is found below.
        closeIconIndex = -1
        'Setup the object tag in both the node and the object
        objItem.Caption = ElementName
        objItem.IsServerItem = False

        'Setup the element type and icon
        If TypeOf element Is Solution Then
            objSolution = CType(element, Solution)
            objItem.Element = objSolution
            objItem.ElementGroup = 1
        ElseIf TypeOf element Is SolutionClass Then
            objSolutionClass = CType(element, SolutionClass)
            objItem.Element = objSolutionClass
            objItem.ElementGroup = 1
        ElseIf TypeOf element Is Project Then
            objProject = CType(element, Project)
            objItem.Element = objProject
            objItem.ElementGroup = 1
            objItem.FullName = FormatCommand.GetProjectUniqueName(objProject)
            strPathName = objProject.FileName
            ' The project file's lowered extension, with one string-table entry removed, selects
            ' the icon. Only two extension values are looked up, and closeIconIndex changes only
            ' when the built image key is already in the list.
            strExtension = Path.GetExtension(strPathName).ToLower.Replace(StringTable.ReadString(1239), "")

            strImageKey = String.Format(StringTable.ReadString(38157), strExtension, StringTable.ReadString(38172))
            Select Case strExtension
                Case StringTable.ReadString(38185)
                    If _objImageList.Images.ContainsKey(strImageKey) Then
                        closeIconIndex = _objImageList.Images.IndexOfKey(strImageKey)
                    End If
                Case StringTable.ReadString(38198)
                    If _objImageList.Images.ContainsKey(strImageKey) Then
                        closeIconIndex = _objImageList.Images.IndexOfKey(strImageKey)
                    End If
                Case Else
                    closeIconIndex = -1
            End Select
        ElseIf TypeOf element Is ProjectItem Then
            objProjectItem = CType(element, ProjectItem)
            objItem.Element = objProjectItem

            If FormatCommand.GetItemKind(objProjectItem) = StringTable.ReadString(12999) _
                Or FormatCommand.GetItemKind(objProjectItem) = StringTable.ReadString(13076) _
                Or FormatCommand.GetItemKind(objProjectItem) = StringTable.ReadString(13153) Then
                objItem.ElementGroup = 1
            Else
                objItem.ElementGroup = 2
            End If

            ' BuildItemKey's result is the FullName that FindNodeByName matches, which
            ' AddMembersToTV uses to find a file's copy-tree node.
            objItem.FullName = FormatCommand.BuildItemKey(objProjectItem)

            'Add a placeholder node below the item in the solution tree,
            'we just don't populate this hidden node, to increase speed of loading
            If TypeOf objProjectItem Is EnvDTE.ProjectItem Then
                Dim placeholderNode As TreeNode
                Dim placeholderTag As FormatCommand.ControlProperties
                placeholderNode = newNode.Nodes.Add(StringTable.ReadString(10914))
                placeholderTag = New FormatCommand.ControlProperties
                placeholderTag.Caption = StringTable.ReadString(38211)
                placeholderTag.ElementKind = EnvDTE.vsCMElement.vsCMElementOther
                placeholderTag.SolutionLoading = False
                placeholderTag.ElementGroup = 1
                placeholderTag.FullName = StringTable.ReadString(10914)
                placeholderNode.Tag = placeholderTag
            End If

            ' The counter is checked only on project items, so when a multiple of 100 falls on a
            ' solution or project node no update happens until the next multiple.
            If intNodeCount Mod 100 = 0 Then
                'Only report progress every 100 nodes that pass through this subroutine (approximately)
                _frmProgress.SetStatusText(String.Format(FormatCommand.Messages.GetTextByEnum(FormatCommand.SymbolKind.Status, StringTable.ReadString(38222)), objProjectItem.Name, objProjectItem.ContainingProject.Name))
            End If
        Else
            objItem.Element = element
            If ElementName.ToLower = StringTable.ReadString(37792) Then
                objItem.ElementGroup = 0
            Else
                objItem.ElementGroup = 2
            End If
        End If

        ' Every raised node advances the counter, including the root and projects.
        intNodeCount += 1

        newNode.Tag = (objItem)
    End Sub

    ''' <summary>
    ''' Depth-first, pre-order search from parent for the node whose tag element is this Solution
    ''' object by reference; the first match wins and Nothing means none. Every visited node needs a
    ''' ControlProperties tag.
    ''' </summary>
    Friend Function FindNodeBySolution(parent As TreeNode, objSolution As EnvDTE.Solution) As TreeNode
        Dim objItem As FormatCommand.ControlProperties
        Dim objTempNode As TreeNode
        Dim objNode As TreeNode = Nothing
        objItem = CType(parent.Tag, FormatCommand.ControlProperties)
        If objItem.Element Is objSolution Then
            Return parent
        End If
        For Each objNode In parent.Nodes
            objTempNode = FindNodeBySolution(objNode, objSolution)
            If objTempNode IsNot Nothing Then
                Return objTempNode
            End If
        Next
        Return Nothing
    End Function

    ''' <summary>
    ''' Same reference search as FindNodeBySolution, for a Project.
    ''' </summary>
    Friend Function FindNodeByProject(parent As TreeNode, objProject As EnvDTE.Project) As TreeNode
        Dim objItem As FormatCommand.ControlProperties
        Dim objTempNode As TreeNode
        Dim objNode As TreeNode = Nothing
        objItem = CType(parent.Tag, FormatCommand.ControlProperties)
        If objItem.Element Is objProject Then
            Return parent
        End If
        For Each objNode In parent.Nodes
            objTempNode = FindNodeByProject(objNode, objProject)
            If objTempNode IsNot Nothing Then
                Return objTempNode
            End If
        Next
        Return Nothing
    End Function

    ''' <summary>
    ''' The returned list holds all descendants in pre-order, but not parentNode itself.
    ''' </summary>
    Public Function GetAllNodes(parentNode As TreeNode) As List(Of TreeNode)
        Dim list As New List(Of TreeNode)
        CollectNodes(parentNode, list)
        Return list
    End Function

    ''' <summary>
    ''' Appends each child before its own descendants, which gives the pre-order that GetAllNodes
    ''' returns.
    ''' </summary>
    Friend Sub CollectNodes(parentNode As TreeNode, nodes As List(Of TreeNode))
        Dim tvNode As TreeNode
        For Each tvNode In parentNode.Nodes
            nodes.Add(tvNode)
            CollectNodes(tvNode, nodes)
        Next
    End Sub

    ''' <summary>
    ''' Same reference search as FindNodeBySolution, for a ProjectItem.
    ''' </summary>
    Friend Function FindNodeByProjectItem(parent As TreeNode, objProjectItem As EnvDTE.ProjectItem) As TreeNode
        Dim objItem As FormatCommand.ControlProperties
        Dim objTempNode As TreeNode
        Dim objNode As TreeNode = Nothing
        objItem = CType(parent.Tag, FormatCommand.ControlProperties)
        If objItem.Element Is objProjectItem Then
            Return parent
        End If
        For Each objNode In parent.Nodes
            objTempNode = FindNodeByProjectItem(objNode, objProjectItem)
            If objTempNode IsNot Nothing Then
                Return objTempNode
            End If
        Next
        Return Nothing
    End Function

    ''' <summary>
    ''' Matches on the FullName string in each tag rather than by reference, so it finds nodes in
    ''' the copy tree, whose clones are different node objects. A Nothing FullName finds nothing;
    ''' all placeholders share one FullName, so searching for it returns the first placeholder in
    ''' pre-order.
    ''' </summary>
    Friend Function FindNodeByName(parent As TreeNode, FullName As String) As TreeNode
        Dim objItem As FormatCommand.ControlProperties
        Dim objTempNode As TreeNode
        Dim objNode As TreeNode = Nothing
        objItem = CType(parent.Tag, FormatCommand.ControlProperties)
        If FullName Is Nothing Then
            Return Nothing
        End If
        If objItem.FullName = FullName Then
            Return parent
        End If
        For Each objNode In parent.Nodes
            objTempNode = FindNodeByName(objNode, FullName)
            If objTempNode IsNot Nothing Then
                Return objTempNode
            End If
        Next
        Return Nothing
    End Function

    ''' <summary>
    ''' Searches the solution tree from its root; an empty tree gives Nothing.
    ''' </summary>
    Friend Function FindProjectItemNode(objProjectItem As EnvDTE.ProjectItem) As TreeNode
        Dim objNode As TreeNode
        If SolutionView.Nodes.Count > 0 Then
            objNode = FindNodeByProjectItem(SolutionView.Nodes.Item(0), objProjectItem)
        Else
            objNode = Nothing
        End If
        Return objNode
    End Function

    ''' <summary>
    ''' Searches the solution tree from its root for the project; an empty tree gives Nothing.
    ''' </summary>
    Friend Function FindProjectNode(objProject As EnvDTE.Project) As TreeNode
        Dim objNode As TreeNode
        If SolutionView.Nodes.Count > 0 Then
            objNode = FindNodeByProject(SolutionView.Nodes.Item(0), objProject)
        Else
            objNode = Nothing
        End If
        Return objNode
    End Function

    ''' <summary>
    ''' The loader keeps a single root, so index 0 is the solution node; an empty tree gives
    ''' Nothing.
    ''' </summary>
    Friend Function GetRootNode() As TreeNode
        Dim objNode As TreeNode
        If SolutionView.Nodes.Count > 0 Then
            objNode = SolutionView.Nodes.Item(0)
        Else
            objNode = Nothing
        End If
        Return objNode
    End Function

#Region "IDisposable Implementation"

#Region "Private Members"
    ' Track whether Dispose has been called.
    Private _Disposed As Boolean = False
#End Region

#Region "Public Methods"
    ' Implement IDisposable.
    Public Sub Dispose() Implements IDisposable.Dispose
        ' Dispose2(True) clears both trees' nodes and drops the references; later calls do
        ' nothing.
        Dispose2(True)
        ' Take this object off the finalization queue.
        GC.SuppressFinalize(Me)
    End Sub

#End Region

#Region "Protected Methods"

    ''' <summary>
    ''' Guarded by _Disposed, so a second call does nothing. The copy tree is cleared only when the
    ''' solution tree was assigned.
    ''' </summary>
    Protected Overridable Sub Dispose2(disposing As Boolean)
        ' Check to see if Dispose has already been called.
        If Not Me._Disposed Then
            ' If disposing equals true, dispose managed resources.
            If disposing Then
                ' Dispose managed resources.
                If m_trwSolution IsNot Nothing Then
                    m_trwSolution.Nodes.Clear()
                    m_trwSolution = Nothing
                    m_tvView.Nodes.Clear()
                    m_tvView = Nothing
                End If
            End If
        End If
        _Disposed = True
    End Sub

#End Region

#End Region

    ''' <summary>
    ''' The sort key is one format string applied to the tag's ElementGroup and the node text,
    ''' compared with String.Compare, so siblings order by that combined text. Every sibling being
    ''' sorted must carry a ControlProperties tag.
    ''' </summary>
    Private Class NodeComparer
        Implements IComparer

        Public Function Compare(x As Object, y As Object) As Integer Implements IComparer.Compare

            Dim objItemTagX As FormatCommand.ControlProperties
            Dim objItemTagY As FormatCommand.ControlProperties
            Dim tnX As TreeNode = CType(x, TreeNode)
            Dim tnY As TreeNode = CType(y, TreeNode)
            objItemTagX = CType(tnX.Tag, FormatCommand.ControlProperties)
            objItemTagY = CType(tnY.Tag, FormatCommand.ControlProperties)

            Return String.Compare(String.Format(StringTable.ReadString(38157), objItemTagX.ElementGroup, tnX.Text), String.Format(StringTable.ReadString(38157), objItemTagY.ElementGroup, tnY.Text))
        End Function
    End Class

    Friend Enum NodeKind As Integer
        None = 0
        Active = 1
    End Enum

    ''' <summary>
    ''' Signature of ProgressChanged: LoadSolution passes intNodeCount as Counter and a status
    ''' message as Text.
    ''' </summary>
    Public Delegate Sub ProgressHandler(Counter As Integer, Text As String)

End Class
End Namespace
