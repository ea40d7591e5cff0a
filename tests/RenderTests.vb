' The contents page a print run builds (TocBuilder.BuildToc) from the tree of what it prints.
Public Class RenderTests

    ' The tree holds what the solution tree holds (SolutionTreeLoader): solution, project, file, then the file's code
    ' elements as they nest. A run that lists functions and not properties lists every function, at any depth.
    <Fact>
    Public Sub TheContentsListEveryFunctionWhateverItsDepthInTheTree()
        FormatCommand.Options = New DocumentPropertySync()
        FormatCommand.Messages = New VScodePrint.clsMessages()
        Dim dte As New VsHost.HostDte(System.IO.Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "Sample", "Sample.sln"))
        Dim project As EnvDTE.Project = dte.Solution.Projects.Cast(Of EnvDTE.Project)().First(Function(p) p.Name = "VbLib")
        Dim tree As New TreeView
        Dim projectNode = AddNode(AddNode(tree.Nodes, dte.Solution, "Sample").Nodes, project, project.Name)
        For Each file In {"Greeter.vb", "Shapes.vb"}
            Dim item = project.ProjectItems.Item(file)
            AddElements(AddNode(projectNode.Nodes, item, file).Nodes, item.FileCodeModel.CodeElements)
        Next
        Dim contents As New S1PrintDocument(FormatCommand.Options.Fonts, False)

        ' The missing contents style is reported in a message box; a timer closes it.
        Using closer As New Timer With {.Interval = 200}
            AddHandler closer.Tick, Sub()
                                        For Each f In Application.OpenForms.Cast(Of Form)().ToList()
                                            If f.Modal Then f.Close()
                                        Next
                                    End Sub
            closer.Start()
            Call New TocBuilder().BuildToc(New S1MultiDocument(), contents, tree, Nothing, True, False)
        End Using

        Dim toc = contents.Body.Children.OfType(Of RenderToc)().Single()
        Dim lines = toc.Children.OfType(Of RenderTocItem)().Select(Function(i) i.Text).ToList()
        ' Greet lies in a class (depth 4), Compute in a module inside a namespace (depth 5).
        Assert.Contains("Greet", lines)
        Assert.Contains("Compute", lines)
    End Sub

    Private Shared Function AddNode(nodes As TreeNodeCollection, element As Object, caption As String) As TreeNode
        Dim node = nodes.Add(caption)
        node.Tag = New FormatCommand.ControlProperties With {.Element = element, .Caption = caption, .Anchor = New C1Anchor(caption)}
        Return node
    End Function

    Private Shared Sub AddElements(nodes As TreeNodeCollection, elements As EnvDTE.CodeElements)
        For Each element As EnvDTE.CodeElement In elements
            AddElements(AddNode(nodes, element, element.Name).Nodes, element.Children)
        Next
    End Sub

End Class
