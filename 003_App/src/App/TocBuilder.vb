' Builds a table of contents and a bookmark outline for a print document from a tree of solution,
' project, item and code nodes whose Tag holds FormatCommand.ControlProperties. BuildToc is the
' entry point. It stores the document and tree in fields, places a start anchor at the head of the
' body, appends a RenderToc, and then hands the first root node to AddTocEntries. AddTocEntries
' walks the tree depth-first, handling each parent before its children. For each anchored node it
' adds a hyperlinked TOC line and an outline node, then stores that outline node in the node's
' properties so its children can attach beneath it. WriteIndentedNode and the two finders read the
' same ControlProperties tags, and WriteIndentedNode writes into the document that BuildToc
' stored.
Imports EnvDTE
Imports BelveNex.PrintPreview

Namespace App
Friend Class TocBuilder

#Region "Const/Variables/Events/Propertys"
    Private Const cTwipsPerHalfInch As Double = 720
    ''' <summary>
    ''' Read once when the instance is created, and passed as the first argument of
    ''' Logger.BeginAction by both AddTocEntries and BuildToc.
    ''' </summary>
    Private _Rpt As String = StringTable.ReadString(27696)
    ''' <summary>
    ''' Target document, assigned only in BuildToc. WriteIndentedNode also writes into it, so
    ''' BuildToc must run before WriteIndentedNode is called.
    ''' </summary>
    Private _docPrint As BelveNex.PrintPreview.S1PrintDocument
    ''' <summary>
    ''' Created anew on each BuildToc call and appended to the document body. AddTocEntries adds
    ''' every TOC line to it, so it must exist before the walk starts.
    ''' </summary>
    Private _rendertoc As C1.C1Preview.RenderToc
    Private _tvView As TreeView
    Private _tvOutline As System.Windows.Forms.TreeView
    ''' <summary>
    ''' Start-of-document anchor created in BuildToc. The Solution branch of AddTocEntries links an
    ''' outline child to it by name, so BuildToc must set it first.
    ''' </summary>
    Private _C1Anchor As C1.C1Preview.C1Anchor = Nothing

#End Region

#Region "Methods"
    ''' <summary>
    ''' Handles one tree node, then recurses into its children in order, so a parent's outline node
    ''' is stored before its children read it. TOC entries are nested at node.Level + 1: the root
    ''' (Level 0) gets level 1 and a grandchild gets level 3. isChecked is passed down unchanged.
    ''' </summary>
    Private Sub AddTocEntries(ByVal multiDocument As S1MultiDocument, ByVal node As TreeNode,
                                              ByVal isChecked As Boolean, ByVal includeProperties As Boolean, ByVal includeFunctions As Boolean)
        Const cFncNm As String = ""
        Try
            FormatCommand.Logger.BeginAction(_Rpt, StringTable.ReadString(38840), "")
            Dim displayName As New Text.StringBuilder, i As Integer = 1
            Dim sCurItmId As String = "", curElement As EnvDTE.CodeElement = Nothing
            Dim ciParent As TreeNode = Nothing
            Dim parentOutlineNode As C1.C1Preview.OutlineNode = Nothing
            Dim parentProperties As FormatCommand.ControlProperties = Nothing
            Dim nodeProperties As FormatCommand.ControlProperties = CType(node.Tag, FormatCommand.ControlProperties)

            ' The bookmark parent comes from the tree parent's OutlineEntry. The root has no
            ' parent, so parentOutlineNode stays Nothing, and only the Solution branch works there.
            ciParent = node.Parent
            If ciParent IsNot Nothing Then
                parentProperties = CType(ciParent.Tag, FormatCommand.ControlProperties)
                parentOutlineNode = parentProperties.Node
            End If
            ' A node without its own anchor borrows one. FindNodeWithAnchor searches the node's
            ' subtree depth-first, and the first descendant that has an anchor supplies it, so the
            ' entry links to that descendant's position.
            If nodeProperties.Anchor Is Nothing Then
                Dim anchoredNode As TreeNode = FindNodeWithAnchor(node)
                If anchoredNode IsNot Nothing Then
                    Dim anchorProperties As FormatCommand.ControlProperties = CType(anchoredNode.Tag, FormatCommand.ControlProperties)
                    nodeProperties.Anchor = anchorProperties.Anchor
                End If
            End If
            ' Nodes that still have no anchor only get a log line with their full path. No entry
            ' is made, but their children are still visited below.
            If nodeProperties.Anchor Is Nothing Then
                FormatCommand.Logger.AppendLog(String.Format(StringTable.ReadString(38861), node.FullPath))
            Else
                With _docPrint
                    displayName.Append(nodeProperties.Caption)
                    ' Items of the kind read from string 12999 get an entry only when they have at
                    ' least one child. This branch catches that kind first, so the later
                    ' multi-kind branch only ever sees the other three kinds.
                    If TypeOf nodeProperties.Element Is EnvDTE.ProjectItem AndAlso FormatCommand.GetItemKind(CType(nodeProperties.Element, ProjectItem)) = StringTable.ReadString(12999) Then
                        If node.FirstNode IsNot Nothing AndAlso nodeProperties.Anchor IsNot Nothing Then
                            _rendertoc.AddItem(displayName.ToString(),
                                     New C1.C1Preview.C1Hyperlink(New C1.C1Preview.C1LinkTargetAnchor(nodeProperties.Anchor.Name)), node.Level + 1)
                            ' Children.Add returns the index of the new node. That index is used
                            ' to fetch the stored node back and record it as the outline parent
                            ' for this tree node's children.
                            Dim ci As Int32 = parentOutlineNode.Children.Add(New C1.C1Preview.OutlineNode(displayName.ToString(), New C1.C1Preview.C1LinkTargetAnchor(nodeProperties.Anchor.Name)))
                            nodeProperties.Node = parentOutlineNode.Children(ci)
                            node.Tag = nodeProperties
                        End If
                    ElseIf TypeOf nodeProperties.Element Is EnvDTE.Solution Or TypeOf nodeProperties.Element Is EnvDTE.SolutionClass Then
                        _rendertoc.AddItem(displayName.ToString(),
                                  New C1.C1Preview.C1Hyperlink(New C1.C1Preview.C1LinkTargetAnchor(nodeProperties.Anchor.Name)), node.Level + 1)

                        Dim solutionOutlineNode As New C1.C1Preview.OutlineNode(displayName.ToString(), New C1.C1Preview.C1LinkTargetAnchor(nodeProperties.Anchor.Name))
                        nodeProperties.Node = multiDocument.Outlines(multiDocument.Outlines.Add(solutionOutlineNode))
                        node.Tag = nodeProperties
                        ' The first child of the solution entry links back to the start anchor
                        ' that BuildToc placed at the head of the body, and it is captioned with
                        ' that anchor's own name.
                        solutionOutlineNode.Children.Add(New C1.C1Preview.OutlineNode(Me._C1Anchor.Name, New C1.C1Preview.C1LinkTargetAnchor(Me._C1Anchor.Name)))
                        ' When a total anchor exists, a second child links to it. Its caption is
                        ' the display name inserted into the format text for
                        ' SymbolKind.TotalQuantity.
                        If Not nodeProperties.TotalAnchor Is Nothing Then
                            Dim totalFormat As String = FormatCommand.Messages.GetTextByEnum(FormatCommand.SymbolKind.TotalQuantity, StringTable.ReadString(38910))
                            solutionOutlineNode.Children.Add(New C1.C1Preview.OutlineNode(String.Format(totalFormat, displayName.ToString()),
                                                                              New C1.C1Preview.C1LinkTargetAnchor(nodeProperties.TotalAnchor.Name)))
                        End If
                    ElseIf TypeOf nodeProperties.Element Is EnvDTE.Project Then
                        _rendertoc.AddItem(displayName.ToString(),
                                                           New C1.C1Preview.C1Hyperlink(New C1.C1Preview.C1LinkTargetAnchor(nodeProperties.Anchor.Name)), node.Level + 1)
                        Dim ci As Int32 = parentOutlineNode.Children.Add(New C1.C1Preview.OutlineNode(displayName.ToString(), New C1.C1Preview.C1LinkTargetAnchor(nodeProperties.Anchor.Name)))
                        nodeProperties.Node = parentOutlineNode.Children(ci)
                        node.Tag = nodeProperties

                        If Not nodeProperties.TotalAnchor Is Nothing Then
                            Dim totalFormat As String = FormatCommand.Messages.GetTextByEnum(FormatCommand.SymbolKind.TotalQuantity, StringTable.ReadString(38910))
                            parentOutlineNode.Children.Add(New C1.C1Preview.OutlineNode(String.Format(totalFormat, displayName.ToString()),
                                                                          New C1.C1Preview.C1LinkTargetAnchor(nodeProperties.TotalAnchor.Name)))
                        End If
                    ElseIf TypeOf nodeProperties.Element Is EnvDTE.ProjectItem AndAlso (FormatCommand.GetItemKind(CType(nodeProperties.Element, ProjectItem)) = StringTable.ReadString(12999) _
                        Or FormatCommand.GetItemKind(CType(nodeProperties.Element, ProjectItem)) = StringTable.ReadString(13153) Or FormatCommand.GetItemKind(CType(nodeProperties.Element, ProjectItem)) = StringTable.ReadString(38923) _
                        Or FormatCommand.GetItemKind(CType(nodeProperties.Element, ProjectItem)) = StringTable.ReadString(13076)) Then
                        If node.FirstNode IsNot Nothing Then
                            If Not nodeProperties.Anchor Is Nothing Then
                                _rendertoc.AddItem(displayName.ToString(),
                                                                                    New C1.C1Preview.C1Hyperlink(New C1.C1Preview.C1LinkTargetAnchor(nodeProperties.Anchor.Name)), node.Level + 1)
                                Dim ci As Int32 = parentOutlineNode.Children.Add(New C1.C1Preview.OutlineNode(displayName.ToString(), New C1.C1Preview.C1LinkTargetAnchor(nodeProperties.Anchor.Name)))
                                nodeProperties.Node = parentOutlineNode.Children(ci)
                                node.Tag = nodeProperties
                            End If
                        End If
                    ElseIf TypeOf nodeProperties.Element Is EnvDTE.ProjectItem Then
                        _rendertoc.AddItem(displayName.ToString(),
                                                          New C1.C1Preview.C1Hyperlink(New C1.C1Preview.C1LinkTargetAnchor(nodeProperties.Anchor.Name)), node.Level + 1)
                        Dim ci As Int32 = parentOutlineNode.Children.Add(New C1.C1Preview.OutlineNode(displayName.ToString(), New C1.C1Preview.C1LinkTargetAnchor(nodeProperties.Anchor.Name)))
                        nodeProperties.Node = parentOutlineNode.Children(ci)
                        node.Tag = nodeProperties

                        If Not nodeProperties.TotalAnchor Is Nothing Then
                            Dim totalFormat As String = FormatCommand.Messages.GetTextByEnum(FormatCommand.SymbolKind.TotalQuantity, StringTable.ReadString(38910))
                            parentOutlineNode.Children.Add(New C1.C1Preview.OutlineNode(String.Format(totalFormat, displayName.ToString()),
                                                                          New C1.C1Preview.C1LinkTargetAnchor(nodeProperties.TotalAnchor.Name)))
                        End If


                    ElseIf TypeOf nodeProperties.Element Is EnvDTE.CodeFunction Or TypeOf nodeProperties.Element Is EnvDTE.CodeProperty Then
                        ' And binds tighter than Or. Properties are listed only when includeProperties is
                        ' set, and functions only when includeFunctions is set. Without an entry,
                        ' OutlineEntry is left as it was, and children use that value as their
                        ' parent.
                        If includeProperties And TypeOf nodeProperties.Element Is EnvDTE.CodeProperty Or includeFunctions And TypeOf nodeProperties.Element Is EnvDTE.CodeFunction Then
                            Dim ci As Int32 = parentOutlineNode.Children.Add(New C1.C1Preview.OutlineNode(displayName.ToString(), New C1.C1Preview.C1LinkTargetAnchor(nodeProperties.Anchor.Name)))
                            nodeProperties.Node = parentOutlineNode.Children(ci)
                            _rendertoc.AddItem(displayName.ToString(),
                                    New C1.C1Preview.C1Hyperlink(New C1.C1Preview.C1LinkTargetAnchor(nodeProperties.Anchor.Name)), node.Level + 1)
                            node.Tag = nodeProperties
                        End If
                    Else
                        Dim ci As Int32 = parentOutlineNode.Children.Add(New C1.C1Preview.OutlineNode(displayName.ToString(), New C1.C1Preview.C1LinkTargetAnchor(nodeProperties.Anchor.Name)))
                        nodeProperties.Node = parentOutlineNode.Children(ci)
                        _rendertoc.AddItem(displayName.ToString(),
                                                  New C1.C1Preview.C1Hyperlink(New C1.C1Preview.C1LinkTargetAnchor(nodeProperties.Anchor.Name)), node.Level + 1)
                        node.Tag = nodeProperties

                    End If
                End With
            End If

            ' Recursion runs even for a node that got no entry, so its descendants can still be
            ' listed.
            For Each tv As TreeNode In node.Nodes
                AddTocEntries(multiDocument, tv, isChecked, includeProperties, includeFunctions)
            Next
        Catch ex As Exception
            ' An exception is logged and ends the walk of this node's subtree only. The calling
            ' loop then goes on with the next sibling.
            FormatCommand.LogError(ex, cFncNm)
        End Try
    End Sub


    ''' <summary>
    ''' Depth-first preorder search for the first node whose ControlProperties.ItemPath equals the
    ''' given path. It tests the node itself before its children and returns Nothing when no node
    ''' matches.
    ''' </summary>
    Private Function _FindNode(ByVal RootNode As TreeNode, ByVal _strPath As String) As TreeNode
        Dim CurParentNode As FormatCommand.ControlProperties = CType(RootNode.Tag, FormatCommand.ControlProperties)
        If CurParentNode.ItemPath = _strPath Then
            Return RootNode
        Else
            Dim resultNode As TreeNode

            For Each CurNode As TreeNode In RootNode.Nodes
                resultNode = _FindNode(CurNode, _strPath)
                If Not resultNode Is Nothing Then
                    Return resultNode
                End If
            Next
            Return Nothing
        End If
    End Function
    ''' <summary>
    ''' Appends one text line per node to the document body, in preorder. Each line is formatted
    ''' from table string 37345 with an indent of three spaces per level, the node text and the
    ''' properties' Suffix. At Level 2 the indent is 6 spaces, and children are written at Level +
    ''' 1.
    ''' </summary>
    Friend Sub WriteIndentedNode(ByVal node As TreeNode, ByVal Level As Integer)
        Dim nodeProperties As FormatCommand.ControlProperties = CType(node.Tag, FormatCommand.ControlProperties)
        Dim rtd As New C1.C1Preview.RenderText(String.Format(StringTable.ReadString(37345), New String(" "c, Level * 3), node.Text, nodeProperties.Suffix))
        _docPrint.Body.Children.Add(rtd)
        If node.Nodes.Count > 0 Then
            Level += 1
            For Each childNode As TreeNode In node.Nodes
                WriteIndentedNode(childNode, Level)
            Next
        End If
        Level -= 1
    End Sub
    ''' <summary>
    ''' Sets the shared fields and prepares the document, then starts the walk. Only the first root
    ''' node, Nodes(0), is passed to AddTocEntries, so any further roots are not visited.
    ''' </summary>
    Friend Sub BuildToc(ByVal multiDocument As S1MultiDocument, ByVal document As S1PrintDocument, ByVal sourceTree As TreeView,
                              ByVal frmPreview As PreviewForm,
                              ByVal includeFunctions As Boolean, ByVal includeProperties As Boolean)
        Const cFncNm As String = ""
        Try
            FormatCommand.Logger.BeginAction(_Rpt, StringTable.ReadString(3836), "")
            Dim _strTxt As String = "", _nodeParentOutline As New C1.C1Preview.OutlineNode()
            _tvView = sourceTree
            _docPrint = document
            Dim reBegin As New C1.C1Preview.RenderEmpty()
            ' The same resolved text names the start anchor and also fills the page header format
            ' below.
            _C1Anchor = New C1.C1Preview.C1Anchor(FormatCommand.Messages.ResolveText(StringTable.ReadString(35268)))

            reBegin.Anchors.Add(_C1Anchor)
            With _docPrint
                ' Inserting at index 0 puts the empty anchor carrier before all existing body
                ' content, so links to the start anchor reach the top of the document.
                .Body.Children.Insert(0, reBegin)
                .SetPageHeaderFooter(String.Format(StringTable.ReadString(39000),
                    FormatCommand.Messages.ResolveText(StringTable.ReadString(35268))), FormatCommand.BuildHeader(), 0, False, True)
                ' With an empty tree, the document still gets the start anchor and the header, but
                ' no TOC object is created or added.
                If _tvView.Nodes.Count > 0 Then
                    Dim rootNode As TreeNode = _tvView.Nodes(0)
                    .DefaultUnit = C1.C1Preview.UnitTypeEnum.Twip
                    .ResolvedUnit = C1.C1Preview.UnitTypeEnum.Twip
                    Dim tocStyle As C1.C1Preview.Style = .getStyle(BelveNex.PrintPreview.enFonts.foArialB10)
                    _rendertoc = New C1.C1Preview.RenderToc()
                    ' Setting both Parent and AmbientParent makes the TOC take its look from the
                    ' document style returned for foArialB10.
                    _rendertoc.Style.Parent = tocStyle
                    _rendertoc.Style.AmbientParent = tocStyle
                    ' Level spacing comes from a table string converted to a Unit by CType. A
                    ' string that does not convert throws, and the handler below logs it.
                    _rendertoc.LevelSpacing = CType(StringTable.ReadString(39011), C1.C1Preview.Unit)
                    ' The TOC is appended after the existing body content, so it follows whatever
                    ' the document already holds.
                    .Body.Children.Add(_rendertoc)
                    ' rootNode.Checked seeds the isChecked value passed through the whole walk.
                    AddTocEntries(multiDocument, rootNode, rootNode.Checked, includeProperties, includeFunctions)
                End If
            End With
        Catch ex As Exception
            FormatCommand.LogError(ex, cFncNm)

        End Try
    End Sub
    ''' <summary>
    ''' Depth-first preorder search that returns the first node, starting with RootNode itself,
    ''' whose properties hold an anchor, or Nothing when the subtree has none. AddTocEntries calls
    ''' it only for nodes without their own anchor, so there the match is always a descendant.
    ''' </summary>
    Friend Function FindNodeWithAnchor(ByVal RootNode As TreeNode) As TreeNode
        Dim CurParentNode As FormatCommand.ControlProperties = CType(RootNode.Tag, FormatCommand.ControlProperties)
        Dim ca As C1.C1Preview.C1Anchor = CurParentNode.Anchor
        If Not ca Is Nothing Then
            Return RootNode
        Else
            Dim resultNode As TreeNode
            For Each curNode As TreeNode In RootNode.Nodes
                resultNode = FindNodeWithAnchor(curNode)
                If resultNode IsNot Nothing Then
                    Return resultNode
                End If
            Next
            Return Nothing
        End If
    End Function

#End Region


End Class
End Namespace
