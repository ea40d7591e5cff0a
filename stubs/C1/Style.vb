' Stand-in of the ComponentOne preview library, written from the project's calls.
' Styles: values set on a style win; otherwise Parent's; font, colour, alignment and wrapping
' (the ambient values) then come from AmbientParent and from the enclosing object's style.
Namespace C1.C1Preview

    Public Class Style
        Private ReadOnly _v As New System.Collections.Generic.Dictionary(Of String, Object)
        Private _children As StyleCollection, _padding, _spacing As Offsets, _borders As Borders, _grid As TableLines
        ''' <summary>Styles of the enclosing objects, nearest first; only the last one climbs further.</summary>
        Friend Up As Func(Of Style())
        Private Shared ReadOnly Ambient As String() = {"FontName", "FontSize", "FontBold", "FontItalic", "FontUnderline",
            "TextColor", "TextAlignHorz", "TextAlignVert", "WordWrap", "LineSpacing", "TextAngle"}
        Private Shared ReadOnly Fonts As New System.Collections.Generic.Dictionary(Of String, Font)

        Public Property Parent As Style
        Public Property AmbientParent As Style

        Friend Function Find(key As String, Optional climb As Boolean = True) As Object
            Dim o As Object = Nothing
            If _v.TryGetValue(key, o) Then Return o
            If Parent IsNot Nothing Then o = Parent.Find(key, climb) : If o IsNot Nothing Then Return o
            If Array.IndexOf(Ambient, key) < 0 Then Return Nothing
            If AmbientParent IsNot Nothing Then o = AmbientParent.Find(key, climb) : If o IsNot Nothing Then Return o
            If climb AndAlso Up IsNot Nothing Then
                Dim ups = Up()
                For i = 0 To ups.Length - 1
                    If ups(i) Is Nothing Then Continue For
                    o = ups(i).Find(key, i = ups.Length - 1)
                    If o IsNot Nothing Then Return o
                Next
            End If
            Return Nothing
        End Function

        Private Function G(key As String, def As Object) As Object
            Dim o = Find(key)
            Return If(o, def)
        End Function

        Friend Function Copy() As Style
            Dim s As New Style With {.Parent = Parent, .AmbientParent = AmbientParent}
            For Each kv In _v : s._v(kv.Key) = kv.Value : Next
            If _padding IsNot Nothing Then Array.Copy(_padding.S, s.Padding.S, 4)
            If _spacing IsNot Nothing Then Array.Copy(_spacing.S, s.Spacing.S, 4)
            If _borders IsNot Nothing Then Array.Copy(_borders.S, s.Borders.S, 4)
            If _grid IsNot Nothing Then s.GridLines.All = _grid.All
            Return s
        End Function

        Public ReadOnly Property Children As StyleCollection
            Get
                If _children Is Nothing Then _children = New StyleCollection(Me)
                Return _children
            End Get
        End Property

        Public Property FontName As String
            Get
                Return G("FontName", "Arial")
            End Get
            Set(value As String)
                _v("FontName") = value
            End Set
        End Property
        Public Property FontSize As Single
            Get
                Return G("FontSize", 10.0F)
            End Get
            Set(value As Single)
                _v("FontSize") = value
            End Set
        End Property
        Public Property FontBold As Boolean
            Get
                Return G("FontBold", False)
            End Get
            Set(value As Boolean)
                _v("FontBold") = value
            End Set
        End Property
        Public Property FontItalic As Boolean
            Get
                Return G("FontItalic", False)
            End Get
            Set(value As Boolean)
                _v("FontItalic") = value
            End Set
        End Property
        Public Property FontUnderline As Boolean
            Get
                Return G("FontUnderline", False)
            End Get
            Set(value As Boolean)
                _v("FontUnderline") = value
            End Set
        End Property

        ''' <summary>The font made of FontName, FontSize, FontBold, FontItalic and FontUnderline.</summary>
        Public Property Font As Font
            Get
                Return MakeFont(GraphicsUnit.Point, 1)
            End Get
            Set(value As Font)
                FontName = value.Name : FontSize = value.SizeInPoints
                FontBold = value.Bold : FontItalic = value.Italic : FontUnderline = value.Underline
            End Set
        End Property

        ''' <summary>The font with its size in twips as world units, for drawing in twips.</summary>
        Friend Function WorldFont() As Font
            Return MakeFont(GraphicsUnit.World, 20)
        End Function

        Private Function MakeFont(unit As GraphicsUnit, k As Single) As Font
            Dim st = If(FontBold, FontStyle.Bold, 0) Or If(FontItalic, FontStyle.Italic, 0) Or If(FontUnderline, FontStyle.Underline, 0)
            Dim key = FontName & "|" & FontSize & "|" & st & "|" & unit
            Dim f As Font = Nothing
            SyncLock Fonts
                If Not Fonts.TryGetValue(key, f) Then
                    f = New Font(FontName, Math.Max(FontSize, 1) * k, CType(st, FontStyle), unit)
                    Fonts(key) = f
                End If
            End SyncLock
            Return f
        End Function

        Public Property TextColor As Color
            Get
                Return G("TextColor", Color.Black)
            End Get
            Set(value As Color)
                _v("TextColor") = value
            End Set
        End Property
        Public Property BackColor As Color
            Get
                Return G("BackColor", Color.Transparent)
            End Get
            Set(value As Color)
                _v("BackColor") = value
            End Set
        End Property
        Public Property TextAlignHorz As AlignHorzEnum
            Get
                Return G("TextAlignHorz", AlignHorzEnum.Left)
            End Get
            Set(value As AlignHorzEnum)
                _v("TextAlignHorz") = value
            End Set
        End Property
        Public Property TextAlignVert As AlignVertEnum
            Get
                Return G("TextAlignVert", AlignVertEnum.Top)
            End Get
            Set(value As AlignVertEnum)
                _v("TextAlignVert") = value
            End Set
        End Property
        Public Property WordWrap As Boolean
            Get
                Return G("WordWrap", True)
            End Get
            Set(value As Boolean)
                _v("WordWrap") = value
            End Set
        End Property
        ''' <summary>Line spacing in percent (100 = single).</summary>
        Public Property LineSpacing As Double
            Get
                Return G("LineSpacing", 100.0)
            End Get
            Set(value As Double)
                _v("LineSpacing") = value
            End Set
        End Property
        Public Property TextAngle As Double
            Get
                Return G("TextAngle", 0.0)
            End Get
            Set(value As Double)
                _v("TextAngle") = value
            End Set
        End Property
        Public Property FlowAlign As FlowAlignEnum
            Get
                Return G("FlowAlign", CType(0, FlowAlignEnum))
            End Get
            Set(value As FlowAlignEnum)
                _v("FlowAlign") = value
            End Set
        End Property
        Public Property FlowAlignChildren As FlowAlignEnum
            Get
                Return G("FlowAlignChildren", CType(0, FlowAlignEnum))
            End Get
            Set(value As FlowAlignEnum)
                _v("FlowAlignChildren") = value
            End Set
        End Property
        Public Property ShapeLine As LineDef
            Get
                Return G("ShapeLine", Nothing)
            End Get
            Set(value As LineDef)
                _v("ShapeLine") = value
            End Set
        End Property
        Public Property ShapeFillColor As Color
            Get
                Return G("ShapeFillColor", Color.Transparent)
            End Get
            Set(value As Color)
                _v("ShapeFillColor") = value
            End Set
        End Property

        Public ReadOnly Property Padding As Offsets
            Get
                If _padding Is Nothing Then _padding = New Offsets
                Return _padding
            End Get
        End Property
        Public ReadOnly Property Spacing As Offsets
            Get
                If _spacing Is Nothing Then _spacing = New Offsets
                Return _spacing
            End Get
        End Property
        Public ReadOnly Property Borders As Borders
            Get
                If _borders Is Nothing Then _borders = New Borders
                Return _borders
            End Get
        End Property
        Public ReadOnly Property GridLines As TableLines
            Get
                If _grid Is Nothing Then _grid = New TableLines
                Return _grid
            End Get
        End Property

        ''' <summary>Side i (0 left, 1 top, 2 right, 3 bottom) of the padding or spacing, in twips.</summary>
        Friend Function Pad(i As Integer, Optional spacing As Boolean = False) As Double
            Return If(PadOf(i, spacing), 0)
        End Function

        Friend Function PadOf(i As Integer, Optional spacing As Boolean = False) As Double?
            Dim o = If(spacing, _spacing, _padding)
            If o IsNot Nothing AndAlso Not o.S(i).IsEmpty Then Return o.S(i).Tw
            Return If(Parent Is Nothing, Nothing, Parent.PadOf(i, spacing))
        End Function

        Friend Function Border(i As Integer) As LineDef
            If _borders IsNot Nothing AndAlso _borders.S(i) IsNot Nothing Then Return _borders.S(i)
            Return If(Parent Is Nothing, Nothing, Parent.Border(i))
        End Function

        Friend Function Grid() As LineDef
            If _grid IsNot Nothing AndAlso _grid.All IsNot Nothing Then Return _grid.All
            Return If(Parent Is Nothing, Nothing, Parent.Grid())
        End Function
    End Class

    Public Class StyleCollection
        Inherits ItemList(Of Style)
        Private ReadOnly _owner As Style
        Friend Sub New(owner As Style)
            _owner = owner
        End Sub
        ''' <summary>Adds a style whose Parent is the owning style.</summary>
        Public Overloads Function Add() As Style
            Dim s As New Style With {.Parent = _owner}
            Add(s)
            Return s
        End Function
    End Class

End Namespace
