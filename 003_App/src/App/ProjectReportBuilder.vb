' Builds a printable report for one Visual Studio project into a BelveNex print document: a title
' and page headers, a grid of the project's properties, a grid of its references, and an indented
' table of the project's tree with line counts. BuildProjectReport drives the work, storing the
' document, a fresh render area and the tree loader in fields that the section methods then read.
' The line-count table comes from two recursive walks over the nodes of the solution view. The
' first walk reads each project item's files and stores the count in the node's tag, and the
' second writes rows and sums those stored counts for projects. Besides building the report, the
' walks update shared FormatCommand state such as the active solution, current project and active
' item.
Imports EnvDTE
Imports VSLangProj
Imports BelveNex.Outlines
Imports C1.C1Preview
Imports BelveNex.PrintPreview

Namespace App
''' <summary>
''' Builds the project report into a caller-supplied print document. Call BuildProjectReport first:
''' it sets printDocument, reportArea and solutionTree, which every other builder here reads.
''' </summary>
Friend Class ProjectReportBuilder : Implements IDisposable
    ''' <summary>
    ''' Width in twips of the rightmost table column, which holds the line counts; InitDetailTable
    ''' subtracts it from the printable width before laying out the indent columns.
    ''' </summary>
    Private Const ValueColumnWidth As Int64 = 720
    ''' <summary>
    ''' Passed as the first argument of every Logger.BeginAction call in this class.
    ''' </summary>
    Private FormName As String = StringTable.ReadString(74491)
    Private reportArea As BelveNex.PrintPreview.S1RenderArea
    ''' <summary>
    ''' Index of the next detailTable row to fill; InitDetailTable resets it to zero and each
    ''' AddTableRow call writes at it and then advances it by one.
    ''' </summary>
    Private rowIndex As Integer = 0
    ''' <summary>
    ''' Rebuilt by each InitDetailTable call, filled by AddTableRow and added to reportArea by
    ''' AddProjectDetails.
    ''' </summary>
    Private detailTable As RenderTable
    Private printDocument As BelveNex.PrintPreview.S1PrintDocument
    Private solutionTree As SolutionTreeLoader
    ''' <summary>
    ''' Set by ReleaseResources so that a second Dispose call changes nothing.
    ''' </summary>
    Private disposedValue As Boolean

    Friend Sub New()
    End Sub

#Region " Table "
    ''' <summary>
    ''' Starts a new detail table whose columns fill the printable width: as many fixed indent
    ''' columns as the measured sample text fits, one column for the leftover twips, and a
    ''' right-aligned value column last. The table thus has colCount plus two columns, and its last
    ''' index is the value column that AddTableRow writes to.
    ''' </summary>
    Private Sub InitDetailTable()
        rowIndex = 0

        detailTable = New RenderTable()
        detailTable.Style.Parent = printDocument.getStyle(BelveNex.PrintPreview.enFonts.biImprintShadow)
        detailTable.Style.AmbientParent = printDocument.getStyle(BelveNex.PrintPreview.enFonts.biImprintShadow)
        detailTable.Style.Spacing.Top = CType(0, Unit)
        detailTable.Style.Spacing.Bottom = CType(1, Unit)
        detailTable.Style.Padding.Top = CType(0, Unit)
        detailTable.Style.Padding.Bottom = CType(StringTable.ReadString(73172), Unit)

        ' Example: printable width 9360 and value column 720 give colDiff 8640. A text width of
        ' 500 gives colCount 17 and a remainder of 140. The loop sets columns 0 to 16, column 17
        ' gets 140 and column 18 is the value column.
        Dim colDiff As Int64 = PrintableWidth - ValueColumnWidth
        ' The indent step is the width of a string-table text measured in the table's own style,
        ' so it follows the font of that style.
        Dim textWidth As Int64 = CLng(reportArea.CalcText(StringTable.ReadString(70313), detailTable.Style))
        ' Integer division; the twips it leaves out go to the remainder column computed next.
        Dim colCount As Int32 = colDiff \ textWidth
        Dim restColTextwidth As Int32 = colDiff - textWidth * colCount
        detailTable.RowSizingMode = TableSizingModeEnum.Auto

        Dim i As Integer
        For i = 0 To colCount - 1
            detailTable.Cols(i).Width = New Unit(textWidth, UnitTypeEnum.Twip)
            detailTable.Cols(i).SizingMode = TableSizingModeEnum.Fixed
        Next
        ' After the loop, i is colCount, so this is the column just past the last indent
        ' column.
        detailTable.Cols(i).Width = New Unit(restColTextwidth, UnitTypeEnum.Twip)
        detailTable.Cols(i).SizingMode = TableSizingModeEnum.Fixed
        detailTable.Cols(i + 1).Width = New Unit(ValueColumnWidth, UnitTypeEnum.Twip)
        detailTable.Cols(i + 1).SizingMode = TableSizingModeEnum.Fixed

        detailTable.Cols(i + 1).Style.TextAlignHorz = AlignHorzEnum.Right
    End Sub
    ''' <summary>
    ''' Page width minus the left and right margins, each converted to twips so the result matches
    ''' ValueColumnWidth and the measured text width. Example: a 12240 twip page with 1440 twip
    ''' margins gives 9360.
    ''' </summary>
    Private ReadOnly Property PrintableWidth() As Int64
        Get
            Dim result As Int64 = CLng(printDocument.PageLayout.PageSettings.Width.ConvertUnit(UnitTypeEnum.Twip))
            result -= CLng(printDocument.PageLayout.PageSettings.LeftMargin.ConvertUnit(UnitTypeEnum.Twip))
            result -= CLng(printDocument.PageLayout.PageSettings.RightMargin.ConvertUnit(UnitTypeEnum.Twip))
            Return result
        End Get
    End Property
    ''' <summary>
    ''' Writes one row at rowIndex. The text goes into the column given by level, which doubles as
    ''' tree depth, and spans every column up to the value column, so deeper rows start further
    ''' right. Example: with 19 columns, level 2 spans 19 - 2 - 1 = 16 columns (columns 2 to 17),
    ''' and the value goes into column 18.
    ''' </summary>
    Private Sub AddTableRow(ByVal level As Integer, ByVal text As String, ByVal value As String, Optional ByVal bold As Boolean = False)
        'Table-Cell 
        detailTable.Cells(rowIndex, level).Text = text
        If bold Then detailTable.Cells(rowIndex, level).Style.FontBold = True
        detailTable.Cells(rowIndex, detailTable.Cols.Count - 1).Text = value
        If bold Then detailTable.Cells(rowIndex, detailTable.Cols.Count - 1).Style.FontBold = True
        detailTable.Cells(rowIndex, detailTable.Cols.Count - 1).Style.TextAlignHorz = AlignHorzEnum.Right
        detailTable.Cells(rowIndex, level).SpanCols = detailTable.Cols.Count - level - 1
        rowIndex += 1
    End Sub
    ''' <summary>
    ''' Clears IsSelected on the node and, through recursion, on every node below it. The tag is
    ''' copied into a local, changed and assigned back, so the change reaches the node even if
    ''' ControlProperties is a value type. A failure is caught in that node's own call, so its
    ''' subtree is skipped but its siblings are still visited.
    ''' </summary>
    Private Sub ResetSelection(ByVal node As System.Windows.Forms.TreeNode)
        Dim context As String = ""
        Try
            FormatCommand.Logger.BeginAction(FormName, StringTable.ReadString(2760), "")

            'Structure-Data of node
            Dim treeNodeTag As FormatCommand.ControlProperties = node.Tag
            treeNodeTag.IsSelected = False
            node.Tag = treeNodeTag

            For Each subNode As TreeNode In node.Nodes
                ResetSelection(subNode)
            Next
        Catch ex As Exception
            FormatCommand.LogError(ex, context)
        End Try
    End Sub
    ''' <summary>
    ''' Returns the number of lines in the file, or 0 when the file does not exist. The first line
    ''' is read before the loop, and each pass reads one more and adds one. A three-line file thus
    ''' counts 1, 2, 3 before ReadLine returns Nothing, and an empty file gives 0.
    ''' </summary>
    Private Function CountLines(ByVal filePath As String) As Integer
        Dim result As Integer
        If System.IO.File.Exists(filePath) Then
            Dim fileStreamReader As System.IO.StreamReader
            fileStreamReader = System.IO.File.OpenText(filePath)
            Dim line As String = ""

            line = fileStreamReader.ReadLine()
            Do Until line Is Nothing
                line = fileStreamReader.ReadLine()
                result += 1
            Loop

            fileStreamReader.Close()
        End If
        Return result
    End Function
    ''' <summary>
    ''' Sums LineNumber over the node and its whole subtree, skipping tags that hold -1. It adds
    ''' onto lineCount rather than replacing it, so callers set it to zero first. It reads the
    ''' values that the counting pass of AddTreeRows stored in item tags. Example: a node tagged -1
    ''' holding items tagged 10 and 5 adds 15.
    ''' </summary>
    Friend Sub AccumulateLineCounts(ByVal node As System.Windows.Forms.TreeNode, ByVal nodeTag As FormatCommand.ControlProperties, ByRef lineCount As Integer)
        If nodeTag.LineNumber <> -1 Then lineCount += nodeTag.LineNumber
        For Each subNode As TreeNode In node.Nodes
            AccumulateLineCounts(subNode, subNode.Tag, lineCount)
        Next
    End Sub
    ''' <summary>
    ''' Finds the project's node in the solution tree, marks it selected, and builds the detail
    ''' table in two passes over the same subtree. A counting pass adds no rows but stores each
    ''' item's line count in its tag; then comes a bold heading row, then a row pass that reads
    ''' those stored counts. The counting pass must run first, since the row pass sums what it
    ''' stored.
    ''' </summary>
    Private Sub AddProjectDetails(ByVal targetProject As Project)
        Dim context As String = ""
        Try
            FormatCommand.Logger.BeginAction(FormName, StringTable.ReadString(73179), "")

            Dim solutionView As CheckableTreeView = solutionTree.SolutionView
            ' The search starts at the first root node of the view.
            Dim node As TreeNode = solutionTree.FindNodeByProject(solutionView.Nodes(0), targetProject)
            Dim treeNodeTag As FormatCommand.ControlProperties = node.Tag
            treeNodeTag.IsSelected = True
            node.Tag = treeNodeTag
            solutionView.Visible = True
            FormatCommand.OutputMode = FormatCommand.BorderStyle2.Preview

            Dim textStyle As Style = printDocument.getStyle(BelveNex.PrintPreview.enFonts.biImprintShadow)

            'Titel
            Dim titleParagraph As New RenderParagraph()
            With titleParagraph
                .Style.Parent = textStyle
                .Style.AmbientParent = textStyle
                .Style.FontBold = True
                .Style.Spacing.Top = CType(StringTable.ReadString(19950), Unit)
                .Style.Spacing.Bottom = CType(StringTable.ReadString(19950), Unit)
                .Text = StringTable.ReadString(73226)
            End With
            reportArea.Children.Add(titleParagraph)

            'Projektdetails
            Dim level As Integer = 0
            InitDetailTable()
            AddTreeRows(solutionView, node, node.Checked, level, True)
            ' level is passed ByRef and AddTreeRows leaves it one below its starting value, so it
            ' is reset before each use.
            level = 0
            AddTableRow(level, StringTable.ReadString(73289), StringTable.ReadString(73316), True)
            level = 0
            AddTreeRows(solutionView, node, node.Checked, level, False)

            ' The table joins reportArea only after both passes, below the title paragraph added
            ' above.
            reportArea.Children.Add(detailTable)
            Return
        Catch ex As Exception
            FormatCommand.LogError(ex, context)
        Finally
        End Try
    End Sub
    ''' <summary>
    ''' Visits the node, then each child one level deeper. With countOnly set, it only counts the
    ''' lines of project items into their tags. Otherwise it adds one table row per solution,
    ''' project or item node, and nodes of other types get no row but are still descended.
    ''' </summary>
    Private Sub AddTreeRows(ByRef solutionView As CheckableTreeView, ByVal node As System.Windows.Forms.TreeNode, ByVal isChecked As Boolean, ByRef level As Integer, ByVal countOnly As Boolean)
        Dim context As String = ""
        Try
            FormatCommand.Logger.BeginAction(FormName, StringTable.ReadString(73337), "")

            Dim treeNodeTag As FormatCommand.ControlProperties
            Dim content As New System.Text.StringBuilder
            Dim addRow As Boolean = False
            ' Cleared on every visit; only the counting branch for a project item sets it again.
            FormatCommand.ActiveProjectItem = Nothing

            Dim lineCount As Integer = treeNodeTag.LineNumber
            FormatCommand.ProcessMessages()
            treeNodeTag = node.Tag

            'node is solution
            If TypeOf treeNodeTag.DteObject Is Solution Or TypeOf treeNodeTag.DteObject Is SolutionClass Then
                context = StringTable.ReadString(73392)
                FormatCommand.ActiveSolution = CType(treeNodeTag.DteObject, EnvDTE.Solution)
                If Not countOnly Then
                    lineCount = 0
                    AccumulateLineCounts(node, treeNodeTag, lineCount)
                End If
                addRow = True

                'node is project
            ElseIf TypeOf treeNodeTag.DteObject Is Project Then
                context = StringTable.ReadString(73445)
                FormatCommand.CurrentProject = CType(treeNodeTag.DteObject, Project)
                FormatCommand.ActiveSolution = FormatCommand.CurrentProject.DTE.Solution
                If Not countOnly Then
                    lineCount = 0
                    AccumulateLineCounts(node, treeNodeTag, lineCount)
                End If
                addRow = True

                'node is projectItem
            ElseIf TypeOf treeNodeTag.DteObject Is ProjectItem Then
                context = StringTable.ReadString(73496)
                ' In the counting pass, the line counts of the item's files are added and written
                ' back into its tag, where the row pass and AccumulateLineCounts read them.
                If countOnly Then
                    Try
                        FormatCommand.ActiveProjectItem = CType(treeNodeTag.DteObject, ProjectItem)
                        FormatCommand.CurrentProject = FormatCommand.ActiveProjectItem.ContainingProject
                        FormatCommand.ActiveSolution = FormatCommand.CurrentProject.DTE.Solution

                        Dim keyProject As String = FormatCommand.GetTextBefore(FormatCommand.CurrentProject.FullName, FormatCommand.CurrentProject.UniqueName)

                        ' The lines of each file of a multi-file item are added together.
                        For t As Int16 = 0 To FormatCommand.ActiveProjectItem.FileCount - 1
                            lineCount += CountLines(FormatCommand.ActiveProjectItem.FileNames(t))
                        Next
                        ' The tag is written back so that later reads of node.Tag see the count.
                        treeNodeTag.LineNumber = lineCount
                        node.Tag = treeNodeTag
                        addRow = True
                    Catch ex As Exception
                        ' On failure addRow stays False, so this item gets no row in
                        ' the second pass.
                        FormatCommand.ShowMessage(StringTable.ReadString(9813), StringTable.ReadString(73555), MsgBoxStyle.Exclamation)
                    End Try
                Else
                    ' In the row pass, every project item gets a row with the count held in its
                    ' tag, whether or not its counting pass succeeded.
                    lineCount = treeNodeTag.LineNumber
                    addRow = True
                End If

                'node is folder
            ElseIf TypeOf treeNodeTag.DteObject Is ProjectItem AndAlso _
                (FormatCommand.GetItemKind(CType(treeNodeTag.DteObject, ProjectItem)) = StringTable.ReadString(12999) Or _
                 FormatCommand.GetItemKind(CType(treeNodeTag.DteObject, ProjectItem)) = StringTable.ReadString(13153) Or _
                 FormatCommand.GetItemKind(CType(treeNodeTag.DteObject, ProjectItem)) = StringTable.ReadString(38923) Or _
                 FormatCommand.GetItemKind(CType(treeNodeTag.DteObject, ProjectItem)) = StringTable.ReadString(13076)) Then
                If Not countOnly Then
                    lineCount = 0
                    AccumulateLineCounts(node, treeNodeTag, lineCount)
                End If
                addRow = True
            End If

            ' if node is project_item, solution_folder...
            If Not countOnly And addRow Then
                content.Append(treeNodeTag.Caption)
                If TypeOf treeNodeTag.DteObject Is ProjectItem AndAlso _
                    (FormatCommand.GetItemKind(CType(treeNodeTag.DteObject, ProjectItem)) = StringTable.ReadString(12999) Or _
                     FormatCommand.GetItemKind(CType(treeNodeTag.DteObject, ProjectItem)) = StringTable.ReadString(13153) Or _
                     FormatCommand.GetItemKind(CType(treeNodeTag.DteObject, ProjectItem)) = StringTable.ReadString(38923) Or _
                     FormatCommand.GetItemKind(CType(treeNodeTag.DteObject, ProjectItem)) = StringTable.ReadString(13076)) Then
                    AddTableRow(level, content.ToString, "")
                ElseIf TypeOf treeNodeTag.DteObject Is Solution Then
                    AddTableRow(level, content.ToString, "")
                Else
                    AddTableRow(level, content.ToString, lineCount.ToString)
                End If
            End If

            ' level is raised before each child and each call lowers it once at its end, so every
            ' child runs at parent depth plus one. Example: starting at 0, child A runs at 1 and
            ' its child at 2; that child returns the value to 1, A returns it to 0, and sibling B
            ' again runs at 1. The top call ends at -1.
            For Each subNode As TreeNode In node.Nodes
                level += 1
                AddTreeRows(solutionView, subNode, isChecked, level, countOnly)
            Next
            level -= 1

        Catch ex As Exception
            ' Errors are logged with context, the string set by whichever branch was taken.
            FormatCommand.LogError(ex, context)
        End Try
    End Sub
#End Region

    ''' <summary>
    ''' Adds a bold heading and a grid with one row per project property: its name, its value as
    ''' text and the value's type name. FillCells writes at CurrentRowIndex, so each successful row
    ''' advances that index and returns the column to 0.
    ''' </summary>
    Private Sub AddProjectProperties(ByVal targetProject As Project)
        Dim context As String = ""
        Try
            FormatCommand.Logger.BeginAction(FormName, StringTable.ReadString(73725), "")

            Dim UniqueProjName As String = ""
            Dim grid As New BelveNex.PrintPreview.S1RenderGrid(reportArea)
            Dim textStyle As Style = printDocument.getStyle(BelveNex.PrintPreview.enFonts.biImprintShadow)
            Dim heading As RenderObject = reportArea.Paragraph(StringTable.ReadString(73772), textStyle, StringTable.ReadString(73809), StringTable.ReadString(73172))
            heading.Style.FontBold = True
            With grid
                .HeaderStyle.Parent = textStyle
                .HeaderStyle.AmbientParent = textStyle
                .HeaderStyle.BackColor = System.Drawing.Color.AliceBlue
                .HeaderStyle.FontBold = True
                .TextStyle.Parent = textStyle
                .TextStyle.AmbientParent = textStyle
                .RowSeparator = ControlChars.Cr
                .ColumnSeparator = "|"c

                .CurrentRowIndex = 0
                .ColumnFormats(StringTable.ReadString(73818))
                .ColumnHeadings(StringTable.ReadString(73841))
            End With
            Dim projProperties As Properties = targetProject.Properties
            UniqueProjName = targetProject.UniqueName & StringTable.ReadString(3822)
            ' A property whose Value throws or is Nothing is logged and gets no row; the other rows
            ' are still added below.
            For Each prop As EnvDTE.Property In projProperties
                Try
                    ' The array is built before FillCells runs, so a Value that throws leaves no
                    ' partial row and the row index does not advance.
                    grid.FillCells(New String() {prop.Name, prop.Value.ToString, prop.Value.GetType.ToString})
                    grid.CurrentRowIndex += 1
                    grid.CurrentColumnIndex = 0
                Catch ex As Exception
                    FormatCommand.Logger.AppendLog(ex.ToString)
                End Try
            Next

            ' The grid is added after the loop, even if no property produced a row.
            reportArea.Children.Add(grid)
        Catch ex As Exception
            FormatCommand.LogError(ex, context)
        End Try
    End Sub

    ''' <summary>
    ''' Adds a bold heading and, when the project's Kind differs from one string-table value, a grid
    ''' of its references showing name, four-part version, path and type. The grid is added only
    ''' once it has content: a single placeholder row when the project's Object cannot be cast to
    ''' VSProject, or the reference rows otherwise. For a Nothing project or the excluded kind, no
    ''' grid is added.
    ''' </summary>
    Private Sub AddProjectReferences(ByVal targetProject As Project)
        Dim context As String = ""
        Try
            FormatCommand.Logger.BeginAction(FormName, StringTable.ReadString(73872), "")

            Dim UniqueProjName As String = ""
            Dim grid As New BelveNex.PrintPreview.S1RenderGrid(reportArea)
            Dim currentStyle As Style = reportArea.CurrentStyle
            Dim textStyle As Style = printDocument.getStyle(BelveNex.PrintPreview.enFonts.biImprintShadow)
            Dim heading As RenderObject = reportArea.Paragraph(StringTable.ReadString(73919), textStyle, StringTable.ReadString(73809), StringTable.ReadString(73172))
            heading.Style.FontBold = True

            If targetProject IsNot Nothing Then
                With grid
                    .HeaderStyle.Parent = textStyle
                    .HeaderStyle.AmbientParent = textStyle
                    .HeaderStyle.BackColor = System.Drawing.Color.AliceBlue
                    .TextStyle.Parent = textStyle
                    .TextStyle.AmbientParent = textStyle

                    .CurrentRowIndex = 0
                    .RowSeparator = ControlChars.Lf
                    .ColumnSeparator = "|"c
                    .ColumnFormats(StringTable.ReadString(73956))
                    .ColumnHeadings(StringTable.ReadString(73987))
                End With

                If targetProject.Kind <> StringTable.ReadString(66063) Then
                    Try
                        Dim vsProject As VSLangProj.VSProject = Nothing
                        Dim vsProjectType As String = ""
                        Try
                            vsProject = CType(targetProject.Object, VSLangProj.VSProject)
                        Catch ex As Exception
                            ' After a failed cast vsProject stays Nothing, so the loop below is
                            ' skipped and the grid is added only once.
                            grid.FillCells(New String() {StringTable.ReadString(74032), "", StringTable.ReadString(74083), ""})
                            reportArea.Children.Add(grid)
                        End Try
                        If vsProject IsNot Nothing Then
                            For Each projectReference As VSLangProj.Reference In vsProject.References
                                ' Types other than the two matched leave vsProjectType unchanged,
                                ' so such a reference shows the type text of the reference before
                                ' it, or an empty string if it comes first.
                                Select Case projectReference.Type
                                    Case prjReferenceType.prjReferenceTypeActiveX
                                        vsProjectType = StringTable.ReadString(74144)
                                    Case prjReferenceType.prjReferenceTypeAssembly
                                        vsProjectType = StringTable.ReadString(74151)
                                End Select
                                ' The format string receives the major, minor, build and revision
                                ' numbers in that order.
                                grid.FillCells(New String() {projectReference.Name, String.Format(StringTable.ReadString(74168), projectReference.MajorVersion, projectReference.MinorVersion, projectReference.BuildNumber, projectReference.RevisionNumber), projectReference.Path, vsProjectType})
                                grid.CurrentRowIndex += 1
                                grid.CurrentColumnIndex = 0
                            Next
                            reportArea.Children.Add(grid)
                        End If

                    Catch ex As Exception
                        FormatCommand.LogError(ex, context)
                    End Try

                End If
            End If
        Catch ex As Exception
            FormatCommand.LogError(ex, context)
        End Try
    End Sub

    ''' <summary>
    ''' Sets the shared state, shows a status window while working, adds the title and the three
    ''' sections in order, and finally appends the whole render area to the document body. Nothing
    ''' therefore reaches the document until every section is built.
    ''' </summary>
    Friend Sub BuildProjectReport(ByVal targetProject As Project, ByVal document As BelveNex.PrintPreview.S1PrintDocument, ByVal treeLoader As SolutionTreeLoader)
        Dim context As String = ""
        Try
            FormatCommand.Logger.BeginAction(FormName, StringTable.ReadString(74199), "")
            solutionTree = treeLoader
            Dim statusForm = New TitleBarForm
            statusForm.Show()
            FormatCommand.ProcessMessages()
            statusForm.Message = String.Format(StringTable.ReadString(74240), targetProject.Name, StringTable.ReadString(42705))
            FormatCommand.ProcessMessages()

            printDocument = document
            ' A new render area is created on each call, and the section methods add their content
            ' to it.
            reportArea = New BelveNex.PrintPreview.S1RenderArea(printDocument)
            Dim leftHeader As String = String.Format(StringTable.ReadString(74333), System.IO.Path.GetFileNameWithoutExtension(targetProject.Name))
            Dim rightHeader As String = String.Format(StringTable.ReadString(74414), System.IO.Path.GetFileNameWithoutExtension(targetProject.Name))
            reportArea.SetPageHeaderFooter(rightHeader, leftHeader, 1, True, True)

            ' Titel
            Dim textStyle As Style = printDocument.getStyle(BelveNex.PrintPreview.enFonts.biImprintShadow)
            Dim titleParagraph As New RenderParagraph()
            With titleParagraph
                .Style.Parent = textStyle
                .Style.AmbientParent = textStyle
                .Style.Spacing.Top = CType(StringTable.ReadString(19950), Unit)
                .Style.Spacing.Bottom = CType(StringTable.ReadString(74455), Unit)
                .Text = StringTable.ReadString(74462) & targetProject.Name
            End With
            reportArea.Children.Add(titleParagraph)

            'Projekt–übergreifende Details
            AddProjectProperties(targetProject)
            'Referenzen
            AddProjectReferences(targetProject)
            'Projektdetails
            AddProjectDetails(targetProject)

            printDocument.Body.Children.Add(reportArea)

            statusForm.Dispose()
            ' Reached only when every step of this method completes without throwing.
            FormatCommand.IsReady = True
        Catch ex As Exception
            FormatCommand.LogError(ex, context)
        End Try
    End Sub

    ''' <summary>
    ''' Drops the reportArea reference when called with disposing True; disposedValue is set either
    ''' way, so later calls do nothing.
    ''' </summary>
    Protected Overridable Sub ReleaseResources(ByVal disposing As Boolean)
        If Not Me.disposedValue Then
            If disposing Then
                If Not Me.reportArea Is Nothing Then
                    Me.reportArea = Nothing
                End If
            End If
        End If
        Me.disposedValue = True
    End Sub

    Friend Sub Dispose() Implements IDisposable.Dispose
        Me.ReleaseResources(True)
        System.GC.SuppressFinalize(Me)
    End Sub
End Class
End Namespace
