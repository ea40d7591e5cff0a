' Places navigation anchors for a solution, its projects and its project items at the start of a
' C1 print document, and records each anchor on the matching tree node. Each Add*Anchor method
' finds the node through _nodeLocator, then inserts a new C1Anchor into the document body at index
' 0, wrapped in an empty render object. It then writes the anchor and the node's full path into
' the node's ControlProperties tag and copies that tag to the matching node in CopyTree. The
' WriteLog overloads send progress text to Logger, and the logger's Completed event triggers
' RequestCancel.
Imports BelveNex.PrintPreview
Imports C1.C1Preview

Namespace App


Partial Friend Class CodeElementPrinter
    Implements IDisposable

#Region " ----- CCStyleIComparer ----------------------------------------------------------------------------- "
    ''' <summary>
    ''' Adds an anchor for one project item, named by BuildItemKey, unless the item's node already
    ''' holds one.
    ''' </summary>
    Private Sub AddProjectItemAnchor(ByVal document As S1PrintDocument, ByVal projitem As EnvDTE.ProjectItem)
        Dim Strtmp As String = ""

        Try
            FormatCommand.Logger.BeginAction(StringTable.ReadString(1242), StringTable.ReadString(13970), "")

            Dim node As TreeNode = Nothing

            Dim ProjName As String = FormatCommand.BuildItemKey(projitem)
            Dim nodeInfo As FormatCommand.ControlProperties
            Dim anch As C1Anchor = Nothing
            Dim rndEmpty As RenderEmpty = Nothing

            ' The search starts at the first root of SolutionView. If no node matches, nothing is
            ' added to the document and a log line names the item.
            node = _nodeLocator.FindNodeByProjectItem(_nodeLocator.SolutionView.Nodes(0), projitem)
            If Not node Is Nothing Then
                nodeInfo = CType(node.Tag, FormatCommand.ControlProperties)
                ' This check keeps a second call for the same item from adding a duplicate anchor;
                ' the project and solution methods have no such check.
                If nodeInfo.StartAnchor Is Nothing Then

                    '--- 创建一个目录
                    rndEmpty = New RenderEmpty
                    anch = New C1Anchor(ProjName)
                    rndEmpty.Anchors.Add(anch)

                    '--- 插入到前面位置
                    document.Body.Children.Insert(0, rndEmpty)
                    ' node.Tag is written back after the fields change, so the stored record holds
                    ' the new anchor and path however ControlProperties is defined.
                    nodeInfo.StartAnchor = anch
                    nodeInfo.ItemPath = node.FullPath
                    node.Tag = nodeInfo

                    '--- 修改标签 Tree1
                    Dim copyNode As TreeNode = _nodeLocator.FindNodeByProjectItem(_nodeLocator.CopyTree.Nodes(0), projitem)
                    ' The node found the same way in CopyTree gets the same record, so both trees
                    ' point at the same anchor.
                    copyNode.Tag = nodeInfo     ' Tree1
                End If

            Else
                FormatCommand.Logger.AppendLog(String.Format(StringTable.ReadString(14031), ProjName))
            End If

        Catch exc As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Adds an anchor for a project on every call that finds its node. The anchor is named by
    ''' GetProjectKey, while the log line on failure uses GetProjectUniqueName.
    ''' </summary>
    Private Sub AddProjectAnchor(ByVal document As S1PrintDocument, ByVal cprj As EnvDTE.Project)
        Dim Strtmp As String = ""

        Try
            FormatCommand.Logger.BeginAction(StringTable.ReadString(1242), StringTable.ReadString(14098), "")

            Dim node As TreeNode = Nothing

            Dim ProjName As String = FormatCommand.GetProjectUniqueName(cprj)
            Dim nodeInfo As FormatCommand.ControlProperties
            Dim anch As C1Anchor = Nothing

            Dim rndEmpty As RenderEmpty = Nothing

            node = _nodeLocator.FindNodeByProject(_nodeLocator.SolutionView.Nodes(0), cprj)
            If Not node Is Nothing Then

                '--- 创建一个目录
                rndEmpty = New RenderEmpty
                ' Because of the insert at index 0, order matters: if the body holds [item anchor,
                ' content] and this runs, it becomes [project anchor, item anchor, content].
                anch = New C1Anchor(FormatCommand.GetProjectKey(cprj))
                rndEmpty.Anchors.Add(anch)

                '--- 插入到前面位置
                document.Body.Children.Insert(0, rndEmpty)
                nodeInfo = CType(node.Tag, FormatCommand.ControlProperties)
                nodeInfo.StartAnchor = anch
                nodeInfo.ItemPath = node.FullPath
                node.Tag = nodeInfo

                '--- 修改标签 Tree1
                Dim copyNode As TreeNode = _nodeLocator.FindNodeByProject(_nodeLocator.CopyTree.Nodes(0), cprj)
                copyNode.Tag = nodeInfo         ' Tree1
            Else
                FormatCommand.Logger.AppendLog(String.Format(StringTable.ReadString(14151), ProjName))
            End If

        Catch exc As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Adds the solution anchor, named by GetSolutionKey, at the front of the body. If this runs
    ''' after the project anchors, it ends up first.
    ''' </summary>
    Private Sub AddSolutionAnchor(ByVal document As S1PrintDocument, ByVal CSolution As EnvDTE.Solution)
        Dim Strtmp As String = ""

        Try
            FormatCommand.Logger.BeginAction(StringTable.ReadString(1242), StringTable.ReadString(14210), "")

            Dim anch As C1Anchor = Nothing
            Dim node As TreeNode = Nothing
            Dim rndEmpty As RenderEmpty = Nothing
            Dim ItemName As String = FormatCommand.GetSolutionFullName(CSolution)

            Dim nodeInfo As FormatCommand.ControlProperties
            node = _nodeLocator.FindNodeBySolution(_nodeLocator.SolutionView.Nodes(0), CSolution)
            If Not node Is Nothing Then

                '--- 创建一个目录
                rndEmpty = New RenderEmpty
                ' The index returned by Anchors.Add is kept in idisplay but is not read
                ' afterwards.
                anch = New C1Anchor(FormatCommand.GetSolutionKey(CSolution))
                Dim idisplay As Integer = rndEmpty.Anchors.Add(anch)

                '--- 插入到前面位置
                document.Body.Children.Insert(0, rndEmpty)

                nodeInfo = CType(node.Tag, FormatCommand.ControlProperties)
                ' A solution's anchor goes in StartAnchor, the same field a project uses.
                nodeInfo.StartAnchor = anch
                nodeInfo.ItemPath = node.FullPath
                node.Tag = nodeInfo

                '--- 修改标签 Tree1
                Dim copyNode As TreeNode = _nodeLocator.FindNodeBySolution(_nodeLocator.CopyTree.Nodes(0), CSolution)
                copyNode.Tag = nodeInfo         ' Tree1
            Else
                FormatCommand.Logger.AppendLog(String.Format(StringTable.ReadString(14261), ItemName))
            End If

        Catch exc As Exception
        End Try
    End Sub

    ''' <summary>
    ''' 输出提示信息并生成输出语句
    ''' </summary>
    Private Sub WriteLog(ByVal strToolName As String, ByVal strGeneratorString As String)

        ' Builds the message from a three-argument template: the fixed text from entry 1242, the
        ' tool name and the generator text.
        WriteLog(String.Format(StringTable.ReadString(14322), StringTable.ReadString(1242), strToolName, strGeneratorString))

    End Sub

    ''' <summary>
    '''输出提示信息
    ''' </summary>
    Private Sub WriteLog(ByVal strGeneratorString As String)

        ' When Logger is Nothing, the message is dropped with no error.
        If Logger IsNot Nothing Then Logger.AddProgressMessage(strGeneratorString)
    End Sub


#End Region

    ''' <summary>
    ''' completedState is ignored; every Completed event leads to RequestCancel.
    ''' </summary>
    Private Sub OnLoggerCompleted(ByVal completedState As Boolean) Handles Logger.Completed
        RequestCancel()
    End Sub

End Class
End Namespace
