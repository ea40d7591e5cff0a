' Walks the solution tree to print code elements and reads a per-project list of file paths.
' BuildTree clears the shared FormatCommand state, starts processing from the first root node of
' the solution view, and always restores node state and the logger afterwards. ProcessProject
' makes the project current in FormatCommand, fills _documentsByName and _missingFiles from a list
' file stored next to the project file, sizes the item progress bar with CountProjectItems, and
' prints each matching project item found under the project's tree node. Option Compare Text makes
' the = string comparisons here case-insensitive.
Option Compare Text

Imports EnvDTE
Imports System.IO
Imports Microsoft.VisualStudio.CommandBars
Imports System.Runtime.InteropServices
Imports System.ComponentModel.Design

Namespace App

Partial Class CodeElementPrinter
    Implements IDisposable

    Private Sub BuildTree(ByRef treeView As CheckableTreeView)
        Dim location As String = ""
        Dim props As FormatCommand.ControlProperties = Nothing
        Try
            FormatCommand.Logger.BeginAction(StringTable.ReadString(1242), StringTable.ReadString(10545), "")
            ' The active item, output mode and render source are cleared before the walk, so
            ' nothing from an earlier run carries into ProcessNode.
            FormatCommand.ActiveProjectItem = Nothing
            FormatCommand.OutputMode = FormatCommand.BorderStyle2.Standard
            Me._renderSource = Nothing
            Me.ProcessNode(Me._nodeLocator.SolutionView.Nodes(0), False)
            Me.Logger.ShowProgressBars(FormatCommand.BorderSide.Both)
        Catch ex As Exception
            FormatCommand.LogError(ex, location)
        Finally
            ' This sits in Finally, so node state and the logger are reset even when the walk
            ' throws partway.
            Me.ResetNodeState(Me._nodeLocator.SolutionView.Nodes(0))
            FormatCommand.Logger.Reset()
        End Try
    End Sub

    Private Sub ProcessProject(ByVal project As Project, ByVal projectIndex As Integer, ByVal projectCount As Integer)
        Dim location As String = ""
        Try
            FormatCommand.Logger.BeginAction(StringTable.ReadString(1242), StringTable.ReadString(10588), "")
            Dim itemCount As Integer = 0
            Dim processItems As Boolean = True
            FormatCommand.CurrentProject = project
            ' Stores the owning solution through the project's DTE object, so later FormatCommand
            ' calls see the same solution as the current project.
            FormatCommand.ActiveSolution = CType(project.DTE, EnvDTE._DTE).Solution
            Dim projectKind As String = FormatCommand.GetProjectKindName(project.Kind)
            ' Counts projects handled; the Finally block passes this count to the Projects
            ' progress bar, even when the method returns early.
            Me._operationCount += 1
            Dim lineIndex As Integer
            If processItems Then
                If project.ProjectItems Is Nothing Then
                    Me.WriteLog(StringTable.ReadString(10588), String.Format(StringTable.ReadString(10615), project.Name))
                Else
                    Dim beforeText As String
                    Try
                        Dim listFile As String = ""
                        listFile = project.FullName & StringTable.ReadString(10684)
                        ' Both maps are cleared per project before the list file is checked, so a
                        ' project with no list file leaves them empty.
                        Me._documentsByName.Clear()
                        Me._missingFiles.Clear()
                        If System.IO.File.Exists(listFile) Then
                            Dim reader As StreamReader = New StreamReader(listFile)
                            Dim projectDir As String = FormatCommand.GetProjectDirectory(project)
                            Dim projectName As String = project.Name
                            FormatCommand.Logger.AppendLog(StringTable.ReadString(10709) & listFile & StringTable.ReadString(10782))
                            Dim content As String = reader.ReadToEnd()
                            reader.Close()
                            ' Each character of the table string acts as a separator, and empty
                            ' entries are kept, so a blank line is still handled as a line.
                            Dim lines() As String = content.Split(StringTable.ReadString(3822).ToCharArray())
                            If lines.Length > 0 Then
                                For lineIndex = 0 To lines.Length - 1
                                    beforeText = FormatCommand.GetTextBefore(lines(lineIndex), StringTable.ReadString(10785))
                                    Dim afterText As String = FormatCommand.GetTextAfter(lines(lineIndex), StringTable.ReadString(10785))
                                    ' The path is the part after the separator and then after the
                                    ' project name; a matching leading prefix is stripped next.
                                    Dim filePath As String = FormatCommand.GetTextAfter(afterText, projectName)
                                    If filePath.StartsWith(StringTable.ReadString(1236)) Then
                                        afterText = StringTable.ReadString(1236)
                                        filePath = FormatCommand.GetTextAfter(filePath, afterText)
                                    End If
                                    ' Path.Combine returns filePath unchanged when it is already
                                    ' rooted, so an absolute entry ignores projectDir.
                                    filePath = Path.Combine(projectDir, filePath)
                                    If System.IO.File.Exists(filePath) Then
                                        FormatCommand.Logger.AppendLog(StringTable.ReadString(10788) & filePath & StringTable.ReadString(10782))
                                        ' Assigning by key keeps a single entry for a path listed
                                        ' twice, so the remaining lines are still read.
                                        Me._documentsByName(filePath) = filePath
                                    Else
                                        FormatCommand.Logger.AppendLog(StringTable.ReadString(10827) & filePath & StringTable.ReadString(10782))
                                        Me._missingFiles(filePath) = filePath
                                    End If
                                Next
                            End If
                        End If
                    Catch exnotexist As System.IO.FileNotFoundException
                    Catch ex2 As Exception
                        Dim result As MsgBoxResult = FormatCommand.ShowMessage(String.Format(FormatCommand.Messages.ResolveText(StringTable.ReadString(10870)), ex2.Message), "", MsgBoxStyle.Exclamation)
                    End Try
                    ' Starting from 0, this gives the item progress bar its maximum, counting
                    ' nested items as well.
                    itemCount = Me.CountProjectItems(project.ProjectItems, itemCount)
                    Dim caption As String = String.Format(StringTable.ReadString(10879), project.Name, projectIndex, projectCount)
                    Me.Logger.StartProgress(FormatCommand.BorderSide.Items, itemCount, caption)
                    FormatCommand.ProgressPosition = 1
                    Dim projectNode As TreeNode = Me._nodeLocator.FindProjectNode(project)
                    If projectNode Is Nothing Then
                        ' Leaving here still runs Finally, so the logger is reset and the Projects
                        ' progress is updated.
                        Return
                    End If
                    Dim nodes As List(Of TreeNode) = Me._nodeLocator.GetAllNodes(projectNode)
                    For Each childNode As TreeNode In nodes
                        ' A node whose Tag holds another type makes this cast throw, which the
                        ' outer Catch logs, ending this project's loop.
                        Dim tag As FormatCommand.ControlProperties = CType(childNode.Tag, FormatCommand.ControlProperties)
                        ' The comparison ignores case because of Option Compare Text.
                        If childNode.Text = StringTable.ReadString(10914) Then Continue For
                        If TypeOf tag.Owner Is EnvDTE.ProjectItem Then
                            Dim projItem As EnvDTE.ProjectItem = CType(tag.Owner, EnvDTE.ProjectItem)
                            ' Only items whose kind equals this one table string are printed, and
                            ' True is always passed; every other kind is skipped.
                            Select Case FormatCommand.GetItemKind(projItem)
                                Case StringTable.ReadString(7376)
                                    Me.PrintProjectItem(projItem, True)
                            End Select
                        End If
                    Next
                End If
            End If
        Catch ex As Exception
            FormatCommand.LogError(ex, location)
        Finally
            FormatCommand.Logger.Reset()
            Me.Logger.UpdateProgress(FormatCommand.BorderSide.Projects, Me._operationCount, "")
        End Try
    End Sub

    ''' <summary>
    ''' Adds the number of items in items, and in all their sub-items, to count and returns it.
    ''' </summary>
    Private Function CountProjectItems(ByVal items As ProjectItems, ByVal count As Integer) As Integer
        ' A null collection ends the recursion and returns count unchanged. For example, two
        ' items, the first with three leaf children, give 0→1, then 4 after recursing, then 5.
        If items Is Nothing Then Return count
        For Each item As ProjectItem In items
            count += 1
            count = CountProjectItems(item.ProjectItems, count)
        Next
        Return count
    End Function
End Class
End Namespace
