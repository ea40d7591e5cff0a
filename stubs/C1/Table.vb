' Stand-in of the ComponentOne preview library, written from the project's calls.
' Tables: cells created on first use, rows and columns, spans, row groups.
Namespace C1.C1Preview

    Public Class RenderTable
        Inherits RenderObject
        Friend ReadOnly RowL As New List(Of TableRow), ColL As New List(Of TableCol)
        Friend ReadOnly CellMap As New System.Collections.Generic.Dictionary(Of Long, TableCell)
        Friend ReadOnly Groups As New List(Of TableVectorGroup)
        Private _cover As System.Collections.Generic.Dictionary(Of Long, TableCell)

        Public ReadOnly Property Cells As TableCellCollection
        Public ReadOnly Property Rows As TableRowCollection
        Public ReadOnly Property Cols As TableColCollection
        Public ReadOnly Property RowGroups As TableVectorGroupCollection
        Public ReadOnly Property CellStyle As New Style
        ''' <summary>
        ''' RowSizingMode and RowsSplitBehavior are only stored in this stub and nothing reads them
        ''' back, since it lays out no pages; in the real library they steer how rows are sized and
        ''' how they break across pages.
        ''' </summary>
        Public Property RowSizingMode As TableSizingModeEnum
        Public Property RowsSplitBehavior As SplitBehaviorEnum

        Public Sub New()
            Cells = New TableCellCollection(Me) : Rows = New TableRowCollection(Me)
            Cols = New TableColCollection(Me) : RowGroups = New TableVectorGroupCollection(Me)
            CellStyle.Up = Function() New Style() {Style}
        End Sub

        Public Sub New(rows As Integer, cols As Integer)
            Me.New()
            Grow(rows, cols)
        End Sub

        Friend Sub Grow(rows As Integer, cols As Integer)
            While RowL.Count < rows : RowL.Add(New TableRow(Me)) : End While
            While ColL.Count < cols : ColL.Add(New TableCol(Me)) : End While
        End Sub

        Friend Shared Function Key(r As Integer, c As Integer) As Long
            Return CLng(r) << 20 Or c
        End Function

        Friend Sub Changed()
            _cover = Nothing
        End Sub

        ''' <summary>The cell at or spanning over (row, col), or Nothing.</summary>
        Friend Function Covering(r As Integer, c As Integer) As TableCell
            If _cover Is Nothing Then
                _cover = New System.Collections.Generic.Dictionary(Of Long, TableCell)
                For Each t In CellMap.Values
                    For rr = t.Row To t.Row + Math.Max(t.SpanRows, 1) - 1
                        For cc = t.Col To t.Col + Math.Max(t.SpanCols, 1) - 1
                            If Not _cover.ContainsKey(Key(rr, cc)) OrElse (rr = t.Row AndAlso cc = t.Col) Then _cover(Key(rr, cc)) = t
                        Next
                    Next
                Next
            End If
            Dim x As TableCell = Nothing
            _cover.TryGetValue(Key(r, c), x)
            Return x
        End Function
    End Class

    Public Class TableCell
        Friend ReadOnly Table As RenderTable
        Private _ro As RenderObject, _sr As Integer = 1, _sc As Integer = 1
        Public ReadOnly Property Row As Integer
        Public ReadOnly Property Col As Integer
        Public ReadOnly Property Style As New Style
        Public ReadOnly Property CellStyle As New Style

        Friend Sub New(t As RenderTable, r As Integer, c As Integer)
            Table = t : _Row = r : _Col = c
            Style.Up = Function() (From g In t.Groups Where Row >= g.Start AndAlso Row < g.Start + g.Count Select g.Style) _
                .Concat({t.RowL(Row).Style, t.ColL(Col).Style, t.Style}).ToArray()
            CellStyle.Up = Function() New Style() {t.RowL(Row).CellStyle, t.ColL(Col).CellStyle, t.CellStyle}
        End Sub

        Friend Sub Move(r As Integer)
            _Row = r
        End Sub

        Public Property RenderObject As RenderObject
            Get
                Return _ro
            End Get
            Set(value As RenderObject)
                If _ro IsNot Nothing Then _ro.Cell = Nothing
                _ro = value
                If value IsNot Nothing Then value.Cell = Me : value.Container = Nothing
            End Set
        End Property
        ''' <summary>Sets the cell's content to a RenderText holding the text.</summary>
        Public Property Text As String
            Get
                Dim t = TryCast(_ro, RenderText)
                Return If(t Is Nothing, Nothing, t.Text)
            End Get
            Set(value As String)
                RenderObject = New RenderText(value)
            End Set
        End Property
        Public Property SpanRows As Integer
            Get
                Return _sr
            End Get
            Set(value As Integer)
                _sr = Math.Max(1, value) : Table.Grow(Row + _sr, 0) : Table.Changed()
            End Set
        End Property
        Public Property SpanCols As Integer
            Get
                Return _sc
            End Get
            Set(value As Integer)
                _sc = Math.Max(1, value) : Table.Grow(0, Col + _sc) : Table.Changed()
            End Set
        End Property
    End Class

    Public Class TableCellCollection
        Private ReadOnly _t As RenderTable
        Friend Sub New(t As RenderTable)
            _t = t
        End Sub
        ''' <summary>The cell at (row, col), created on first use.</summary>
        Default Public ReadOnly Property Item(row As Integer, col As Integer) As TableCell
            Get
                Dim c As TableCell = Nothing
                If Not _t.CellMap.TryGetValue(RenderTable.Key(row, col), c) Then
                    _t.Grow(row + 1, col + 1)
                    c = New TableCell(_t, row, col)
                    _t.CellMap(RenderTable.Key(row, col)) = c
                    _t.Changed()
                End If
                Return c
            End Get
        End Property
        ''' <summary>The existing cell at or spanning over (row, col), or Nothing.</summary>
        Public Function FindCell(row As Integer, col As Integer) As TableCell
            Return _t.Covering(row, col)
        End Function
    End Class

    Public Class TableVector
        Friend ReadOnly Table As RenderTable
        Public ReadOnly Property Style As New Style
        Public ReadOnly Property CellStyle As New Style
        ''' <summary>
        ''' SizingMode and SplitBehavior are only stored here and change nothing, since this stub
        ''' measures and splits no rows or columns, unlike the real library.
        ''' </summary>
        Public Property SizingMode As TableSizingModeEnum
        Public Property SplitBehavior As SplitBehaviorEnum
        Friend Sub New(t As RenderTable)
            Table = t
            Style.Up = Function() New Style() {t.Style}
        End Sub
    End Class

    Public Class TableRow
        Inherits TableVector
        ''' <summary>
        ''' Height and Width are only stored values; no layout in this stub measures or applies
        ''' them, while the real library sizes the row or column from them when it renders.
        ''' </summary>
        Public Property Height As Unit
        Friend Sub New(t As RenderTable)
            MyBase.New(t)
        End Sub
    End Class

    Public Class TableCol
        Inherits TableVector
        Public Property Width As Unit
        Friend Sub New(t As RenderTable)
            MyBase.New(t)
        End Sub
    End Class

    Public Class TableRowCollection
        Private ReadOnly _t As RenderTable
        Friend Sub New(t As RenderTable)
            _t = t
        End Sub
        Default Public ReadOnly Property Item(index As Integer) As TableRow
            Get
                _t.Grow(index + 1, 0)
                Return _t.RowL(index)
            End Get
        End Property
        Public ReadOnly Property Count As Integer
            Get
                Return _t.RowL.Count
            End Get
        End Property
        ''' <summary>Inserts count empty rows before index; later cells and groups move down.</summary>
        Public Sub Insert(index As Integer, count As Integer)
            _t.Grow(index, 0)
            For i = 1 To count : _t.RowL.Insert(index, New TableRow(_t)) : Next
            Dim moved = _t.CellMap.Values.ToList()
            _t.CellMap.Clear()
            For Each c In moved
                If c.Row >= index Then c.Move(c.Row + count)
                _t.CellMap(RenderTable.Key(c.Row, c.Col)) = c
            Next
            For Each g In _t.Groups
                If g.Start >= index Then g.Start += count
            Next
            _t.Changed()
        End Sub
    End Class

    Public Class TableColCollection
        Private ReadOnly _t As RenderTable
        Friend Sub New(t As RenderTable)
            _t = t
        End Sub
        Default Public ReadOnly Property Item(index As Integer) As TableCol
            Get
                _t.Grow(0, index + 1)
                Return _t.ColL(index)
            End Get
        End Property
        Public ReadOnly Property Count As Integer
            Get
                Return _t.ColL.Count
            End Get
        End Property
    End Class

    Public Class TableVectorGroup
        Friend Start, Count As Integer
        Public ReadOnly Property Style As New Style
        ''' <summary>
        ''' SplitBehavior, PageHeader and PageFooter are only stored in this stub; it renders no
        ''' pages, so no group is kept together or repeated at a page's top or bottom, as the real
        ''' library does when the table runs over pages.
        ''' </summary>
        Public Property SplitBehavior As SplitBehaviorEnum
        ''' <summary>Repeat these rows at the top of every page the table runs over.</summary>
        Public Property PageHeader As Boolean
        ''' <summary>Repeat these rows at the bottom of every page the table runs over.</summary>
        Public Property PageFooter As Boolean
    End Class

    Public Class TableVectorGroupCollection
        Private ReadOnly _t As RenderTable
        Friend Sub New(t As RenderTable)
            _t = t
        End Sub
        ''' <summary>The group of count rows from start, created on first use.</summary>
        Default Public ReadOnly Property Item(start As Integer, count As Integer) As TableVectorGroup
            Get
                Dim g = _t.Groups.FirstOrDefault(Function(x) x.Start = start AndAlso x.Count = count)
                If g Is Nothing Then
                    g = New TableVectorGroup With {.Start = start, .Count = count}
                    g.Style.Up = Function() New Style() {_t.Style}
                    _t.Groups.Add(g)
                    _t.Grow(start + count, 0)
                End If
                Return g
            End Get
        End Property
    End Class

End Namespace
