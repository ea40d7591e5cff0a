' BelveNex.SolutionEnumerator.EnumerateSolution walking the sample solution through the host stand-in (stubs/VisualStudio).
Public Class SolutionEnumeratorTests

    Private ReadOnly _dir As String = System.IO.Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "Sample")
    Private ReadOnly _nodes As New List(Of String)
    Private _hideProjects As Boolean

    ' Records kind|name|path in the sample|parent node, and gives a node (none for a project when _hideProjects).
    Private Sub OnChanged(parent As System.Windows.Forms.TreeNode, ByRef node As System.Windows.Forms.TreeNode, item As Object, name As String, path As String, ByRef closeIconIndex As Integer)
        Dim kind As String = If(TypeOf item Is EnvDTE.Solution, "solution", If(TypeOf item Is EnvDTE.Project, "project", If(TypeOf item Is EnvDTE.ProjectItem, "item", "?")))
        _nodes.Add(kind & "|" & name & "|" & path.Substring(_dir.Length + 1) & "|" & If(parent Is Nothing, "-", parent.Text))
        node = If(_hideProjects AndAlso kind = "project", Nothing, New System.Windows.Forms.TreeNode(name))
        closeIconIndex = -1
    End Sub

    Private Function Walk() As String
        Dim enumerator As New BelveNex.SolutionEnumerator.EnumerateSolution(New VsHost.HostDte(System.IO.Path.Combine(_dir, "Sample.sln")), New System.Windows.Forms.ImageList(), False)
        AddHandler enumerator.Changed, AddressOf OnChanged
        enumerator.LoadSolution(False, False)
        Return String.Join(vbLf, _nodes)
    End Function

    <Fact>
    Public Sub ChangedComesOnceForEachSolutionProjectAndItemNode()
        Assert.Equal(String.Join(vbLf,
            "solution|Sample|Sample.sln|-",
            "project|VbLib|VbLib/VbLib.vbproj|Sample",
            "item|Greeter.vb|VbLib/Greeter.vb|VbLib", "item|Shapes.vb|VbLib/Shapes.vb|VbLib",
            "item|My Project|VbLib/My Project/|VbLib", "item|AssemblyInfo.vb|VbLib/My Project/AssemblyInfo.vb|My Project",
            "project|CsLib|CsLib/CsLib.csproj|Sample",
            "item|Counter.cs|CsLib/Counter.cs|CsLib",
            "item|Properties|CsLib/Properties/|CsLib", "item|AssemblyInfo.cs|CsLib/Properties/AssemblyInfo.cs|Properties"), Walk())
    End Sub

    <Fact>
    Public Sub ItemsOfANodeTheHandlerLeavesOutHangOnItsParent()
        _hideProjects = True
        Dim nodes() As String = Walk().Split(CChar(vbLf))
        Assert.Equal(10, nodes.Length)
        Assert.Contains("item|Greeter.vb|VbLib/Greeter.vb|Sample", nodes)
        Assert.Contains("item|Properties|CsLib/Properties/|Sample", nodes)
        Assert.Contains("item|AssemblyInfo.cs|CsLib/Properties/AssemblyInfo.cs|Properties", nodes)
    End Sub

    ' Expanding a node of the custom-selection tree (SolutionTreeLoader.PruneItemNode, as BeforeExpand calls it) drops
    ' that node's own placeholder. A folder may be expanded again; its file keeps its node and its own placeholder. The
    ' check whether the folder is open asks the host for a hidden view kind (README: hidden texts); the error report it
    ' shows is closed by the timer.
    <Fact>
    Public Sub ExpandingAFolderTwiceKeepsItsFilesAndDropsOnlyItsOwnPlaceholder()
        FormatCommand.Dte = New VsHost.HostDte(System.IO.Path.Combine(_dir, "Sample.sln"))
        FormatCommand.Messages = New VScodePrint.clsMessages()
        Using timer As Timer = StartClosingModalForms(), loader As New SolutionTreeLoader(New System.Windows.Forms.ImageList())
            Dim tree = CType(loader.CreateTree(New System.Windows.Forms.ImageList()), CheckableTreeView)
            loader.LoadSolution(tree, False, False)
            Dim project = tree.Nodes(0).Nodes.Cast(Of System.Windows.Forms.TreeNode)().First(Function(n) n.Text = "VbLib")
            Dim folder = project.Nodes.Cast(Of System.Windows.Forms.TreeNode)().First(Function(n) n.Text = "My Project")
            loader.PruneItemNode(folder)
            loader.PruneItemNode(folder)
            Dim file = folder.Nodes.Cast(Of System.Windows.Forms.TreeNode)().Single()
            Assert.Equal("AssemblyInfo.vb", file.Text)
            Assert.Equal(StringTable.ReadString(10914), file.Nodes.Cast(Of System.Windows.Forms.TreeNode)().Single().Text)
        End Using
    End Sub

End Class
