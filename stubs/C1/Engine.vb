' Stand-in of the ComponentOne preview library, written from the project's calls.
' Measuring (System.Drawing), laying the body out into pages, and drawing the pages. All in twips.
Imports System.Text.RegularExpressions

Namespace C1.C1Preview

    Friend Class Piece
        Friend Text As String, Style As Style, X, Y, W, H As Single
    End Class

    Friend Class TextLay
        Friend Pieces As New List(Of Piece), Height, MaxW As Double
    End Class

    Friend Class Geo
        Friend ColX() As Double, RowH() As Double
    End Class

    Friend Module Engine
        Friend ReadOnly Fmt As New StringFormat(StringFormat.GenericTypographic) With {
            .FormatFlags = StringFormatFlags.MeasureTrailingSpaces Or StringFormatFlags.NoWrap Or StringFormatFlags.NoClip}
        Private ReadOnly Mg As Graphics = Graphics.FromImage(New Bitmap(1, 1))

        Private Function TextWidth(s As String, f As Font) As Double
            SyncLock Mg
                Return Mg.MeasureString(s, f, PointF.Empty, Fmt).Width
            End SyncLock
        End Function

        Private Function LineHeight(f As Font) As Double
            Return f.FontFamily.GetLineSpacing(f.Style) * f.Size / f.FontFamily.GetEmHeight(f.Style)
        End Function

        Friend Function Share(a As Integer) As Double
            Return If(a = 1, 0.5, If(a = 2, 1.0, 0.0))
        End Function

        ''' <summary>Breaks the text runs into lines of width w (words move to the next line).</summary>
        Friend Function TextLayout(ro As RenderObject, w As Double) As TextLay
            Dim st = ro.Style, r As New TextLay, wrap = st.WordWrap AndAlso st.TextAngle = 0
            If st.TextAngle <> 0 Then w = 1.0E+9
            Dim line As New List(Of Piece), x, lh, y As Double
            Dim align = If(w < 1.0E+8, Share(st.TextAlignHorz), 0)
            Dim flush = Sub()
                            For Each p In line : p.X += CSng((w - x) * align) : p.Y = CSng(y) : Next
                            r.MaxW = Math.Max(r.MaxW, x) : y += lh : line.Clear() : x = 0 : lh = 0
                        End Sub
            For Each run In ro.Runs()
                Dim f = run.Value.WorldFont(), h = LineHeight(f) * run.Value.LineSpacing / 100
                lh = Math.Max(lh, h)
                For Each m As Match In Regex.Matches(run.Key, "\r?\n|[^ \r\n]+ *| +")
                    If m.Value.EndsWith(vbLf) Then flush() : lh = h : Continue For
                    Dim tw = TextWidth(m.Value, f)
                    If wrap AndAlso x > 0 AndAlso x + TextWidth(m.Value.TrimEnd(), f) > w Then flush() : lh = h
                    Dim p As New Piece With {.Text = m.Value, .Style = run.Value, .X = CSng(x), .W = CSng(tw), .H = CSng(h)}
                    line.Add(p) : r.Pieces.Add(p) : x += tw : lh = Math.Max(lh, h)
                Next
            Next
            If line.Count > 0 OrElse lh > 0 Then flush()
            r.Height = y
            Return r
        End Function

        Friend Function NaturalTextWidth(ro As RenderObject) As Double
            Dim s = ro.Style, t = TextLayout(ro, 1.0E+9)
            Return If(s.TextAngle <> 0, t.Height, t.MaxW) + s.Pad(0) + s.Pad(2) + ro.Indent
        End Function

        ''' <summary>Width the object takes out of w.</summary>
        Friend Function NaturalWidth(ro As RenderObject, w As Double) As Double
            If Not ro.Width.IsEmpty Then Return ro.Width.Tw
            Dim p = ro.Style.Pad(0) + ro.Style.Pad(2)
            Return Math.Min(w, ro.ContentWidth(w - p) + p)
        End Function

        ''' <summary>Height of the object laid out in width w, padding included.</summary>
        Friend Function Measure(ro As RenderObject, w As Double) As Double
            If Not ro.Height.IsEmpty Then Return ro.Height.Tw
            Dim s = ro.Style
            Dim iw = Math.Max(0, If(ro.Width.IsEmpty, w, ro.Width.Tw) - s.Pad(0) - s.Pad(2) - ro.Indent)
            Dim h As Double
            If ro.Runs() IsNot Nothing Then
                Dim t = TextLayout(ro, iw)
                h = If(s.TextAngle <> 0, t.MaxW, t.Height)
            ElseIf TypeOf ro Is RenderTable Then
                h = Geometry(CType(ro, RenderTable), iw).RowH.Sum()
            Else
                h = ro.ContentHeight(iw)
            End If
            Return h + s.Pad(1) + s.Pad(3)
        End Function

        Friend Function Inner(ro As RenderObject, b As RectangleF) As RectangleF
            Dim s = ro.Style
            Return RectangleF.FromLTRB(CSng(b.Left + s.Pad(0) + ro.Indent), CSng(b.Top + s.Pad(1)), CSng(b.Right - s.Pad(2)), CSng(b.Bottom - s.Pad(3)))
        End Function

        Friend Function CellPad(c As TableCell, i As Integer) As Double
            Dim t = c.Table
            Return If(If(If(c.CellStyle.PadOf(i), t.ColL(c.Col).CellStyle.PadOf(i)), t.CellStyle.PadOf(i)), 0)
        End Function

        ''' <summary>Column edges and row heights of a table of width w.</summary>
        Friend Function Geometry(t As RenderTable, w As Double) As Geo
            Dim n = t.ColL.Count, rows = t.RowL.Count, g As New Geo
            Dim total = If(t.Width.IsEmpty, w, t.Width.Tw) - t.Style.Pad(0) - t.Style.Pad(2)
            Dim fixedSum = t.ColL.Where(Function(c) Not c.Width.IsEmpty).Sum(Function(c) c.Width.Tw)
            Dim autos = t.ColL.Where(Function(c) c.Width.IsEmpty).Count()
            ReDim g.ColX(n) : ReDim g.RowH(Math.Max(rows, 1) - 1)
            For i = 0 To n - 1
                g.ColX(i + 1) = g.ColX(i) + If(t.ColL(i).Width.IsEmpty, Math.Max(0, (total - fixedSum) / autos), t.ColL(i).Width.Tw)
            Next
            Dim fixedRow = t.RowL.Select(Function(r) Not r.Height.IsEmpty).ToArray()
            For r = 0 To rows - 1
                If fixedRow(r) Then g.RowH(r) = t.RowL(r).Height.Tw
            Next
            For Each c In t.CellMap.Values.Where(Function(x) x.RenderObject IsNot Nothing).OrderBy(Function(x) x.SpanRows)
                Dim last = Math.Min(c.Row + c.SpanRows, rows) - 1
                Dim cw = g.ColX(Math.Min(c.Col + c.SpanCols, n)) - g.ColX(c.Col) - CellPad(c, 0) - CellPad(c, 2)
                Dim ch = Measure(c.RenderObject, NaturalWidth(c.RenderObject, cw)) + CellPad(c, 1) + CellPad(c, 3)
                Dim sum = 0.0
                For r = c.Row To last : sum += g.RowH(r) : Next
                If ch <= sum Then Continue For
                For r = last To c.Row Step -1
                    If Not fixedRow(r) Then g.RowH(r) += ch - sum : Exit For
                Next
            Next
            Return g
        End Function

        Friend Function CellRect(f As RenderTableFragment, c As TableCell) As RectangleF
            Dim y0 = Single.MaxValue, y1 = Single.MinValue
            For r = c.Row To c.Row + c.SpanRows - 1
                If f.Tops.ContainsKey(r) Then y0 = Math.Min(y0, f.Tops(r)) : y1 = Math.Max(y1, f.Tops(r) + f.Hts(r))
            Next
            Return RectangleF.FromLTRB(f.ColX(c.Col), y0, f.ColX(Math.Min(c.Col + c.SpanCols, f.ColX.Length - 1)), y1)
        End Function

        ' ---- drawing ----

        Private Sub Fill(g As Graphics, c As Object, r As RectangleF)
            If c Is Nothing OrElse CType(c, Color).A = 0 Then Return
            Using b As New SolidBrush(CType(c, Color)) : g.FillRectangle(b, r) : End Using
        End Sub

        Private Sub DrawBorders(g As Graphics, s As Style, r As RectangleF)
            For i = 0 To 3
                Dim l = s.Border(i)
                If l Is Nothing OrElse l.Color.A = 0 Then Continue For
                Using p = l.MakePen()
                    Select Case i
                        Case 0 : g.DrawLine(p, r.Left, r.Top, r.Left, r.Bottom)
                        Case 1 : g.DrawLine(p, r.Left, r.Top, r.Right, r.Top)
                        Case 2 : g.DrawLine(p, r.Right, r.Top, r.Right, r.Bottom)
                        Case 3 : g.DrawLine(p, r.Left, r.Bottom, r.Right, r.Bottom)
                    End Select
                End Using
            Next
        End Sub

        Friend Sub DrawFragment(g As Graphics, f As RenderFragment)
            Dim ro = f.RenderObject
            If ro IsNot Nothing Then
                Fill(g, ro.Style.Find("BackColor"), f.Bounds)
                If TypeOf f Is RenderTableFragment Then DrawTable(g, CType(f, RenderTableFragment))
                If Not f.Continued OrElse TypeOf ro Is RenderShapeBase Then ro.Draw(g, f)
            End If
            For Each c In f.Children : DrawFragment(g, c) : Next
            If ro IsNot Nothing Then DrawBorders(g, ro.Style, f.Bounds)
        End Sub

        Private Sub DrawTable(g As Graphics, f As RenderTableFragment)
            Dim t = f.RenderObject, n = f.ColX.Length - 1, x0 = f.ColX(0), x1 = f.ColX(n)
            For Each r In f.RowList
                Dim band As New RectangleF(x0, f.Tops(r), x1 - x0, f.Hts(r))
                For Each gr In t.Groups.Where(Function(q) r >= q.Start AndAlso r < q.Start + q.Count)
                    Fill(g, gr.Style.Find("BackColor"), band)
                Next
                Fill(g, t.RowL(r).Style.Find("BackColor"), band)
            Next
            Dim grid = t.Style.Grid(), seen As New HashSet(Of TableCell)
            For Each r In f.RowList
                For c = 0 To n - 1
                    Dim cell = t.Covering(r, c)
                    If cell IsNot Nothing AndAlso Not seen.Add(cell) Then Continue For
                    Dim rc = If(cell Is Nothing, New RectangleF(f.ColX(c), f.Tops(r), f.ColX(c + 1) - f.ColX(c), f.Hts(r)), CellRect(f, cell))
                    If cell IsNot Nothing Then Fill(g, If(cell.Style.Find("BackColor"), cell.CellStyle.Find("BackColor")), rc)
                    If grid IsNot Nothing Then Using p = grid.MakePen() : g.DrawRectangle(p, rc.X, rc.Y, rc.Width, rc.Height) : End Using
                    If cell IsNot Nothing Then DrawBorders(g, cell.Style, rc)
                Next
            Next
            For c = 0 To n - 1
                DrawBorders(g, t.ColL(c).Style, RectangleF.FromLTRB(f.ColX(c), f.Bounds.Top, f.ColX(c + 1), f.Bounds.Bottom))
            Next
        End Sub

        Friend Sub DrawText(g As Graphics, ro As RenderObject, f As RenderFragment)
            Dim r = Inner(ro, f.Bounds), st = ro.Style
            Dim t = TextLayout(ro, r.Width)
            Dim s = g.Save()
            If st.TextAngle <> 0 Then
                g.TranslateTransform(r.Left, r.Bottom) : g.RotateTransform(CSng(-st.TextAngle))
            Else
                g.TranslateTransform(r.Left, CSng(r.Top + Math.Max(0, r.Height - t.Height) * Share(st.TextAlignVert)))
            End If
            For Each p In t.Pieces
                If p.Style IsNot st Then Fill(g, p.Style.Find("BackColor"), New RectangleF(p.X, p.Y, p.W, p.H))
                Using b As New SolidBrush(p.Style.TextColor)
                    g.DrawString(p.Text, p.Style.WorldFont(), b, p.X, p.Y, Fmt)
                End Using
            Next
            g.Restore(s)
        End Sub
    End Module

    ''' <summary>Lays a document's body out top to bottom into pages (and columns).</summary>
    Friend Class Layouter
        Private Const Gap As Double = 360
        Private ReadOnly _doc As C1PrintDocument, _anchors As System.Collections.Generic.Dictionary(Of String, Integer), _first As Integer
        Private ReadOnly _pages As New List(Of PreviewPage), _stack As New List(Of RenderFragment), _placed As New HashSet(Of RenderObject)
        Private _page As PreviewPage, _layout As PageLayout
        Private _top, _bottom, _colLeft, _colW, _y As Double, _col, _cols As Integer, _empty, _pending As Boolean

        Friend Sub New(doc As C1PrintDocument, anchors As System.Collections.Generic.Dictionary(Of String, Integer), first As Integer)
            _doc = doc : _anchors = anchors : _first = first
        End Sub

        Friend Function Run() As List(Of PreviewPage)
            _layout = _doc.PageLayout
            StartPage()
            For Each c In _doc.Body.Children.ToList() : Flow(c, 0, _colW) : Next
            Return _pages
        End Function

        Private Function Current() As RenderFragment
            Return If(_stack.Count = 0, _page.Root, _stack(_stack.Count - 1))
        End Function

        Private Sub StartPage()
            Dim d = _doc.PageLayout, ps = If(_layout.PageSettings, d.PageSettings)
            _page = New PreviewPage(ps.Width.Tw, ps.Height.Tw, _anchors)
            _pages.Add(_page)
            Dim l = ps.LeftMargin.Tw, t = ps.TopMargin.Tw, w = _page.Width - l - ps.RightMargin.Tw, b = _page.Height - ps.BottomMargin.Tw
            Dim first = _pages.Count = 1
            Dim wm = If(_layout.Watermark, d.Watermark), ov = If(_layout.Overlay, d.Overlay)
            Dim hd = If(_layout.PageHeader, d.PageHeader), ft = If(_layout.PageFooter, d.PageFooter)
            If wm IsNot Nothing Then Fixed(wm, _page.Under, l, t, w)
            If hd IsNot Nothing AndAlso (Not first OrElse _doc.PageLayouts.PrintHeaderOnFirstPage) Then t += Fixed(hd, _page.Root, l, t, w)
            If ft IsNot Nothing AndAlso (Not first OrElse _doc.PageLayouts.PrintFooterOnFirstPage) Then
                ft.Doc = If(ft.Container Is Nothing, _doc, Nothing)
                Dim h = Measure(ft, w) + ft.Style.Pad(1, True) + ft.Style.Pad(3, True)
                Fixed(ft, _page.Root, l, b - h, w) : b -= h
            End If
            If ov IsNot Nothing Then Fixed(ov, _page.Over, l, t, w)
            _top = t : _bottom = b : _y = t : _colLeft = l : _col = 0 : _empty = True
            _cols = Math.Max(1, If(_layout.Columns.Count > 0, _layout.Columns.Count, d.Columns.Count))
            _colW = (w - Gap * (_cols - 1)) / _cols
        End Sub

        ''' <summary>Moves on to the next column, or the next page; open containers continue there.</summary>
        Private Sub NextArea(Optional newPage As Boolean = False)
            For Each f In _stack : f.Bounds.Height = CSng(_y - f.Bounds.Top) : Next
            Dim oldLeft = _colLeft
            If Not newPage AndAlso _col < _cols - 1 Then
                _col += 1 : _colLeft += _colW + Gap : _y = _top : _empty = True
            Else
                StartPage()
            End If
            Dim parent = _page.Root
            For i = 0 To _stack.Count - 1
                Dim o = _stack(i)
                _stack(i) = New RenderFragment(o.RenderObject, parent, _page, New RectangleF(CSng(o.Bounds.X + _colLeft - oldLeft), CSng(_top), o.Bounds.Width, 0))
                parent = _stack(i)
            Next
        End Sub

        Private Sub Touch(ro As RenderObject)
            If Not _placed.Add(ro) Then Return
            ro.Frags.Clear()
            For Each a In ro.Anchors
                If a.Name IsNot Nothing Then _anchors(a.Name) = _first + _pages.Count
            Next
        End Sub

        Private Function AlignOffset(ro As RenderObject, w As Double, nw As Double) As Double
            Dim a = ro.Style.FlowAlign
            If a = 0 AndAlso ro.Container IsNot Nothing Then a = ro.Container.Style.FlowAlignChildren
            Return Math.Max(0, w - nw) * Share(a - 1)
        End Function

        Private Function Fixed(ro As RenderObject, parent As RenderFragment, x As Double, y As Double, w As Double) As Double
            If ro.Container Is Nothing AndAlso ro.Cell Is Nothing Then ro.Doc = _doc
            Dim s = ro.Style, sw = w - s.Pad(0, True) - s.Pad(2, True)
            Dim nw = NaturalWidth(ro, sw), h = Measure(ro, nw)
            Place(ro, parent, x + s.Pad(0, True) + AlignOffset(ro, sw, nw), y + s.Pad(1, True), nw, h)
            Return s.Pad(1, True) + h + s.Pad(3, True)
        End Function

        Private Sub Flow(ro As RenderObject, x As Double, w As Double)
            ro.Prepare()
            Dim lc = TryCast(ro.LayoutChangeBefore, LayoutChangeNewPage), saved = _layout
            If lc IsNot Nothing Then
                _layout = If(lc.PageLayout, _layout)
                If _empty AndAlso _col = 0 Then _pages.Remove(_page)
                NextArea(True)
            End If
            If ro.BreakBefore = BreakEnum.Page OrElse _pending Then
                _pending = False
                If Not _empty Then NextArea(True)
            End If
            Dim s = ro.Style
            _y += s.Pad(1, True) : x += s.Pad(0, True) : w -= s.Pad(0, True) + s.Pad(2, True)
            If TypeOf ro Is RenderTable AndAlso ro.Height.IsEmpty Then
                FlowTable(CType(ro, RenderTable), x, w)
            ElseIf TypeOf ro Is RenderArea AndAlso ro.Height.IsEmpty Then
                Dim aw = NaturalWidth(ro, w)
                x += AlignOffset(ro, w, aw)
                Touch(ro)
                _stack.Add(New RenderFragment(ro, Current(), _page, New RectangleF(CSng(_colLeft + x), CSng(_y), CSng(aw), 0)))
                _y += s.Pad(1)
                For Each c In ro.Children.ToList() : Flow(c, x + s.Pad(0) + ro.Indent, aw - s.Pad(0) - s.Pad(2) - ro.Indent) : Next
                _y += s.Pad(3)
                Dim f = _stack(_stack.Count - 1)
                f.Bounds.Height = CSng(_y - f.Bounds.Top)
                _stack.RemoveAt(_stack.Count - 1)
            Else
                Dim nw = NaturalWidth(ro, w), h = Measure(ro, nw)
                ' A text or other leaf object is moved whole to the next column or page and is
                ' never split, so one taller than the whole area still starts at the top and runs
                ' past the bottom margin; C1 can split such an object across pages.
                If _y + h > _bottom AndAlso Not _empty Then NextArea()
                Place(ro, Current(), _colLeft + x + AlignOffset(ro, w, nw), _y, nw, h)
                _y += h
                If h > 0 Then _empty = False
            End If
            _y += s.Pad(3, True)
            If ro.BreakAfter = BreakEnum.Page Then _pending = True
            If lc IsNot Nothing AndAlso lc.Nested Then _layout = saved
        End Sub

        ''' <summary>Places an object (and what it holds) at a fixed spot, without page breaks.</summary>
        Private Function Place(ro As RenderObject, parent As RenderFragment, x As Double, y As Double, w As Double, h As Double) As RenderFragment
            x += ro.X.Tw : y += ro.Y.Tw
            Dim t = TryCast(ro, RenderTable)
            If t IsNot Nothing Then Return TableFrag(t, parent, x, y, w, Geometry(t, w), Enumerable.Range(0, t.RowL.Count).ToList(), 0, 0)
            Touch(ro)
            Dim f As New RenderFragment(ro, parent, _page, New RectangleF(CSng(x), CSng(y), CSng(w), CSng(h)))
            If TypeOf ro Is RenderArea Then
                Dim s = ro.Style, cy = y + s.Pad(1), cx = x + s.Pad(0) + ro.Indent, cw = w - s.Pad(0) - s.Pad(2) - ro.Indent
                For Each c In ro.Children
                    Dim cs = c.Style, sw = cw - cs.Pad(0, True) - cs.Pad(2, True)
                    cy += cs.Pad(1, True)
                    Dim nw = NaturalWidth(c, sw), ch = Measure(c, nw)
                    Place(c, f, cx + cs.Pad(0, True) + AlignOffset(c, sw, nw), cy, nw, ch)
                    cy += ch + cs.Pad(3, True)
                Next
            End If
            Return f
        End Function

        Private Function TableFrag(t As RenderTable, parent As RenderFragment, x As Double, y As Double, w As Double, geo As Geo,
                                   rows As List(Of Integer), nh As Integer, nf As Integer) As RenderTableFragment
            Touch(t)
            Dim f As New RenderTableFragment(t, parent, _page, New RectangleF(CSng(x), CSng(y), CSng(w), 0)) With {.H = nh, .F = nf}
            Dim cy = y + t.Style.Pad(1), cx = x + t.Style.Pad(0)
            f.ColX = geo.ColX.Select(Function(v) CSng(cx + v)).ToArray()
            For Each r In rows
                f.RowList.Add(r) : f.Tops(r) = CSng(cy) : f.Hts(r) = CSng(geo.RowH(r)) : cy += geo.RowH(r)
            Next
            f.Bounds.Height = CSng(cy + t.Style.Pad(3) - y)
            Dim seen As New HashSet(Of TableCell)
            For Each r In rows
                For c = 0 To t.ColL.Count - 1
                    Dim cell = t.Covering(r, c)
                    If cell Is Nothing OrElse cell.RenderObject Is Nothing OrElse Not seen.Add(cell) Then Continue For
                    Dim rc = CellRect(f, cell)
                    Dim p0 = CellPad(cell, 0), p1 = CellPad(cell, 1)
                    Dim cf = Place(cell.RenderObject, f, rc.X + p0, rc.Y + p1, rc.Width - p0 - CellPad(cell, 2), rc.Height - p1 - CellPad(cell, 3))
                    cf.Continued = Not f.Tops.ContainsKey(cell.Row)
                Next
            Next
            Return f
        End Function

        Private Sub FlowTable(t As RenderTable, x As Double, w As Double)
            Dim geo = Geometry(t, w), rows = t.RowL.Count
            Dim tw = If(t.Width.IsEmpty, w, t.Width.Tw)
            x += AlignOffset(t, w, tw)
            Dim hdr = (From g In t.Groups Where g.PageHeader From r In Enumerable.Range(g.Start, g.Count) Where r < rows Select r).Distinct().OrderBy(Function(r) r).ToList()
            Dim ftr = (From g In t.Groups Where g.PageFooter From r In Enumerable.Range(g.Start, g.Count) Where r < rows AndAlso Not hdr.Contains(r) Select r).Distinct().OrderBy(Function(r) r).ToList()
            Dim body = Enumerable.Range(0, rows).Where(Function(r) Not hdr.Contains(r) AndAlso Not ftr.Contains(r)).ToList()
            Dim fixedH = hdr.Sum(Function(r) geo.RowH(r)) + ftr.Sum(Function(r) geo.RowH(r)) + t.Style.Pad(1) + t.Style.Pad(3)
            ' No break before a row that a cell or a kept-together row group runs into.
            Dim noBreak(rows) As Boolean
            For Each c In t.CellMap.Values.Where(Function(q) q.SpanRows > 1 AndAlso q.RenderObject IsNot Nothing AndAlso q.RenderObject.SplitVertBehavior <> SplitBehaviorEnum.SplitIfNeeded)
                For r = c.Row + 1 To Math.Min(c.Row + c.SpanRows, rows) - 1 : noBreak(r) = True : Next
            Next
            For Each g In t.Groups.Where(Function(q) q.SplitBehavior <> 0 AndAlso q.SplitBehavior <> SplitBehaviorEnum.SplitIfNeeded)
                For r = g.Start + 1 To Math.Min(g.Start + g.Count, rows) - 1 : noBreak(r) = True : Next
            Next
            Dim i = 0
            Do
                Dim room = _bottom - _y - fixedH, k = i, acc = 0.0, best = i
                While k < body.Count AndAlso acc + geo.RowH(body(k)) <= room + 0.01
                    acc += geo.RowH(body(k)) : k += 1
                    If k = body.Count OrElse Not noBreak(body(k)) Then best = k
                End While
                If best = i AndAlso i < body.Count Then
                    If Not _empty Then NextArea() : Continue Do
                    best = Math.Max(k, i + 1)
                End If
                Dim f = TableFrag(t, Current(), _colLeft + x, _y, tw, geo, hdr.Concat(body.Skip(i).Take(best - i)).Concat(ftr).ToList(), hdr.Count, ftr.Count)
                _y += f.Bounds.Height
                If f.Bounds.Height > 0 Then _empty = False
                i = best
                If i >= body.Count Then Exit Do
                NextArea()
            Loop
        End Sub
    End Class

End Namespace
