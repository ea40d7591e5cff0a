' Builds page-wide overlay and watermark layers for a preview print document and ties document
' positions to nodes of the solution tree through named anchors. Option Compare Text makes every
' string comparison here case-insensitive, including the placeholder-node text checks. The two
' anchor methods find a project item's node, load its member nodes on demand and find a member
' node by name. They then store a new C1Anchor in that node's ControlProperties and copy the same
' info onto the matching CopyTree node. ClearNodeAnchors walks the tree to drop those anchors and
' selection flags, and RebuildProjectItemMembers refills the member list from bare line numbers.
Option Compare Text
Imports EnvDTE
Imports C1.C1Preview
Imports BelveNex.PrintPreview
Imports System.Drawing
Imports System.Windows.Forms

Namespace App
Partial Friend Class CodeElementPrinter : Implements System.IDisposable

#Region "Variables"
#End Region

#Region "Local Subs/Functions"
    ''' <summary>
    ''' Acts only when the document's Reserved flag is True. It builds a one-column, six-row table
    ''' inside a RenderArea and makes that area the page layout's Overlay, so it is drawn across the
    ''' pages using that layout. Any exception ends the method through the Catch, and the Finally
    ''' always resets the logger action begun here.
    ''' </summary>
    Private Sub AddReservedNotice(ByVal objDocument As S1PrintDocument)
        Dim strParam As String = ""
        Dim ra As New RenderArea()
        FormatCommand.Logger.BeginAction(StringTable.ReadString(1242), StringTable.ReadString(13456), "")

        Try

            If objDocument.Reserved = True Then

                Dim tbl As New RenderTable
                ' Each style is added as a child of the document's root style, so it inherits the
                ' document defaults and overrides only back colour, font and text colour.
                Dim stTitle As C1.C1Preview.Style =
                    (CType(objDocument, C1PrintDocument)).Style.Children.Add()
                Dim stProject As C1.C1Preview.Style =
                    (CType(objDocument, C1PrintDocument)).Style.Children.Add()
                Dim stFullname As C1.C1Preview.Style =
                    (CType(objDocument, C1PrintDocument)).Style.Children.Add()

                stTitle.BackColor = Color.WhiteSmoke
                stTitle.Font = New Font(StringTable.ReadString(13507), 28)
                stTitle.TextColor = Color.Red

                stProject.BackColor = Color.WhiteSmoke
                stProject.Font = New Font(StringTable.ReadString(13520), 10)
                stProject.TextColor = Color.Red

                stFullname.BackColor = Color.WhiteSmoke
                stFullname.Font = New Font(StringTable.ReadString(13520), 8)
                stFullname.TextColor = Color.DarkSlateGray

                ' Position and widths come from string-table text, which is converted to the
                ' library's Unit type on assignment.
                tbl.Y = StringTable.ReadString(13531)
                tbl.Width = StringTable.ReadString(13570)

                tbl.Cells(0, 0).RenderObject =
                    New RenderText(FormatCommand.Messages.ResolveText(StringTable.ReadString(13579)), stTitle)
                tbl.Cells(1, 0).RenderObject =
                    New RenderText(FormatCommand.Messages.ResolveText(StringTable.ReadString(13588)), stFullname)
                ' Row 2 is an empty cell that gives a blank line between the title block and the
                ' rows below; rows 3 and 5 show the same text.
                tbl.Cells(2, 0).RenderObject = New RenderText("", stFullname)
                tbl.Cells(3, 0).RenderObject = New RenderText(StringTable.ReadString(13597), stFullname)
                tbl.Cells(4, 0).RenderObject =
                    New RenderText(FormatCommand.ReverseString(StringTable.ReadString(13602)), stProject)
                tbl.Cells(5, 0).RenderObject =
                    New RenderText(StringTable.ReadString(13597), stFullname)

                tbl.Cols(0).Width = StringTable.ReadString(13647)
                tbl.Style.FlowAlign = FlowAlignEnum.Center
                ' Zero padding and spacing keep the rows tight, so only the one-pixel dark-gray
                ' border frames the notice.
                tbl.Style.Padding.All = 0
                tbl.Style.Spacing.All = 0
                tbl.Style.TextAlignHorz = AlignHorzEnum.Center
                tbl.Style.Borders.All = New LineDef(New Unit(1, UnitTypeEnum.Pixel), Color.DarkGray)

                ra.Children.Add(tbl)

                ' Assigning Overlay replaces any overlay already set on this page layout.
                CType(objDocument, C1PrintDocument).PageLayout.Overlay = ra
            End If

        Catch ex As Exception

        Finally
            FormatCommand.Logger.Reset()
        End Try



    End Sub

    ''' <summary>
    ''' Sets a centred image as the page layout's Watermark. This happens only when the footer-text
    ''' option is enabled, its Title is not blank after trimming, and the output mode is not Cover.
    ''' Otherwise the document is left unchanged.
    ''' </summary>
    Private Sub AddWatermark(ByVal objDocument As S1PrintDocument)
        Dim strParam As String = ""

        Try
            FormatCommand.Logger.BeginAction(StringTable.ReadString(1242), StringTable.ReadString(13654), "")
            Dim ra As New RenderArea()
            Dim WaterImg As New RenderImage

            If FormatCommand.Options.FooterText.Enabled = True And
               (Trim(FormatCommand.Options.FooterText.Title) <> "") Then
                If FormatCommand.OutputMode <> FormatCommand.BorderStyle2.Cover Then
                    ra.Width = StringTable.ReadString(13685)
                    ra.Height = StringTable.ReadString(13685)
                    ' IndexOfName returns a negative value when no image of that name is in the
                    ' document dictionary yet. The Title is registered only on the first call, and
                    ' later calls reuse the stored image.
                    Dim index As Int32 = CType(objDocument, C1PrintDocument).Dictionary.IndexOfName(StringTable.ReadString(13694))
                    If index < 0 Then objDocument.AddImage(StringTable.ReadString(13694), FormatCommand.Options.FooterText.Title)
                    WaterImg.ImageName = StringTable.ReadString(13694)
                    WaterImg.Style.FlowAlign = FlowAlignEnum.Center
                    WaterImg.X = StringTable.ReadString(13713)
                    WaterImg.Y = StringTable.ReadString(13768)
                    ra.Children.Add(WaterImg)
                    CType(objDocument, C1PrintDocument).PageLayout.Watermark = ra
                End If
            End If

        Catch ex As Exception
            FormatCommand.LogError(ex, strParam)
        Finally
            FormatCommand.Logger.Reset()
        End Try
    End Sub

    ''' <summary>
    ''' Depth-first walk that clears IsSelected in each node's ControlProperties. The updated info
    ''' is written back to Tag only when SolutionView reports the node's check state as
    ''' Tier.Tertiary. Children are visited after their parent.
    ''' </summary>
    Private Sub ResetNodeState(ByVal objNode As TreeNode)
        Dim objChild As TreeNode
        Dim nodeState As Tier
        Dim objCtrl As FormatCommand.ControlProperties = objNode.Tag
        nodeState = _nodeLocator.SolutionView.GetNodeCheckState(objNode)
        objCtrl.IsSelected = False
        If nodeState = Tier.Tertiary Then
            objNode.Tag = objCtrl
        End If
        For Each objChild In objNode.Nodes
            ResetNodeState(objChild)
        Next
    End Sub

    ''' <summary>
    ''' Entry point for clearing anchors; an empty solution tree is left untouched. It clears the
    ''' root's StartAnchor, then hands the same root to the overload, which clears it again along
    ''' with its selection and then recurses.
    ''' </summary>
    Private Sub ClearNodeAnchors()
        If _nodeLocator.SolutionView.Nodes.Count <> 0 Then
            Dim Node As TreeNode = _nodeLocator.SolutionView.Nodes(0)
            'Get the Node's info
            Dim objNodeInfo As FormatCommand.ControlProperties = Node.Tag
            'Clear the node's anchor
            objNodeInfo.StartAnchor = Nothing
            'Store the node's info in the node
            Node.Tag = objNodeInfo
            ClearNodeAnchors(Node)

        End If
    End Sub
    ''' <summary>
    ''' Each recursive call has its own Try. An exception on one node is logged and stops only that
    ''' node's subtree, and the caller's loop continues with the next sibling. Every call begins and
    ''' resets its own logger action.
    ''' </summary>
    Private Sub ClearNodeAnchors(ByVal objNode As TreeNode)
        Dim strParam As String = ""
        Dim objCurNode As TreeNode
        Dim objNodeInfo As FormatCommand.ControlProperties

        Try
            FormatCommand.Logger.BeginAction(StringTable.ReadString(1242), StringTable.ReadString(13827), "")
            objNodeInfo = objNode.Tag
            'Clear the node's anchor and selection
            objNodeInfo.StartAnchor = Nothing
            objNodeInfo.IsSelected = False
            objNodeInfo.IsSelected = False
            'Store the node's info in the node
            objNode.Tag = objNodeInfo

            For Each objCurNode In objNode.Nodes
                ClearNodeAnchors(objCurNode)
            Next objCurNode

            ' Leaving here still runs the Finally, so the logger is reset on the normal path too.
            Exit Sub
        Catch ex As Exception

            FormatCommand.LogError(ex, strParam)

        Finally
            FormatCommand.Logger.Reset()

        End Try


    End Sub


#End Region


#Region "Private Subs"
    ''' <summary>
    ''' Replaces the member list with one placeholder function entry per line number, keyed by that
    ''' line. Each entry spans the start line to ten lines after it. For example, arguments 5 and 40
    ''' give entries covering 5–15 and 40–50. With no arguments, LBound is 0 and UBound is -1, so
    ''' the loop is skipped and the list stays empty.
    ''' </summary>
    Friend Sub RebuildProjectItemMembers(ByVal ParamArray ParamArr() As Integer)
        Dim l As Integer

        'clear the collection
        _projectItemMembers.Entries.Clear()

        For l = LBound(ParamArr) To UBound(ParamArr)
            Dim p_cso As New FormatCommand.CodeElementInfo
            p_cso.Name = ""
            p_cso.StartLine = ParamArr(l)
            p_cso.EndLine = ParamArr(l) + 10
            p_cso.ElementKind = vsCMElement.vsCMElementFunction
            p_cso.objCodeElement = Nothing
            p_cso.Signature = ""
            p_cso.FullName = ""
            _projectItemMembers.Entries.Add(ParamArr(l), p_cso)
        Next
    End Sub


    ''' <summary>
    ''' Passes all header and footer settings straight to the print document.
    ''' </summary>
    Private Sub ApplyHeaderFooter(ByVal headerText As String, ByVal footerText As String,
                                  ByVal columns As Integer, ByVal forceLandscape As Boolean,
                                  ByVal startNewPage As Boolean)


        _printDocument.SetPageHeaderFooter(headerText, footerText, columns, forceLandscape, startNewPage)
    End Sub

    ''' <summary>
    ''' Replaces _previewStyle with the document's style for the given font id; later rendering
    ''' reads that field.
    ''' </summary>
    Private Sub LoadFontStyle(ByVal styleId As BelveNex.PrintPreview.enFonts)
        _previewStyle = _printDocument.getStyle(styleId)
    End Sub

    ''' <summary>
    ''' Adds an anchor named strName to the given render object, so a jump to that name lands where
    ''' the object is rendered. The anchor is then recorded on the member's tree nodes. If the
    ''' project item or member is not found, a message naming strName is logged and no anchor is
    ''' created.
    ''' </summary>
    Private Sub AttachAnchorToNode(ByVal objItem As ProjectItem, ByVal strName As String,
                                   ByVal objRender As RenderObject)
        Dim strParam As String = ""

        Try
            FormatCommand.Logger.BeginAction(StringTable.ReadString(1242), StringTable.ReadString(13862), "")
            Dim objItemNode As TreeNode = Nothing
            Dim objNodeInfo As FormatCommand.ControlProperties = Nothing
            Dim bOpened As Boolean = False
            ' Static, so its value persists across calls to this method on the same instance.
            Static _initState As Integer = 1
            Dim objAnchor As C1Anchor = Nothing
            Dim objEmpty As RenderEmpty = Nothing
            Dim objNodes As TreeNodeCollection = _nodeLocator.SolutionView.Nodes
            Dim objMemberNode As TreeNode
            Dim objWindow As Window

            If objNodes.Count > 0 Then
                objItemNode = _nodeLocator.FindNodeByProjectItem(objNodes(0), objItem)
                If objItemNode IsNot Nothing Then
                    objNodeInfo = objItemNode.Tag
                    ' A first child with the placeholder text means the item's members were never
                    ' loaded. The placeholder is removed, the document window is opened if needed,
                    ' and the real member nodes are built. An item node with no children makes
                    ' FirstNode Nothing, and the resulting exception ends the method through the
                    ' Catch.
                    If objItemNode.FirstNode.Text = StringTable.ReadString(10914) Then
                        objItemNode.FirstNode.Remove()
                        If Not FormatCommand.IsDocumentOpen(objItem) Then objWindow = FormatCommand.OpenDocumentWindow(objItem, bOpened)
                        _nodeLocator.LoadProjectItemNodes(objItemNode, objItem)
                    End If
                    ' The member is searched by name from the tree root, not just under the item
                    ' node, so the first node with that name anywhere in the tree is used.
                    objMemberNode = _nodeLocator.FindNodeByName(objNodes(0), strName)
                    If objMemberNode IsNot Nothing Then
                        Dim objNewAnchor As New C1Anchor(strName)
                        objNodeInfo = objMemberNode.Tag
                        objRender.Anchors.Add(objNewAnchor)
                        objNodeInfo.StartAnchor = objNewAnchor
                        objNodeInfo.ItemPath = objMemberNode.FullPath
                        objMemberNode.Tag = objNodeInfo
                        ' The same info, including ItemPath taken from SolutionView's FullPath, is
                        ' copied to the CopyTree node of the same name. This keeps both trees
                        ' pointing at the same anchor.
                        Dim objCopyNode As TreeNode = _nodeLocator.FindNodeByName(_nodeLocator.CopyTree.Nodes(0), strName)
                        objCopyNode.Tag = objNodeInfo
                    Else
                        FormatCommand.Logger.AppendLog(String.Format(StringTable.ReadString(13917), strName))
                    End If
                Else
                    FormatCommand.Logger.AppendLog(String.Format(StringTable.ReadString(13917), strName))
                End If
            End If
        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' Uses the same lookup as AttachAnchorToNode, but places the anchor on a new empty render
    ''' object rather than on caller-supplied content.
    ''' </summary>
    Private Sub AttachAnchorToBody(ByVal objItem As ProjectItem, ByVal strName As String,
                                   ByVal objDoc As S1PrintDocument)
        Dim strParam As String = ""

        Try
            FormatCommand.Logger.BeginAction(StringTable.ReadString(1242), StringTable.ReadString(13862), "")
            Dim objItemNode As TreeNode = Nothing
            Dim objNodeInfo As FormatCommand.ControlProperties = Nothing
            Dim bOpened As Boolean = False
            Dim objAnchor As C1Anchor = Nothing
            Dim objEmpty As RenderEmpty = Nothing
            Dim objNodes As TreeNodeCollection = _nodeLocator.SolutionView.Nodes
            Dim objMemberNode As TreeNode
            Dim objWindow As Window

            If objNodes.Count > 0 Then
                objItemNode = _nodeLocator.FindNodeByProjectItem(objNodes(0), objItem)
                If objItemNode IsNot Nothing Then
                    objNodeInfo = objItemNode.Tag
                    If objItemNode.FirstNode.Text = StringTable.ReadString(10914) Then
                        objItemNode.FirstNode.Remove()
                        If Not FormatCommand.IsDocumentOpen(objItem) Then objWindow = FormatCommand.OpenDocumentWindow(objItem, bOpened)
                        _nodeLocator.LoadProjectItemNodes(objItemNode, objItem)
                    End If
                    objMemberNode = _nodeLocator.FindNodeByName(objNodes(0), strName)
                    If objMemberNode IsNot Nothing Then
                        objEmpty = New RenderEmpty()
                        objAnchor = New C1Anchor(strName)
                        objEmpty.Anchors.Add(objAnchor)
                        ' Inserting at index 0 puts the anchor before all existing body content.
                        ' Each later call inserts its own empty object ahead of the earlier ones.
                        CType(objDoc, C1PrintDocument).Body.Children.Insert(0, objEmpty)
                        objNodeInfo = objMemberNode.Tag
                        objNodeInfo.StartAnchor = objAnchor
                        objNodeInfo.ItemPath = objMemberNode.FullPath
                        objMemberNode.Tag = objNodeInfo
                        Dim objCopyNode As TreeNode = _nodeLocator.FindNodeByName(_nodeLocator.CopyTree.Nodes(0), strName)
                        objCopyNode.Tag = objNodeInfo
                    Else
                        FormatCommand.Logger.AppendLog(String.Format(StringTable.ReadString(13917), strName))
                    End If
                Else
                    FormatCommand.Logger.AppendLog(String.Format(StringTable.ReadString(13917), strName))
                End If
            End If
        Catch ex As Exception

        End Try
    End Sub

#End Region
End Class
End Namespace
