' Stand-in of the ComponentOne preview library, written from the project's calls.
' The render objects the project builds documents from, and the fragments they are laid out into.
Imports System.Drawing.Drawing2D

Namespace C1.C1Preview

    Public Class RenderObject
        Private _style As Style, _children As RenderObjectCollection, _anchors As ItemList(Of C1Anchor)
        Friend Container As RenderObject, Cell As TableCell, Doc As C1PrintDocument
        Friend Frags As New ItemList(Of RenderFragment)

        Public Sub New()
            _style = New Style
            InitStyle()
        End Sub

        Private Sub InitStyle()
            _style.Up = Function() New Style() {If(Cell IsNot Nothing, Cell.Style, If(Container IsNot Nothing, Container.Style, If(Doc IsNot Nothing, Doc.Style, Nothing)))}
        End Sub

        Public Property X As Unit
        Public Property Y As Unit
        Public Property Width As Unit
        Public Property Height As Unit
        Public Property UserData As Object
        Public Property BreakBefore As BreakEnum
        Public Property BreakAfter As BreakEnum
        Public Property LayoutChangeBefore As LayoutChangeBase
        Public Property SplitVertBehavior As SplitBehaviorEnum
        Public Property ObjectResolvedScript As String

        Public ReadOnly Property Style As Style
            Get
                Return _style
            End Get
        End Property
        Public ReadOnly Property Children As RenderObjectCollection
            Get
                If _children Is Nothing Then _children = New RenderObjectCollection(Me)
                Return _children
            End Get
        End Property
        Public ReadOnly Property Anchors As ItemList(Of C1Anchor)
            Get
                If _anchors Is Nothing Then _anchors = New ItemList(Of C1Anchor)
                Return _anchors
            End Get
        End Property
        ''' <summary>The table cell holding this object, if any.</summary>
        Public ReadOnly Property TableCell As TableCell
            Get
                Return Cell
            End Get
        End Property
        ''' <summary>The pieces this object was laid out into by the last Generate.</summary>
        Public ReadOnly Property Fragments As ItemList(Of RenderFragment)
            Get
                Return Frags
            End Get
        End Property

        Friend Function Document() As C1PrintDocument
            If Doc IsNot Nothing Then Return Doc
            If Cell IsNot Nothing Then Return Cell.Table.Document()
            Return If(Container Is Nothing, Nothing, Container.Document())
        End Function

        Public Function Clone() As RenderObject
            Dim c = CType(MemberwiseClone(), RenderObject)
            c._style = _style.Copy() : c.InitStyle()
            c.Container = Nothing : c.Cell = Nothing : c._children = Nothing : c._anchors = Nothing
            c.Frags = New ItemList(Of RenderFragment)
            c.Cloned()
            Return c
        End Function
        Friend Overridable Sub Cloned()
        End Sub

        ''' <summary>Measures the object (text unwrapped), in the document's resolved unit.</summary>
        Public Function CalcSize(width As Unit, height As Unit) As SizeD
            Dim d = Document()
            Dim k = If(d Is Nothing, 1, New Unit(1, d.ResolvedUnit).Tw)
            Dim w = If(Runs() IsNot Nothing, Engine.NaturalTextWidth(Me), Engine.NaturalWidth(Me, If(width.IsEmpty OrElse width.Tw <= 0, 100000.0, width.Tw)))
            Return New SizeD With {.Width = w / k, .Height = Engine.Measure(Me, w) / k}
        End Function

        ' Overridden by the kinds of object: text runs, content height and width, drawing.
        Friend Overridable Function Runs() As List(Of KeyValuePair(Of String, Style))
            Return Nothing
        End Function
        Friend Overridable Function ContentHeight(w As Double) As Double
            Return 0
        End Function
        Friend Overridable Function ContentWidth(w As Double) As Double
            Return w
        End Function
        Friend Overridable Sub Draw(g As Graphics, f As RenderFragment)
            If Runs() IsNot Nothing Then Engine.DrawText(g, Me, f)
        End Sub
        Friend Overridable ReadOnly Property Indent As Double
            Get
                Return 0
            End Get
        End Property
        ''' <summary>Called before the object is laid out.</summary>
        Friend Overridable Sub Prepare()
        End Sub
    End Class

    Public Class RenderObjectCollection
        Inherits ItemList(Of RenderObject)
        Private ReadOnly _owner As RenderObject
        Friend Sub New(owner As RenderObject)
            _owner = owner
        End Sub
        Public Overrides Sub Insert(index As Integer, item As RenderObject)
            item.Container = _owner
            MyBase.Insert(index, item)
        End Sub
    End Class

    Public Class RenderArea
        Inherits RenderObject
        Friend Overrides Function ContentHeight(w As Double) As Double
            Dim h As Double = 0
            For Each c In Children
                h += c.Style.Pad(1, True) + Engine.Measure(c, w - c.Style.Pad(0, True) - c.Style.Pad(2, True)) + c.Style.Pad(3, True)
            Next
            Return h
        End Function
    End Class

    Public Class RenderEmpty
        Inherits RenderObject
    End Class

    Public Class RenderText
        Inherits RenderObject
        Public Property Text As String

        Public Sub New(Optional text As String = "", Optional style As Style = Nothing)
            Me.Text = text
            If style IsNot Nothing Then Me.Style.Parent = style
        End Sub

        Friend Overrides Function Runs() As List(Of KeyValuePair(Of String, Style))
            Return New List(Of KeyValuePair(Of String, Style)) From {New KeyValuePair(Of String, Style)(If(Text, ""), Style)}
        End Function
    End Class

    Public Class RenderRichText
        Inherits RenderArea
        ''' <summary>Keeps the plain text of the rich text, one paragraph per line.</summary>
        Public Sub New(rtf As String)
            ' Any RTF formatting, such as fonts, colours and tables, is lost in this stub. The
            ' library's RenderRichText renders the rich text with its formatting.
            Dim s = If(rtf, "")
            If s.StartsWith("{\rtf") Then
                Using b As New System.Windows.Forms.RichTextBox
                    b.Rtf = s : s = b.Text
                End Using
            End If
            For Each line In s.Replace(vbCr, "").Split(CChar(vbLf))
                Children.Add(New RenderText(line))
            Next
        End Sub
    End Class

    Public Class ParagraphObject
        Public ReadOnly Property Style As New Style
    End Class

    Public Class ParagraphText
        Inherits ParagraphObject
        Public Property Text As String
        Public Sub New(text As String)
            Me.Text = text
        End Sub
    End Class

    Public Class ParagraphContent
        Inherits ItemList(Of ParagraphObject)
        Private ReadOnly _owner As RenderParagraph
        Friend Sub New(owner As RenderParagraph)
            _owner = owner
        End Sub
        Public Overrides Sub Insert(index As Integer, item As ParagraphObject)
            item.Style.Up = Function() New Style() {_owner.Style}
            MyBase.Insert(index, item)
        End Sub
    End Class

    Public Class RenderParagraph
        Inherits RenderObject
        Private _content As ParagraphContent

        Public Sub New(Optional style As Style = Nothing)
            If style IsNot Nothing Then Me.Style.Parent = style
        End Sub

        Public ReadOnly Property Content As ParagraphContent
            Get
                If _content Is Nothing Then _content = New ParagraphContent(Me)
                Return _content
            End Get
        End Property

        Public Property Text As String
            Get
                Return String.Concat(From o In Content.L Let t = TryCast(o, ParagraphText) Where t IsNot Nothing Select s = t.Text)
            End Get
            Set(value As String)
                Content.Clear()
                Content.Add(New ParagraphText(value))
            End Set
        End Property

        Friend Overrides Function Runs() As List(Of KeyValuePair(Of String, Style))
            Return (From o In Content.L Let t = TryCast(o, ParagraphText) Where t IsNot Nothing
                    Select New KeyValuePair(Of String, Style)(If(t.Text, ""), t.Style)).ToList()
        End Function
        Friend Overrides Sub Cloned()
            _content = Nothing
        End Sub
    End Class

    Public Class RenderImage
        Inherits RenderObject
        Public Property Image As Image
        Public Property ImageName As String

        Friend Function Img() As Image
            If Image IsNot Nothing OrElse ImageName Is Nothing Then Return Image
            Dim d = Document()
            Dim it = If(d Is Nothing, Nothing, TryCast(d.Dictionary.Find(ImageName), DictionaryImage))
            Return If(it Is Nothing, Nothing, it.Image)
        End Function
        Private Function Size(w As Double) As SizeF
            Dim i = Img()
            If i Is Nothing Then Return SizeF.Empty
            Dim s As New SizeF(CSng(i.Width * 1440 / i.HorizontalResolution), CSng(i.Height * 1440 / i.VerticalResolution))
            If s.Width > w AndAlso s.Width > 0 Then s = New SizeF(CSng(w), CSng(s.Height * w / s.Width))
            Return s
        End Function
        Friend Overrides Function ContentWidth(w As Double) As Double
            Return Size(w).Width
        End Function
        Friend Overrides Function ContentHeight(w As Double) As Double
            Dim s = Size(1.0E+9)
            Return If(s.Width > 0, s.Height * Math.Min(1, w / s.Width), 0)
        End Function
        Friend Overrides Sub Draw(g As Graphics, f As RenderFragment)
            Dim i = Img()
            If i IsNot Nothing Then g.DrawImage(i, Engine.Inner(Me, f.Bounds))
        End Sub
    End Class

    Public Class PageDrawParams
    End Class

    Public MustInherit Class RenderShapeBase
        Inherits RenderObject

        Protected Structure ShapeParams
            ''' <summary>The fragment being drawn.</summary>
            Public Context As Object
        End Structure

        Protected MustOverride Sub DrawShape(g As Graphics, drawBoundsPx As Rectangle, shapeParams As ShapeParams, pdp As PageDrawParams)

        ''' <summary>Calls DrawShape in device pixels with the fragment as shapeParams.Context.</summary>
        Friend Overrides Sub Draw(g As Graphics, f As RenderFragment)
            Dim b = f.Bounds
            Dim p() = {New PointF(b.Left, b.Top), New PointF(b.Right, b.Bottom)}
            Using m = g.Transform : m.TransformPoints(p) : End Using
            Dim k = g.PageScale * If(g.PageUnit = GraphicsUnit.Point, g.DpiX / 72, If(g.PageUnit = GraphicsUnit.Inch, g.DpiX,
                    If(g.PageUnit = GraphicsUnit.Millimeter, g.DpiX / 25.4F, If(g.PageUnit = GraphicsUnit.Document, g.DpiX / 300, 1))))
            For i = 0 To 1 : p(i) = New PointF(p(i).X * k, p(i).Y * k) : Next
            Dim st = g.Save()
            Try
                g.ResetTransform()
                g.PageUnit = GraphicsUnit.Pixel
                g.PageScale = 1
                Dim sp As New ShapeParams With {.Context = f}
                DrawShape(g, Rectangle.Round(RectangleF.FromLTRB(p(0).X, p(0).Y, p(1).X, p(1).Y)), sp, New PageDrawParams)
            Catch ex As Exception
                ' A failing DrawShape leaves this shape undrawn; the rest of the page is drawn.
                Trace.WriteLine(ex.ToString())
            Finally
                g.Restore(st)
            End Try
        End Sub
    End Class

    Public Class RenderRectangle
        Inherits RenderShapeBase

        Protected Overrides Sub DrawShape(g As Graphics, drawBoundsPx As Rectangle, shapeParams As ShapeParams, pdp As PageDrawParams)
            Dim fill = Style.ShapeFillColor
            If fill.A > 0 Then Using b As New SolidBrush(fill) : g.FillRectangle(b, drawBoundsPx) : End Using
            Dim l = Style.ShapeLine
            If l IsNot Nothing Then Using p As New Pen(l.Color) : g.DrawRectangle(p, drawBoundsPx) : End Using
        End Sub
    End Class

    Public Class LineBase
        Public Property Points As UnitPoint()
        Public Property Closed As Boolean
    End Class

    Public MustInherit Class RenderLineBase
        Inherits RenderObject
        Public ReadOnly Property Line As New LineBase

        Friend Overrides Sub Cloned()
            _Line = New LineBase With {.Points = Line.Points, .Closed = Line.Closed}
        End Sub
        Private Function Pts(origin As PointF) As PointF()
            Return (From p In If(Line.Points, {}) Select New PointF(origin.X + CSng(p.X.Tw), origin.Y + CSng(p.Y.Tw))).ToArray()
        End Function
        Friend Overrides Function ContentWidth(w As Double) As Double
            Return Pts(PointF.Empty).Select(Function(p) CDbl(p.X)).DefaultIfEmpty(0).Max()
        End Function
        Friend Overrides Function ContentHeight(w As Double) As Double
            Return Pts(PointF.Empty).Select(Function(p) CDbl(p.Y)).DefaultIfEmpty(0).Max()
        End Function
        Friend Overrides Sub Draw(g As Graphics, f As RenderFragment)
            Dim p = Pts(f.Bounds.Location)
            If p.Length < 2 Then Return
            If Line.Closed AndAlso Style.ShapeFillColor.A > 0 Then Using b As New SolidBrush(Style.ShapeFillColor) : g.FillPolygon(b, p) : End Using
            Dim l = If(Style.ShapeLine, New LineDef(New Unit(1, UnitTypeEnum.Pixel), Color.Black))
            Using pen = l.MakePen()
                If Line.Closed Then g.DrawPolygon(pen, p) Else g.DrawLines(pen, p)
            End Using
        End Sub
    End Class

    Public Class RenderPolygon
        Inherits RenderLineBase
    End Class

    Public Class C1Anchor
        Public Property Name As String
        Public Sub New(Optional name As String = Nothing)
            Me.Name = name
        End Sub
    End Class

    Public Class C1LinkTargetAnchor
        Friend ReadOnly AnchorName As String
        Public Sub New(Optional anchorName As String = Nothing)
            Me.AnchorName = anchorName
        End Sub
    End Class

    Public Class C1Hyperlink
        Friend ReadOnly Target As C1LinkTargetAnchor
        Public Sub New(target As C1LinkTargetAnchor)
            Me.Target = target
        End Sub
    End Class

    Public Class OutlineNode
        Friend ReadOnly Text As String, Target As C1LinkTargetAnchor
        Public ReadOnly Property Children As New ItemList(Of OutlineNode)
        Public Sub New(Optional text As String = Nothing, Optional target As C1LinkTargetAnchor = Nothing)
            Me.Text = text : Me.Target = target
        End Sub
    End Class

    ''' <summary>A line of a table of contents or index: text, then the page numbers of its targets at the right.</summary>
    Public Class RenderTocItem
        Inherits RenderText
        Friend Targets As New List(Of String), Level As Integer = 1, Toc As RenderToc

        Friend Sub New(text As String)
            MyBase.New(text)
        End Sub
        Friend Overrides ReadOnly Property Indent As Double
            Get
                Return If(Toc Is Nothing, 0, (Level - 1) * Toc.LevelSpacing.Tw)
            End Get
        End Property
        Friend Overrides Sub Draw(g As Graphics, f As RenderFragment)
            MyBase.Draw(g, f)
            Dim n = (From t In Targets Where t IsNot Nothing AndAlso f.Page.Anchors.ContainsKey(t) Select CStr(f.Page.Anchors(t))).Distinct()
            If Not n.Any() Then Return
            Dim r = Engine.Inner(Me, f.Bounds)
            Using b As New SolidBrush(Style.TextColor)
                Dim fmt As New StringFormat(Engine.Fmt) With {.Alignment = StringAlignment.Far}
                g.DrawString(String.Join(", ", n), Style.WorldFont(), b, New RectangleF(r.X, r.Y, r.Width, r.Height), fmt)
            End Using
        End Sub
    End Class

    Public Class RenderToc
        Inherits RenderArea
        Public Property LevelSpacing As Unit = New Unit(0.5, UnitTypeEnum.Cm)

        Public Function AddItem(text As String, link As C1Hyperlink, level As Integer) As RenderTocItem
            Dim it As New RenderTocItem(text) With {.Level = level, .Toc = Me}
            If link IsNot Nothing AndAlso link.Target IsNot Nothing Then it.Targets.Add(link.Target.AnchorName)
            Children.Add(it)
            Return it
        End Function
    End Class

    Public Class IndexEntry
        Friend ReadOnly Text As String
        Public ReadOnly Property Occurrences As New ItemList(Of IndexEntryOccurrence)
        Public Sub New(text As String)
            Me.Text = text
        End Sub
        Public ReadOnly Property HasOccurrences As Boolean
            Get
                Return Occurrences.Count > 0
            End Get
        End Property
    End Class

    Public Class IndexEntryOccurrence
        Friend ReadOnly Target As C1LinkTargetAnchor
        Public Sub New(target As C1LinkTargetAnchor)
            Me.Target = target
        End Sub
    End Class

    ''' <summary>An alphabetical index: a heading per first letter, then one line per entry with its pages.</summary>
    Public Class RenderIndex
        Inherits RenderArea
        Public ReadOnly Property HeadingStyle As New Style
        Public ReadOnly Property EntryStyles As StyleCollection
        Public ReadOnly Property Entries As New ItemList(Of IndexEntry)
        Public Property RunIn As Boolean
        Public Property PageNumbersAtRight As Boolean
        Public Property FillChar As Char

        Public Sub New()
            EntryStyles = New StyleCollection(Style)
            EntryStyles.Add()
        End Sub

        Friend Overrides Sub Prepare()
            Children.Clear()
            Dim letter As String = Nothing
            For Each e In Entries.L.OrderBy(Function(x) x.Text, StringComparer.OrdinalIgnoreCase)
                Dim l = If(e.Text, " ").Substring(0, 1).ToUpperInvariant()
                If l <> letter Then letter = l : Children.Add(New RenderText(l, HeadingStyle))
                Dim it As New RenderTocItem(e.Text)
                it.Style.Parent = EntryStyles(0)
                it.Targets.AddRange(From o In e.Occurrences.L Where o.Target IsNot Nothing Select o.Target.AnchorName)
                Children.Add(it)
            Next
        End Sub
    End Class

    Public Class RenderFragment
        Private ReadOnly _ro As RenderObject
        Public ReadOnly Property Parent As RenderFragment
        Public ReadOnly Property Children As New ItemList(Of RenderFragment)
        Public ReadOnly Property IndexInParent As Integer = -1
        Friend Bounds As RectangleF, Page As PreviewPage, Cell As TableCell
        ''' <summary>True for the later pieces of a table cell split over pages: only shapes draw there again.</summary>
        Friend Continued As Boolean

        Friend Sub New(ro As RenderObject, parent As RenderFragment, page As PreviewPage, bounds As RectangleF)
            _ro = ro : _Parent = parent : Me.Page = page : Me.Bounds = bounds
            If parent IsNot Nothing Then _IndexInParent = parent.Children.Add(Me)
            If ro IsNot Nothing Then ro.Frags.Add(Me)
        End Sub

        Public ReadOnly Property RenderObject As RenderObject
            Get
                Return _ro
            End Get
        End Property
    End Class

    Public Class RenderTableFragment
        Inherits RenderFragment
        Friend RowList As New List(Of Integer), ColX As Single()
        Friend Tops As New System.Collections.Generic.Dictionary(Of Integer, Single), Hts As New System.Collections.Generic.Dictionary(Of Integer, Single)

        Friend Sub New(t As RenderTable, parent As RenderFragment, page As PreviewPage, bounds As RectangleF)
            MyBase.New(t, parent, page, bounds)
            IndexInRenderObject = t.Frags.Count - 1
        End Sub

        Public Shadows ReadOnly Property RenderObject As RenderTable
            Get
                Return CType(MyBase.RenderObject, RenderTable)
            End Get
        End Property
        ''' <summary>Index of this fragment in RenderObject.Fragments.</summary>
        Public ReadOnly Property IndexInRenderObject As Integer
        Public ReadOnly Property RowCount As Integer
            Get
                Return RowList.Count
            End Get
        End Property
        Friend H, F As Integer
        Public ReadOnly Property TopHeaderRowCount As Integer
            Get
                Return H
            End Get
        End Property
        Public ReadOnly Property BottomFooterRowCount As Integer
            Get
                Return F
            End Get
        End Property
    End Class

End Namespace
