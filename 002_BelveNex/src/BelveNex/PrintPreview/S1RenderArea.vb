' Builds and draws the parts of a print preview document with the C1Preview object model.
' S1RenderArea wraps an S1PrintDocument and a child style made from that document's style. It
' measures text by adding a RenderText to the document body for a moment and removing it again. It
' also builds three-part header and footer tables from pipe-separated strings, and appends
' paragraphs and rule lines. Three RenderRectangle subclasses draw custom shapes in DrawShape: a
' bracket-shaped connection line, a one-letter label that draws only while a shared flag in
' BasPrintPreviewMain stays on, and a continuation marker with an arrowhead. The line and the
' marker take their colour from the UserData of their own render object. S1RenderDivider only
' holds a divider kind, colour and thickness.
Imports C1.C1Preview.Data
Imports System.ComponentModel
Imports System.Drawing
Imports System.Drawing.Drawing2D
Imports C1.C1Preview
Imports C1.C1Preview.Text

Namespace BelveNex.PrintPreview

    ''' <summary>
    ''' The Paragraph overloads append to this area's own Children. CalcHeight, CalcText, RenderLine
    ''' and SetPageHeaderFooter go through m_doc, so they need a document from the second
    ''' constructor or from the S1PrintDocument property.
    ''' </summary>
    Public Class S1RenderArea
        Inherits RenderArea

        ''' <summary>
        ''' Leaves m_doc and m_style as Nothing, so assign S1PrintDocument before measuring or
        ''' rendering lines.
        ''' </summary>
        Public Sub New()

        End Sub

        Public Sub New(ByVal doc As S1PrintDocument)
            m_doc = doc
            ' Creates a new style under the document's style and keeps it as the style that
            ' TextHeight and TextWidth measure with.
            m_style = m_doc.Style.Children.Add
        End Sub

        <Description("Returns the height a string in twips.")>
        Public Function CalcHeight(ByVal Text As String, ByVal TextStyle As C1.C1Preview.Style) As Double

            Dim tf As StringFormat
            Dim sz As SizeD
            Dim rt As RenderText

            tf = StringFormat.GenericTypographic
            rt = New RenderText(Text, TextStyle)
            m_doc.Body.Children.Add(rt)
            sz = rt.CalcSize(CType("1cm", Unit), CType("1cm", Unit))
            m_doc.Body.Children.Remove(rt)
            Return sz.Height

        End Function

        <Description("Returns the width of a string in twips.")>
        Public Function CalcText(ByVal Text As String, ByVal TextStyle As C1.C1Preview.Style) As Double

            Dim tf As StringFormat
            Dim sz As SizeD
            Dim rt As RenderText
            Dim r As Double

            tf = StringFormat.GenericTypographic
            Try
                rt = New RenderText(Text, TextStyle)
                m_doc.Body.Children.Add(rt)
                sz = rt.CalcSize(CType("1cm", Unit), CType("1cm", Unit))
                m_doc.Body.Children.Remove(rt)
                rt = Nothing
                r = sz.Width
            Catch ex As Exception
                MsgBox("Error." & Text & vbTab & ex.ToString, vbInformation)
            End Try
            Return r

        End Function

        ''' <summary>
        ''' Splits FooterText on '|' into left, centre and right cells. For example, "Report|Page
        ''' 1|Draft" puts "Report" left-aligned, "Page 1" centred and "Draft" right-aligned. Any
        ''' other number of parts, such as text with no '|', returns the empty 1x3 table with no
        ''' style parent.
        ''' </summary>
        Public Function CreatePageFooter(ByVal FooterText As String, ByVal style As C1.C1Preview.Style) As RenderTable

            Dim rt As New RenderTable(1, 3)
            Dim vSplit() As String
            vSplit = FooterText.Split("|"c)
            If vSplit.Length = 3 Then
                rt.Cells(0, 0).Text = vSplit(0)
                rt.Cells(0, 1).Text = vSplit(1)
                rt.Cells(0, 2).Text = vSplit(2)
                rt.Cells(0, 0).Style.TextAlignHorz = AlignHorzEnum.Left
                rt.Cells(0, 1).Style.TextAlignHorz = AlignHorzEnum.Center
                rt.Cells(0, 2).Style.TextAlignHorz = AlignHorzEnum.Right
                ' Both parents are set, so the table takes ambient properties such as font from
                ' the style as well as non-ambient ones such as borders.
                rt.Style.Parent = style
                rt.Style.AmbientParent = style

                If FooterText.Trim = vbNullString Then
                    'Do Nothing
                Else
                    ' Puts a 1pt dark grey rule on top of the footer, with 1mm of spacing above
                    ' it.
                    rt.Style.Borders.Top = New LineDef(CType("1pt", Unit), Color.DarkGray)    'Line
                    rt.Style.Spacing.Top = CType("1mm", Unit)         'Space Between Bottom and Line
                End If

            End If
            Return rt

        End Function

        ''' <summary>
        ''' Uses the same three-part split and alignment as CreatePageFooter, but the rule and the
        ''' 1mm spacing go below the header, and the rule is set every time the split yields three
        ''' parts.
        ''' </summary>
        Public Function CreatePageHeader(ByVal HeaderText As String, ByVal style As C1.C1Preview.Style) As RenderTable

            Dim rt As New RenderTable(1, 3)
            Dim vSplit() As String

            rt = New RenderTable(1, 2)
            vSplit = HeaderText.Split("|"c)
            If vSplit.Length = 3 Then
                rt.Cells(0, 0).Text = vSplit(0)
                rt.Cells(0, 1).Text = vSplit(1)
                rt.Cells(0, 2).Text = vSplit(2)
                rt.Cells(0, 0).Style.TextAlignHorz = AlignHorzEnum.Left
                rt.Cells(0, 1).Style.TextAlignHorz = AlignHorzEnum.Center
                rt.Cells(0, 2).Style.TextAlignHorz = AlignHorzEnum.Right
                rt.Style.Parent = style
                rt.Style.AmbientParent = style
                rt.Style.Borders.Bottom = New LineDef(CType("1pt", Unit), Color.DarkGray)
                rt.Style.Spacing.Bottom = CType("1mm", Unit)

            End If
            Return rt

        End Function

        ''' <summary>
        ''' Each Paragraph overload creates a RenderText, applies the given style and padding,
        ''' appends it to this area's Children and returns it so the caller can change it further.
        ''' Here the style goes to the RenderText constructor rather than being set as Parent and
        ''' AmbientParent.
        ''' </summary>
        <Description("Renders text at the end of current line.")>
        Public Overloads Function Paragraph(ByVal value As String, ByVal style As C1.C1Preview.Style, ByVal paddingLeft As Unit) As RenderObject
            Dim ro As New RenderText(value, style)

            With ro
                .Style.Padding.Left = paddingLeft
            End With
            Paragraph = ro
            Children.Add(ro)
        End Function

        <Description("Renders text at the end of current line.")>
        Public Overloads Function Paragraph(ByVal value As String, ByVal paddingLeft As Unit) As RenderObject
            Dim ro As New RenderText

            With ro
                .Text = value
                .Style.Padding.Left = paddingLeft
            End With
            Paragraph = ro
            Children.Add(ro)
        End Function

        <Description("Renders text at the end of current line.")>
        Public Overloads Function Paragraph(ByVal value As String) As RenderObject
            Dim ro As New RenderText
            ro.Text = value
            Paragraph = ro
            Children.Add(ro)
        End Function

        Public Overloads Function Paragraph(ByVal value As String, ByVal PaddingLeft As Unit, ByVal PaddingTop As Unit,
                                            ByVal PaddingBottom As Unit) As RenderObject
            Dim ro As New RenderText

            With ro
                .Text = value
                .Style.Padding.Left = PaddingLeft
                .Style.Padding.Top = PaddingTop
                .Style.Padding.Bottom = PaddingBottom
            End With
            Paragraph = ro
            Children.Add(ro)
        End Function

        ''' <summary>
        ''' Parent and AmbientParent both point at the given style, so the padding set here applies
        ''' on top of the inherited appearance.
        ''' </summary>
        Public Overloads Function Paragraph(ByVal value As String, ByVal style As C1.C1Preview.Style, ByVal PaddingLeft As Unit, ByVal PaddingTop As Unit,
                                            ByVal PaddingBottom As Unit) As RenderObject
            Dim ro As New RenderText

            With ro
                .Text = value
                .Style.Parent = style
                .Style.AmbientParent = style
                .Style.Padding.Left = PaddingLeft
                .Style.Padding.Top = PaddingTop
                .Style.Padding.Bottom = PaddingBottom
            End With
            Children.Add(ro)
            Paragraph = ro
        End Function

        Public Overloads Function Paragraph(ByVal text As String, ByVal style As C1.C1Preview.Style) As RenderObject
            Dim ro As New RenderText

            With ro
                .Text = text
                .Style.Parent = style
                .Style.AmbientParent = style
            End With
            Children.Add(ro)
            Paragraph = ro
        End Function

        Public Overloads Function Paragraph(ByVal text As String, ByVal style As C1.C1Preview.Style, ByVal paddingTop As Unit, ByVal paddingBottom As Unit) As RenderObject
            Dim ro As New RenderText

            With ro
                .Text = text
                .Style.Parent = style
                .Style.AmbientParent = style
                .Style.Padding.Top = paddingTop
                .Style.Padding.Bottom = paddingBottom
            End With
            Children.Add(ro)
            Paragraph = ro
        End Function

        ''' <summary>
        ''' Passes every argument unchanged to the document's own SetPageHeaderFooter.
        ''' </summary>
        Public Sub SetPageHeaderFooter(ByVal HeaderText As String, ByVal FooterText As String, ByVal Columns As Integer,
                                       ByVal ForceLandscape As Boolean, ByVal StartNewPage As Boolean)
            m_doc.SetPageHeaderFooter(HeaderText, FooterText, Columns, ForceLandscape, StartNewPage)
        End Sub

        ''' <summary>
        ''' Replaces any earlier m_Paragraph with a new RenderParagraph that uses the given style.
        ''' </summary>
        Public Sub StartParagraph(ByVal Style As C1.C1Preview.Style)
            m_Paragraph = New RenderParagraph(Style)
        End Sub

        ''' <summary>
        ''' The style used for measuring through TextHeight and TextWidth. It is Nothing after the
        ''' parameterless constructor.
        ''' </summary>
        Public Property CurrentStyle() As C1.C1Preview.Style
            Get
                Return m_style
            End Get
            Set(ByVal value As C1.C1Preview.Style)
                m_style = value
            End Set
        End Property

        ''' <summary>
        ''' Setting this does not change CurrentStyle, which stays under the earlier document's
        ''' style.
        ''' </summary>
        Public Property S1PrintDocument() As S1PrintDocument
            Get
                Return m_doc
            End Get
            Set(ByVal value As S1PrintDocument)
                m_doc = value
            End Set
        End Property

        <Description("Returns the height of a string, in twips.")>
        Default Public ReadOnly Property TextHeight(ByVal Text As String) As Double
            Get
                TextHeight = CalcHeight(Text, m_style)
            End Get
        End Property

        <Description("Returns the width of a string, in twips.")>
        Public ReadOnly Property TextWidth(ByVal Text As String) As Double
            Get
                TextWidth = CalcText(Text, m_style)
            End Get
        End Property

        ''' <summary>
        ''' Draws the line as the top border of an empty RenderTable, with the padding setting the
        ''' space above and below it. The table goes to the end of the document body, not into this
        ''' area's Children.
        ''' </summary>
        Public Sub RenderLine(ByVal color As Color, ByVal Thickness As Unit, ByVal PaddingTop As Unit, ByVal PaddingBottom As Unit)
            Dim tb As New C1.C1Preview.RenderTable

            With tb
                .Style.Padding.Top = PaddingTop
                .Style.Padding.Bottom = PaddingBottom
                .Style.Borders.Top = New LineDef(Thickness, color)
            End With
            m_doc.Body.Children.Add(tb)
        End Sub

        Private m_style As C1.C1Preview.Style
        Private m_doc As S1PrintDocument
        Private m_Paragraph As RenderParagraph
    End Class

    ''' <summary>
    ''' Draws a bracket along the right edge of its bounds. UserData must be a string holding a
    ''' thickness and a colour separated by one space, such as "2 255,0,0" or "1 Red".
    ''' </summary>
    Public Class S1RenderConnectionLine
        Inherits RenderRectangle

        Public Sub New()
            MyBase.New()
        End Sub

        ' Override to draw RenderConnectionLine.
        Protected Overrides Sub DrawShape(g As System.Drawing.Graphics, drawBoundsPx As System.Drawing.Rectangle,
                                          shapeParams As ShapeParams, pdp As PageDrawParams)
            ' The context is the fragment being drawn, and its entry in the parent's Children
            ' leads back to the RenderObject that holds UserData.
            Dim rcf As RenderFragment = TryCast(shapeParams.Context, RenderFragment)

            Dim r As Single
            Dim lineColor As Color
            Dim pn As Pen
            Dim nThickness

            Dim ro As RenderObject
            Dim rtf As RenderTableFragment = TryCast(rcf.Parent, RenderTableFragment)
            Dim st As String

            ro = rcf.Parent.Children(rcf.IndexInParent).RenderObject

            Dim str As String = ro.UserData.ToString()

            ' Part 0 becomes the pen width through Single.Parse below, and part 1 is the colour
            ' text.
            Dim vColor() As String = str.Split(" "c)
            st = vColor(1)
            nThickness = vColor(0)

            Dim ary() As String

            ' With three comma parts they are read as R,G,B, so "0,128,255" gives (0,128,255).
            ' With any other count, parts 1 to 3 are used, so "9,0,128,255" skips the first part
            ' and also gives (0,128,255). Each part must fit CByte, 0 to 255.
            If st.IndexOf(",") >= 0 Then
                ary = Split(st, ",")
                If UBound(ary) = 2 Then
                    lineColor = Color.FromArgb(CByte(ary(0)), CByte(ary(1)), CByte(ary(2)))   ' R,G,B : 1,255,255
                Else
                    lineColor = Color.FromArgb(CByte(ary(1)), CByte(ary(2)), CByte(ary(3)))   ' R,G,B : 255,255
                End If
            Else
                lineColor = Color.FromName(st)  'Color Name : Red
            End If

            Dim markerFont As New Font("", 8)

            g.DrawString(ChrW(9991), markerFont, Brushes.Transparent, New PointF(0, 0))

            ' The radius is half the line height of an 8-point font on this Graphics, so the
            ' bracket scales with device resolution. A font height of 20 pixels gives r = 10.
            r = markerFont.GetHeight(g) / 2

            Dim rc As Rectangle
            ' rc is r wide, sits against the right edge of the bounds and takes their full height.
            rc = New Rectangle(drawBoundsPx.Right - r, drawBoundsPx.Top, r, drawBoundsPx.Height)

            pn = New Pen(lineColor, Single.Parse(nThickness))

            ' Each arc lies in a 2r square whose centre is on the bounds' right edge. With right
            ' 100, top 0, height 60 and r 10, the top arc runs from (100,0) to (90,10), the line
            ' runs down x=90 from 10 to 50, and the bottom arc runs from (90,50) to (100,60).
            g.DrawArc(pn, rc.Left, rc.Top, rc.Width * 2, rc.Width * 2, -90, -90)
            g.DrawLine(pn, rc.Left, rc.Top + rc.Width, rc.Left, rc.Bottom - rc.Width)
            g.DrawArc(pn, rc.Left, rc.Bottom - rc.Width * 2, rc.Width * 2, rc.Width * 2, -180, -90)

            pn.Dispose()
            markerFont.Dispose()
        End Sub
    End Class

    ''' <summary>
    ''' Draws one letter for a connection column inside a table cell. It draws only when the
    ''' connection line in that column continues past the end of the page fragment being drawn.
    ''' </summary>
    Public Class s1RenderConnectionLineLabel
        Inherits RenderRectangle

        ' Override to draw RenderConnectionLineLabel.
        Protected Overrides Sub DrawShape(g As System.Drawing.Graphics, drawBoundsPx As System.Drawing.Rectangle,
                                          shapeParams As ShapeParams, pdp As PageDrawParams)
            ' A label outside a table cell returns before the shared flag is touched.
            If Me.TableCell Is Nothing Then
                Return
            End If

            Dim rcf As RenderFragment = TryCast(shapeParams.Context, RenderFragment)

            ' Only full support when in a table.
            Dim rtf As RenderTableFragment = TryCast(rcf.Parent, RenderTableFragment)
            ' Also returns with the flag left as it is.
            If rtf Is Nothing Then
                Return
            End If

            Dim i As Integer
            Dim labelFont As Font
            Dim c As String
            Dim tc As TableCell
            Dim e As Integer    'Ending Row
            Dim sb As System.Drawing.SolidBrush
            Dim cl As System.Drawing.Color


            If Me.TableCell.Col >= 2 Then
                ' DrawingConnectionLabels is shared state that outlives this call. A label in column 2 or
                ' later turns it on, and labels in columns 0 and 1 draw only while an earlier
                ' label left it on. Each check below that stops drawing turns it off again.
                BasPrintPreviewMain.DrawingConnectionLabels = True
            End If
            If BasPrintPreviewMain.DrawingConnectionLabels = True Then
                ' For a cell in the fragment's first row, the end row of the previous fragment is
                ' used. For fragment 0 that is -1, so the search below starts at row 1.
                If Me.TableCell.Row = 0 Then
                    e = GetTableFragmentEndRow(rtf.RenderObject, rtf.IndexInRenderObject - 1)      'Start Line End
                Else
                    e = GetTableFragmentEndRow(rtf.RenderObject, rtf.IndexInRenderObject)          'Start Line End
                End If
                tc = Nothing
                ' Searches upward from two rows past the end row for the nearest cell in this
                ' column, which should be the connection line.
                For i = e + 2 To 0 Step -1
                    tc = rtf.RenderObject.Cells.FindCell(i, Me.TableCell.Col)
                    If tc IsNot Nothing Then
                        Exit For
                    End If
                Next
                If tc Is Nothing Then
                    BasPrintPreviewMain.DrawingConnectionLabels = False
                    Return
                End If

                If Not (TypeOf (tc.RenderObject) Is S1RenderConnectionLine) Then
                    BasPrintPreviewMain.DrawingConnectionLabels = False
                    Return
                End If

                ' Row + SpanRows - 1 is the line's last row, so the test needs that last row to be
                ' at least e + 2. A line starting at row 3 and spanning 10 rows ends at row 12: it
                ' draws for e = 10 but not for e = 11.
                If tc.Row + tc.SpanRows - 2 <= e Then
                    BasPrintPreviewMain.DrawingConnectionLabels = False
                    Return
                End If

                ' Keeps the label out of the rightmost 16 pixels of the cell. The shared format
                ' then right-aligns it and centres it vertically.
                drawBoundsPx.Width = drawBoundsPx.Width - 16
                i = TableCell.Col
                ' The column index picks the character: column 1 gives "O", 2 gives "S", 3 gives
                ' "T" and column 0 gives a space.
                c = " OST".Substring(i, 1)

                labelFont = Me.Style.Font
                cl = Me.Style.TextColor
                sb = New SolidBrush(cl)
                Try
                    g.DrawString(c, labelFont, sb, drawBoundsPx, s_DrawStringFormat)
                Finally
                    If Not sb Is Nothing Then
                        sb.Dispose()
                    End If
                End Try
            End If
        End Sub

        ''' <summary>
        ''' Adds up the body rows of fragments 0 to indexInRenderObject, without bottom footers, and
        ''' without repeated top headers after the first fragment, and returns the zero-based last
        ''' row. With row counts 20 and 18 and a 2-row header repeated on the second fragment, index
        ''' 1 gives 20 + 16 - 1 = 35. A negative index gives -1.
        ''' </summary>
        Protected Function GetTableFragmentEndRow(ByVal renderTable As RenderTable, _
                                                  ByVal indexInRenderObject As Integer) As Integer
            Dim row As Integer = 0
            For i As Integer = 0 To indexInRenderObject
                Dim rtf As RenderTableFragment = _
                    CType(renderTable.Fragments(i), RenderTableFragment)
                row += rtf.RowCount - rtf.BottomFooterRowCount
                If i > 0 Then
                    row -= rtf.TopHeaderRowCount
                End If
            Next
            Return row - 1
        End Function

        ' StringFormat used to draw labels.
        Protected Shared s_DrawStringFormat As New StringFormat(StringFormat.GenericTypographic)

        ' Static constructor.
        Shared Sub New()
            ' Far alignment against the narrowed bounds keeps the letter next to the 16-pixel gap
            ' on the right.
            s_DrawStringFormat.Alignment = StringAlignment.Far
            s_DrawStringFormat.LineAlignment = StringAlignment.Center
        End Sub

        ' Make constructor public.
        Public Sub New()
            MyBase.New()
        End Sub
    End Class

    ''' <summary>
    ''' Draws a vertical line that turns left at the bottom and ends in a filled left-pointing
    ''' triangle. UserData must hold a Color.
    ''' </summary>
    Public Class S1RenderContinuationMarker
        Inherits RenderRectangle
        Protected Shared sRowHeight As Decimal
        ''' <summary>
        ''' Both start at 16, but every DrawShape replaces them with a quarter of the font height
        ''' before they are used.
        ''' </summary>
        Private mWidth As Integer = 16
        Private mHeight As Integer = 16

        Protected Overrides Sub DrawShape(ByVal g As System.Drawing.Graphics,
                                          ByVal drawBoundsPx As System.Drawing.Rectangle,
                                          ByVal shapeParams As RenderShapeBase.ShapeParams,
                                          ByVal pdp As PageDrawParams)

            Dim gp As Drawing2D.GraphicsPath
            Dim w As Single

            Dim rcf As RenderFragment = TryCast(shapeParams.Context, RenderFragment)

            Dim rtf As RenderTableFragment = TryCast(rcf.Parent, RenderTableFragment)
            Dim ro As RenderObject
            Dim c As Color

            ro = rcf.Parent.Children(rcf.IndexInParent).RenderObject
            ' CType needs UserData to hold a boxed Color, and any other type throws
            ' InvalidCastException.
            c = CType(ro.UserData, Color)
            Dim p As New Pen(c, 1)
            Dim markerFont As Font = Nothing
            Dim sb As SolidBrush = Nothing
            gp = Nothing
            Try

            markerFont = New Font("", 8)
            g.DrawString(ChrW(9991), markerFont, Brushes.Transparent, New PointF(0, 0))

            w = markerFont.GetHeight(g) / 4
            mHeight = w
            mWidth = mHeight

            Dim rct As Rectangle
            rct = New Rectangle(drawBoundsPx.X, drawBoundsPx.Y, drawBoundsPx.Width - mWidth, drawBoundsPx.Height)
            ' VB bounds are inclusive, so pt(2) holds three points. With a font height of 16 (w =
            ' 4) and bounds 0,0,40,40, the line runs from (36,4) down to (36,32) and then left to
            ' (28,32).
            Dim pt(2) As PointF
            pt(0) = New PointF(rct.X + rct.Width, rct.Y + mWidth)                   ' Top
            pt(1) = New PointF(rct.X + rct.Width, rct.Y + rct.Height - mWidth - mHeight)   ' Bottom Right
            pt(2) = New PointF(rct.X + rct.Width - mHeight * 2, rct.Y + rct.Height - mWidth - mHeight)   ' Bottom Left
            g.DrawLines(p, pt)

            ' Four points, with the last repeating the first, give a triangle with its upright
            ' edge at x = R - 2w and its tip w further left. In the example above these are
            ' (28,28), (28,36) and (24,32).
            ReDim pt(3)
            pt(0) = New PointF(rct.X + rct.Width - mHeight * 2, rct.Y + rct.Height - mWidth - mHeight * 2)
            pt(1) = New PointF(rct.X + rct.Width - mHeight * 2, rct.Y + rct.Height - mWidth)
            pt(2) = New PointF(rct.X + rct.Width - mHeight * 3, rct.Y + rct.Height - mWidth - mHeight)
            pt(3) = New PointF(rct.X + rct.Width - mHeight * 2, rct.Y + rct.Height - mWidth - mHeight * 2)

            gp = New Drawing2D.GraphicsPath(Drawing2D.FillMode.Alternate)
            g.DrawPolygon(p, pt)
            gp.AddLines(pt)
            gp.CloseFigure()

            sb = New SolidBrush(c)
            g.FillPath(sb, gp)
            ' Drawing the outline again after FillPath keeps the edge on top of the fill.
            g.DrawLines(p, pt)

            Finally
                ' Runs even if drawing throws. The Nothing checks cover objects that were never
                ' created.
                If sb IsNot Nothing Then sb.Dispose()
                If markerFont IsNot Nothing Then markerFont.Dispose()
                p.Dispose()
                If gp IsNot Nothing Then gp.Dispose()
            End Try
        End Sub

    End Class

    ''' <summary>
    ''' Holds how sections are separated: a kind, plus the colour and thickness for a line divider.
    ''' </summary>
    Public Class S1RenderDivider
        Implements IDisposable

        ''' <summary>
        ''' MIN and MAX bracket the real values: DIVIDER_NONE is 1, DIVIDER_LINE 2 and
        ''' DIVIDER_NEW_PAGE 3. A new instance has Kind MIN (0) until Kind is set.
        ''' </summary>
        Public Enum DIVIDER_Kind As Integer
            MIN = 0
            DIVIDER_NONE
            DIVIDER_LINE
            DIVIDER_NEW_PAGE
            MAX
        End Enum

        ''' <summary>
        ''' Holds no resources, so it only marks the instance disposed, and repeated calls change
        ''' nothing further.
        ''' </summary>
        Protected Overridable Overloads Sub Dispose(ByVal disposing As Boolean)
            If Not m_disposed Then
                If disposing Then
                End If
            End If
            m_disposed = True
        End Sub

        Public Property Kind() As DIVIDER_Kind
            Get
                Return m_Kind
            End Get
            Set(ByVal Value As DIVIDER_Kind)
                m_Kind = Value
            End Set
        End Property

        Public Property LineColor() As Color
            Get
                Return m_LineColor
            End Get
            Set(ByVal Value As Color)
                m_LineColor = Value
            End Set
        End Property

        Public Property LineThickness() As Single
            Get
                Return m_LineThickness
            End Get
            Set(ByVal Value As Single)
                m_LineThickness = Value
            End Set
        End Property

        Public Overloads Sub Dispose() Implements IDisposable.Dispose
            Dispose(True)
            GC.SuppressFinalize(Me)
        End Sub

        Private m_Kind As DIVIDER_Kind
        Private m_LineColor As Color
        Private m_LineThickness As Single
        Private m_disposed As Boolean = False ' To detect redundant calls
    End Class

End Namespace
