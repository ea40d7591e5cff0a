' What a print run renders: the contents page (TocBuilder.BuildToc) from the tree of what it prints, and the source lines.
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

    ' The Basic renderer holds back a run of directive lines (ending with one of its parser's keywords, hidden entries
    ' such as 8464) and replays it with the line that ends the run, here with the flag the selected-text print passes
    ' (CollapseSettings.CollapseEnabled) off. Each line lies in a collapsed outline and prints as its outline's
    ' banner, so the parser, which splits on hidden characters, is not reached.
    <Fact>
    Public Sub TheBasicRendererPrintsADirectiveRunAndTheLineThatEndsIt()
        Assert.Equal({"Line1", "Line2", "Line3"}, PrintedBanners({"#Const A = 1 " & StringTable.ReadString(8464), "x = 1", "y = 2"}, False))
    End Sub

    ' A directive line, then a line the renderer holds back as a group (starting with hidden entry 10782), then a plain
    ' line print in their order, with the flag that replays held-back groups on. Each line prints as its collapsed
    ' outline's banner, as above.
    <Fact>
    Public Sub TheBasicRendererPrintsADirectiveRunAheadOfAHeldBackGroupAfterIt()
        Assert.Equal({"Line1", "Line2", "Line3"}, PrintedBanners({"#Const A = 1 " & StringTable.ReadString(8464), StringTable.ReadString(10782) & " note", "x = 1"}, True))
    End Sub

    ' An If statement's condition is parsed and rendered in the kind its own text names (FormatCommand.ParseVersionKind;
    ' the names are hidden entries, so the text here is made of them).
    <Fact>
    Public Sub RenderBasicRendersAnIfConditionInTheKindItsTextNames()
        FormatCommand.Options = New DocumentPropertySync()
        For Each font In [Enum].GetNames(GetType(enFonts))
            FormatCommand.Options.Fonts.CurrentFontItems.Add(New clsFontItem(font, 0, font, "DejaVu Sans Mono", 10, "Black", "Transparent", False, False, False, True, False, False))
        Next
        Dim doc As New S1PrintDocument(FormatCommand.Options.Fonts, False)
        Dim renderer As New RenderBasic(Nothing, New S1RenderSourceCode(doc), New SortedList, New IndexBuilder, New SortedList)
        Dim condition = String.Concat({67733, 21679, 67742, 19733}.Select(Function(n) StringTable.ReadString(n)))
        Dim items As New List(Of Defaults.PrintItem) From {New Defaults.PrintItem(Defaults.FontKey.IfStatement, condition, Defaults.MarkupKind.Text2)}
        FormatCommand.ExportOptions = Defaults.MarkupKind.Text2
        renderer.RenderLine({}, 0, "", Defaults.ConnectionMode.None2, False, items, Defaults.MarkupKind.Text2, True)
        Assert.Equal(Defaults.MarkupKind.Opening, FormatCommand.ExportOptions)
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

    ' Renders each line through the Basic renderer, each in a collapsed outline so that it prints as its banner
    ' (LineN), with the flag that replays held-back groups as given, and returns the banners in the order printed.
    Private Shared Function PrintedBanners(lines As String(), replayGroups As Boolean) As String()
        FormatCommand.Options = New DocumentPropertySync()
        FormatCommand.Options.Entries = New FormatCommand.ElementFormat(15) {}
        For Each font In [Enum].GetNames(GetType(enFonts))
            FormatCommand.Options.Fonts.CurrentFontItems.Add(New clsFontItem(font, 0, font, "DejaVu Sans Mono", 10, "Black", "Transparent", False, False, False, True, False, False))
        Next
        Dim doc As New S1PrintDocument(FormatCommand.Options.Fonts, False)
        Dim source As New S1RenderSourceCode(doc)
        Dim outlines As New SortedList
        Dim renderer As New BasicRenderer(Nothing, source, New SortedList, Nothing, outlines)
        For i = 1 To lines.Length
            outlines.Add(i, New Outline With {.StartLine = i, .EndLine = i, .IsCollapsed = True, .BannerText = "Line" & i})
            FormatCommand.CurrentSourceLine = i
            renderer.RenderLine(lines(i - 1), EnvDTE.vsCMElement.vsCMElementOther, "", False, False, False, False, False, False, FormatCommand.SortOrder.None2, replayGroups, Nothing)
        Next
        source.Generate(doc)
        Dim table = doc.Body.Children.OfType(Of RenderTable)().Single(), printed = ""
        For row = 0 To table.Rows.Count - 1
            For col = 0 To table.Cols.Count - 1
                If TypeOf table.Cells(row, col).RenderObject Is RenderParagraph Then printed &= CType(table.Cells(row, col).RenderObject, RenderParagraph).Text
            Next
        Next
        Return printed.Split({StringTable.ReadString(465)}, StringSplitOptions.RemoveEmptyEntries)
    End Function

End Class
