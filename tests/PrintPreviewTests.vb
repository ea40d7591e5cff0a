' The BelveNex.PrintPreview jobs: source code rendered into a document, the grid, the string helpers.
Public Class PrintPreviewTests

    ' The code reports its errors in modal dialogs; a timer closes any that open and names them.
    Private Shared Function DialogsShownBy(job As Action) As List(Of String)
        Dim shown As New List(Of String)
        Using closer As New Timer With {.Interval = 200}
            AddHandler closer.Tick, Sub()
                                        For Each f In Application.OpenForms.Cast(Of Form)().ToList()
                                            shown.Add(f.GetType().Name) : f.Close()
                                        Next
                                    End Sub
            closer.Start()
            job()
        End Using
        Return shown
    End Function

    Private Shared Function FontItem(key As String, size As Integer, colour As String) As clsFontItem
        Return New clsFontItem(key, 0, key, "DejaVu Sans Mono", size, colour, "Transparent", False, False, False, True, False, False)
    End Function

    <Fact>
    Public Sub SourceCodeGetsLineNumbersOutlineMarkersAndADrawnConnectingLine()
        Dim fonts As New clsFonts With {.ColorMode = True}
        ' No TOKEN_Source_Code item: getStyle falls back to TOKEN_RESERVED.
        fonts.CurrentFontItems.Add(FontItem("TOKEN_RESERVED", 10, "Blue"))
        fonts.CurrentFontItems.Add(FontItem("Column", 8, "Green"))
        Dim doc As New S1PrintDocument(fonts, False)
        Dim codeStyle As Style = Nothing

        Dim dialogs = DialogsShownBy(
            Sub()
                codeStyle = doc.getStyle(enFonts.TOKEN_Source_Code)
                Dim src As New S1RenderSourceCode(doc)
                With src ' as CodeElementPrinter.BuildDocument sets it up
                    .LineNumberStyle.Parent = doc.getStyle(enFonts.Column)
                    .LineNumberStyle.AmbientParent = .LineNumberStyle.Parent
                    .LineNumberIncrement = 2
                    .DrawConnectingLines = True
                    .ConnectingLinesColor = Color.Red
                    .ConnectingLinesThickness = 2
                    .AlternativeLineColor = Color.White
                    .OutlinesByStartLineNumber = New SortedList From {{1, New Outline With {.StartLine = 1, .EndLine = 4, .IsExpanded = True}}}
                End With
                Dim lines = {"Sub A()", "If x Then", "x = 1", "End Sub"}, levels = {0, 1, 1, 0}
                src.CheckForLineWrap(lines(0)) ' a wrap check before any text sets up the first line
                For i = 0 To 3
                    src.CurrentLineNumber = i + 1
                    src.CurrentIndentLevel = levels(i)
                    src.AppendText(lines(i), codeStyle)
                    src.NewLine()
                Next
                src.Generate(doc)
                doc.Generate()
            End Sub)

        Assert.Empty(dialogs)
        Assert.Equal(Color.Blue, codeStyle.TextColor)
        Assert.Equal(1, doc.Pages.Count)
        ' One table: column 1 line numbers, 2 outline icons, 3 connecting lines; each line owns rows 3, 5, 7, 9.
        Dim table = Assert.IsType(Of RenderTable)(Assert.Single(doc.Body.Children))

        ' Every second line is numbered, in the format of the hidden string 1071.
        Assert.IsType(Of RenderEmpty)(table.Cells(3, 1).RenderObject)
        Assert.Equal(2.ToString(App.StringTable.ReadString(1071)), Assert.IsType(Of RenderText)(table.Cells(5, 1).RenderObject).Text)
        Assert.IsType(Of RenderEmpty)(table.Cells(7, 1).RenderObject)
        Assert.Equal(4.ToString(App.StringTable.ReadString(1071)), Assert.IsType(Of RenderText)(table.Cells(9, 1).RenderObject).Text)

        ' Outline markers: open at its start line (7 points), connection inside (2), end at its end line (3).
        Dim markerPoints = {3, 5, 7, 9}.Select(Function(r) CType(table.Cells(r, 2).RenderObject, RenderPolygon).Line.Points.Length)
        Assert.Equal({7, 2, 2, 3}, markerPoints)

        ' Back from level 1 at line 4: the line runs from below line 1 down to line 4, in the level-1 column.
        Dim lineCell = table.Cells(4, 3)
        Dim line = Assert.IsType(Of S1RenderConnectionLine)(lineCell.RenderObject)
        Assert.Equal(6, lineCell.SpanRows)
        ' The colour is cut out of Color.ToString between two hidden strings whose markers are not
        ' there: it comes out empty, and DrawShape's pen is Color.FromName(""), all components zero.
        Assert.Equal("2 ", line.UserData)
        Assert.Equal(1, line.Fragments.Count)

        ' Drawn with SourceCopy, that pen leaves see-through pixels on the white page: a tall bracket.
        Dim page = doc.Pages(0)
        Dim clear As New List(Of Point)
        Using bmp As New Bitmap(CInt(page.Width / 15), CInt(page.Height / 15)), g = Graphics.FromImage(bmp)
            g.CompositingMode = Drawing2D.CompositingMode.SourceCopy
            g.ScaleTransform(1 / 15.0F, 1 / 15.0F)
            page.Draw(g)
            For y = 0 To bmp.Height - 1
                For x = 0 To bmp.Width - 1
                    If bmp.GetPixel(x, y).A = 0 Then clear.Add(New Point(x, y))
                Next
            Next
        End Using
        Assert.NotEmpty(clear)
        Dim wide = clear.Max(Function(p) p.X) - clear.Min(Function(p) p.X)
        Dim tall = clear.Max(Function(p) p.Y) - clear.Min(Function(p) p.Y)
        Assert.True(tall > 3 * wide, $"bracket {wide} x {tall} px")
    End Sub

    ' An indent that drops or jumps by two levels: each level passed gets its own connecting line, ending at the line
    ' that closes it (line n owns row 1 + 2n; level L's lines are in column L + 2).
    <Fact>
    Public Sub AnIndentThatDropsOrJumpsByTwoLevelsStillDrawsEachLevelsConnectingLine()
        Dim lineCells = Function(levels As Integer()) As List(Of String)
                            Dim fonts As New clsFonts With {.ColorMode = True}
                            fonts.CurrentFontItems.Add(FontItem("TOKEN_RESERVED", 10, "Blue"))
                            Dim doc As New S1PrintDocument(fonts, False)
                            Dim found As New List(Of String)
                            found.AddRange(DialogsShownBy(
                                Sub()
                                    Dim src As New S1RenderSourceCode(doc) With {.DrawConnectingLines = True, .OutlinesByStartLineNumber = New SortedList}
                                    For i = 0 To levels.Length - 1
                                        src.CurrentLineNumber = i + 1
                                        src.CurrentIndentLevel = levels(i)
                                        src.AppendText("x", doc.getStyle(enFonts.TOKEN_Source_Code))
                                        src.NewLine()
                                    Next
                                    src.Generate(doc)
                                End Sub))
                            Dim table = CType(doc.Body.Children(0), RenderTable)
                            For Each rc In {(4, 3), (6, 4)}
                                If TypeOf table.Cells(rc.Item1, rc.Item2).RenderObject Is S1RenderConnectionLine Then found.Add($"{rc.Item1},{rc.Item2}:{table.Cells(rc.Item1, rc.Item2).SpanRows}")
                            Next
                            Return found
                        End Function

        Assert.Equal({"4,3:6", "6,4:4"}, lineCells({0, 1, 2, 0})) ' line 4 closes levels 2 and 1
        Assert.Equal({"4,3:6", "6,4:2"}, lineCells({0, 2, 1, 0})) ' line 2 opens levels 1 and 2, line 3 closes 2
    End Sub

    ' Printing that starts inside an outline (its start line is not printed): the lines within it still get the
    ' Connection kind.
    <Fact>
    Public Sub LinesInsideAnOutlineWhoseStartIsNotPrintedGetTheConnectionKind()
        Dim fonts As New clsFonts With {.ColorMode = True}
        fonts.CurrentFontItems.Add(FontItem("TOKEN_RESERVED", 10, "Blue"))
        Dim doc As New S1PrintDocument(fonts, False)
        Dim kinds As New List(Of BasPrintPreviewMain.enOutlineKind)

        Dim dialogs = DialogsShownBy(
            Sub()
                Dim src As New S1RenderSourceCode(doc)
                src.OutlinesByStartLineNumber = New SortedList From {{1, New Outline With {.StartLine = 1, .EndLine = 6, .IsExpanded = True}}}
                For line = 3 To 4
                    src.CurrentLineNumber = line
                    src.AppendText("x", doc.getStyle(enFonts.TOKEN_Source_Code))
                    kinds.Add(src.CurrentOutlineKind)
                    src.NewLine()
                Next
            End Sub)

        Assert.Empty(dialogs)
        Assert.Equal({"Connection", "Connection"}, kinds.Select(Function(k) k.ToString()))
    End Sub

    ' The rich-text path restyles one font item per word with the colours the code window's copy names (RgbColor):
    ' the editor's white background is printed as no background, and the style built for it is found again.
    <Fact>
    Public Sub AWordOnTheEditorsWhiteBackgroundGetsItsColourStyleWithoutAnError()
        Dim doc As New S1PrintDocument(New clsFonts With {.ColorMode = True}, False)
        Dim src As New S1RenderSourceCode(doc)
        Dim word = FontItem("Comment", 10, "Blue")
        word.Background = "White"
        Dim first As Style = Nothing, again As Style = Nothing

        Dim dialogs = DialogsShownBy(
            Sub()
                first = src.getStyle(word, True)
                again = src.getStyle(word, True)
            End Sub)

        Assert.Empty(dialogs)
        Assert.NotNull(first)
        Assert.Equal(Color.Blue, first.TextColor)
        Assert.Equal(Color.Transparent, first.BackColor)
        Assert.Same(first, again)
    End Sub

    ' The colour overload finds the style SetStyles built with those colours, whatever its font; a hex colour and a
    ' white background are read as the font items' colours are.
    <Fact>
    Public Sub TheColourOverloadOfGetStyleFindsTheStyleBuiltWithThoseColours()
        Dim fonts As New clsFonts With {.ColorMode = True}
        fonts.CurrentFontItems.Add(FontItem("TOKEN_RESERVED", 10, "Blue"))
        fonts.CurrentFontItems.Add(FontItem("Column", 8, "#000080"))
        Dim doc As New S1PrintDocument(fonts, False)
        Dim blue As Style = Nothing, navy As Style = Nothing

        Dim dialogs = DialogsShownBy(
            Sub()
                blue = doc.getStyle("Blue", "White", False, True)
                navy = doc.getStyle("#000080", "Default", False, True)
            End Sub)

        Assert.Empty(dialogs)
        Assert.Same(doc.getStyle(enFonts.TOKEN_Source_Code), blue) ' no TOKEN_Source_Code item: TOKEN_RESERVED's style
        Assert.Same(doc.getStyle(enFonts.Column), navy)
    End Sub

    ' Each numbered line asks for the line-number style by its font name (OutlineRenderer.RenderLineNumber). Under a
    ' culture whose upper case of "i" is not "I", the name still finds the style its font item was stored under.
    <Fact>
    Public Sub UnderATurkishCultureTheLineNumberStyleIsStillFound()
        Dim saved = Threading.Thread.CurrentThread.CurrentCulture
        Threading.Thread.CurrentThread.CurrentCulture = New Globalization.CultureInfo("tr-TR")
        Try
            Dim fonts As New clsFonts With {.ColorMode = True}
            fonts.CurrentFontItems.Add(FontItem("line_number", 8, "Gray"))
            Dim src As New S1RenderSourceCode(New S1PrintDocument(fonts, False))
            Dim numberStyle As Style = Nothing

            Dim dialogs = DialogsShownBy(Sub() numberStyle = src.getStyle(enFonts.line_number))

            Assert.Empty(dialogs)
            Assert.Equal(Color.Gray, numberStyle.TextColor)
        Finally
            Threading.Thread.CurrentThread.CurrentCulture = saved
        End Try
    End Sub

    <Fact>
    Public Sub GridColumnFormatsSetWidthAndAlignmentAndFillCellsFillsRowsBelowTheHeadings()
        Dim area As New S1RenderArea(New S1PrintDocument())
        Dim grid As New S1RenderGrid(area)
        grid.ColumnFormats("<2|>1.5cm", ":~.5")
        grid.ColumnHeadings("Name|Size|!Kind")
        grid.FillCells("a", "b", "c")
        grid.CurrentRowIndex += 1 ' as ProjectReportBuilder moves on to the next row
        grid.CurrentColumnIndex = 0
        grid.FillCells("d|e|f" & vbLf & "g|h|i") ' one row per RowSeparator piece
        ' Another ColumnSeparator joins and splits the texts of AppendCellText and FillCells.
        Dim other As New S1RenderGrid(area) With {.ColumnSeparator = ";"c}
        other.AppendCellText("a", "b")
        other.CurrentColumnIndex = 0
        other.FillCells("c", "d")
        Assert.Equal({"a", "b", "c", "d"}, From r In {0, 1} From c In {0, 1} Select CType(other.Cells(r, c).RenderObject, RenderText).Text)

        Assert.Equal({2.0, 1.5, 0.5}, {0, 1, 2}.Select(Function(c) Math.Round(grid.Cols(c).Width.ConvertUnit(UnitTypeEnum.Cm), 6)))
        Assert.Equal({"Left", "Right", "Center"}, {0, 1, 2}.Select(Function(c) grid.Cols(c).Style.TextAlignHorz.ToString()))
        Assert.Equal(90, grid.Cols(2).Style.TextAngle)
        Assert.False(grid.Cols(2).Style.WordWrap)

        ' Row 0 is the heading row ColumnFormats inserted; "!" turns a heading and is dropped.
        Assert.Same(grid.HeaderStyle, grid.RowGroups(0, 1).Style.Parent)
        Dim kind = Assert.IsType(Of RenderText)(grid.Cells(0, 2).RenderObject)
        Assert.Equal("Kind", kind.Text)
        Assert.Equal(90, kind.Style.TextAngle)

        Assert.Equal(4, grid.Rows.Count)
        Dim cell = Function(r As Integer, c As Integer) CType(grid.Cells(r, c).RenderObject, RenderText)
        Assert.Equal({"a", "b", "c", "d", "e", "f", "g", "h", "i"}, From r In {1, 2, 3} From c In {0, 1, 2} Select cell(r, c).Text)
        Assert.Same(grid.TextStyle, cell(1, 0).Style.Parent)
        ' 1 mm of padding on the aligned side of left- and right-aligned columns.
        Assert.Equal(0.1, cell(2, 0).Style.Padding.Left.ConvertUnit(UnitTypeEnum.Cm), 6)
        Assert.Equal(0.1, cell(2, 1).Style.Padding.Right.ConvertUnit(UnitTypeEnum.Cm), 6)
    End Sub

    <Fact>
    Public Sub GridInsertRowAddsAnEmptyRowAfterTheLastRowAndWorksOnAnEmptyGrid()
        Dim area As New S1RenderArea(New S1PrintDocument())
        Dim grid As New S1RenderGrid(area)
        grid.AppendCellText("a", "b")
        grid.CurrentRowIndex = 1
        grid.CurrentColumnIndex = 0
        grid.AppendCellText("c", "d")
        grid.InsertRow()

        Assert.Equal(3, grid.Rows.Count)
        Assert.Equal("c", CType(grid.Cells(1, 0).RenderObject, RenderText).Text)
        Assert.Null(grid.Cells(2, 0).RenderObject)

        Dim empty As New S1RenderGrid(area)
        empty.InsertRow()
        Assert.Equal(1, empty.Rows.Count)
    End Sub

    <Fact>
    Public Sub StringHelpersSubstringIgnoresCaseAndGivesEmptyForAMissingNeedleReverseStringReverses()
        Assert.Equal("value", BasPrintPreviewMain.SubstringAfter("key::value", "::"))
        Assert.Equal("b", BasPrintPreviewMain.SubstringAfter("aXb", "x"))
        Assert.Equal("", BasPrintPreviewMain.SubstringAfter("key=value", ";"))
        Assert.Equal("key", BasPrintPreviewMain.SubstringBefore("key=value", "="))
        Assert.Equal("", BasPrintPreviewMain.SubstringBefore("key=value", ";"))
        Assert.Equal("cba", BasPrintPreviewMain.ReverseString("abc"))
        Assert.Equal("a", BasPrintPreviewMain.ReverseString("a"))
    End Sub

End Class
