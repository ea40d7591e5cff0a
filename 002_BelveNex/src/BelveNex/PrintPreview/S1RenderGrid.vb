Imports C1.C1Preview

Namespace BelveNex.PrintPreview

    ''' <summary>
    ''' Represents a grid object that can be added to a report
    ''' </summary>
    Public Class S1RenderGrid
        Inherits RenderTable

#Region "Class Variables"

        Private M_STR_Delimiter As String = "|"
        ''' <summary>
        ''' The parameterless constructor leaves this at the Char default; only the canvas
        ''' constructor sets it to |.
        ''' </summary>
        Private M_CHR_ColumnSeparator As Char
        Private m_intCurrentColIndex As Integer
        Private m_intCurrentRowIndex As Integer
        Private m_CellStyle As Style
        Private m_FillColor As System.Drawing.Color
        Private m_HdrStyle As Style
        Private m_objOutputCanvas As S1RenderArea
        Private M_CHR_RowSeparator As Char
        Private m_TxtStyle As Style
#End Region

#Region "Constructor"

        ''' <summary>
        ''' Constructs a new RenderGrid base class
        ''' </summary>
        Public Sub New()

        End Sub

        ''' <summary>
        ''' Constructs a new RenderGrid base class, which is bound to the output canvas of a S1PrintDocument report
        ''' </summary>
        ''' <param name="objOutputCanvas">Specifies the output canvas, i.e. the S1PrintDocument report object, to which the grid shall be added</param>
        Public Sub New(ByVal objOutputCanvas As S1RenderArea)
            m_objOutputCanvas = objOutputCanvas
            ' FillCells(String) splits on this to decide how many rows to add.
            M_CHR_RowSeparator = ControlChars.Lf
            M_CHR_ColumnSeparator = "|"c

            'Setting the current indices to the first row/column cell
            '(this seem to be necessary)
            m_intCurrentColIndex = 0
            m_intCurrentRowIndex = 0

            'Adds default style objects for the header and text styles
            m_HdrStyle = m_objOutputCanvas.S1PrintDocument.Style.Children.Add()
            m_TxtStyle = m_objOutputCanvas.S1PrintDocument.Style.Children.Add()
        End Sub

#End Region

#Region "Creating Cell Content Methods"

        ''' <summary>
        ''' Stores text in the next default cell
        ''' </summary>
        ''' <param name="Text">The text to be stored in the current cell</param>
        Public Function CellText(ByVal Text As String) As RenderObject
            ' No TextStyle, no padding, and the current column index stays put; AppendCellText
            ' does all three.
            Dim renText As RenderText = New RenderText(Text)
            Cells(m_intCurrentRowIndex, m_intCurrentColIndex).RenderObject = renText
            Return renText
        End Function

        ''' <summary>
        ''' Stores text in the specified cell column, but leaves the current column index intact
        ''' </summary>
        ''' <param name="col">Specifies the column</param>
        ''' <param name="Text">The text to be stored in the cell</param>
        Public Function CellText(ByVal col As Integer, ByVal Text As String) As RenderObject
            Dim txt As RenderText = New RenderText(Text)
            Cells(m_intCurrentRowIndex, col).RenderObject = txt
            Return txt
        End Function

        ''' <summary>
        ''' Appends text cells to a row in the render grid
        ''' </summary>
        ''' <param name="Texts">The next text cell</param>
        Public Function AppendCellText(ByVal ParamArray Texts() As String) As RenderObject

            Dim celltxt As RenderText = Nothing
            Dim strTexts As String = ""
            Dim strText As String

            Dim aryCells As String()

            ' Leading empty texts are dropped without a separator, but later ones are kept: ("",
            ' "a", "b") gives "a|b" and two cells, while ("a", "", "b") gives "a||b" and three.
            For Each strText In Texts
                If strTexts = "" Then
                    strTexts = strText
                Else
                    strTexts += ColumnSeparator & strText
                End If
            Next

            ' A separator in a text starts a new cell too. An empty argument list still yields one
            ' empty cell.
            aryCells = strTexts.Split(ColumnSeparator)

            For n As Integer = 0 To aryCells.Length - 1

                celltxt = New RenderText(aryCells(n), Me.TextStyle)

                ' Alignment is read from the cell before its content is set, and 1mm of padding
                ' goes on the aligned side so the text clears the cell border.
                If Me.Cells(Me.CurrentRowIndex, Me.CurrentColumnIndex).Style.TextAlignHorz = AlignHorzEnum.Left Then
                    celltxt.Style.Padding.Left = "1mm"
                ElseIf Me.Cells(Me.CurrentRowIndex, Me.CurrentColumnIndex).Style.TextAlignHorz = AlignHorzEnum.Right Then
                    celltxt.Style.Padding.Right = "1mm"
                End If

                Me.Cells(Me.CurrentRowIndex, Me.CurrentColumnIndex).RenderObject = celltxt
                ' SplitIfLarge lets this row break across pages only when it cannot fit on one
                ' page.
                Me.Rows(Me.CurrentRowIndex).SplitBehavior = SplitBehaviorEnum.SplitIfLarge

                ' The column index never wraps to a new row; callers move rows with InsertRow or
                ' CurrentRowIndex.
                Me.CurrentColumnIndex += 1
            Next

            ' Returns the last cell's text. Split always gives at least one part, so this is never
            ' Nothing.
            Return celltxt
        End Function

        ''' <summary>
        ''' Appends an arbitrary RenderObject to the next cell
        ''' </summary>
        ''' <param name="ro">The RenderObject to be appended</param>
        Public Sub AppendCellObject(ByVal ro As RenderObject)
            ' Unlike AppendCellText, this adds no padding and no split behaviour.
            Cells(Me.CurrentRowIndex, Me.CurrentColumnIndex).RenderObject = ro
            Me.CurrentColumnIndex += 1
        End Sub

        ''' <summary>
        ''' Sets the background color for the specified cell
        ''' </summary>
        ''' <param name="Column">Specifies the column</param>
        ''' <param name="Clr">Specifies the background color</param>
        Public Sub CellBackColor(ByVal Column As Integer, ByVal Clr As System.Drawing.Color)
            ' CellStyle rather than Style, so the background fills the whole cell of the current
            ' row.
            Cells(m_intCurrentRowIndex, Column).CellStyle.BackColor = Clr
        End Sub

        ''' <summary>
        ''' Sets span count for the specified cell
        ''' </summary>
        ''' <param name="Column">Specifies the column</param>
        ''' <param name="SpanCount">Specifies the number of columns that should be spanned by the cell</param>
        Public Sub CellSpan(ByVal Column As Integer, ByVal SpanCount As Integer)
            ' Cells covered by the span to the right are hidden behind this one.
            Cells(m_intCurrentRowIndex, Column).SpanCols = SpanCount
        End Sub

        ''' <summary>
        ''' Sets the horizontal text alignment for the specified cell
        ''' </summary>
        ''' <param name="Column">Specifies the column</param>
        ''' <param name="Alignment">Specifies the text alignment</param>
        Public Sub CellTextAlignHorz(ByVal Column As Integer, ByVal Alignment As AlignHorzEnum)
            Cells(m_intCurrentRowIndex, Column).CellStyle.TextAlignHorz = Alignment
        End Sub

        ''' <summary>
        ''' Sets the word wrap mode for the specified cell
        ''' </summary>
        ''' <param name="Column">Specifies the according column</param>
        ''' <param name="WordWrap">Specifies the new mode</param>
        Public Sub CellWordWrap(ByVal Column As Integer, ByVal WordWrap As Boolean)
            Cells(m_intCurrentRowIndex, Column).CellStyle.WordWrap = WordWrap
        End Sub

#End Region

#Region "Creating Column Formats Methods"
        ''' <summary>
        ''' Sets column formats according to the information provided by the passed text
        ''' </summary>
        ''' <param name="args">Specifies the new column format text, i.e. a series of strings separated by the ColumnSeparator character</param>
        Public Sub ColumnFormats(ByVal ParamArray args() As String)
            Dim strColFormatString As String = ""
            Dim s As String

            For Each s In args
                If strColFormatString = "" Then
                    strColFormatString = s
                Else

                    ' Same join rule as AppendCellText: leading empty arguments are dropped.
                    strColFormatString += Me.ColumnSeparator & s
                End If
            Next
            Call ColumnFormats(strColFormatString)
        End Sub

        ''' <summary>
        ''' Sets column formats according to the information provided by the passed text
        ''' </summary>
        ''' <param name="ColumnFormat">Specifies the new column format text, i.e. a series of strings separated by the ColumnSeparator character</param>
        ''' <remarks>
        ''' E.g.: ColumnFormats(".5|.3|.2")
        ''' </remarks>
        Public Sub ColumnFormats(ByVal ColumnFormat As String)
            Dim blnIsFilter As Boolean = False

            Dim strFormats As String() = ColumnFormat.Split(Me.ColumnSeparator)
            Dim c As Char

            Dim s As Style
            Dim str As String
            Dim colwidth As String = ""

            ' Every call inserts a fresh row 0 for the headings, so data rows already present
            ' shift down by one.
            Me.Rows.Insert(0, 1)
            ' Setting both parents makes row 0 take ambient properties (font, text colour) and
            ' non-ambient ones (background, borders) from HeaderStyle. Replacing HeaderStyle later
            ' does not change groups already set here.
            Me.RowGroups(0, 1).Style.Parent = Me.HeaderStyle
            Me.RowGroups(0, 1).Style.AmbientParent = Me.HeaderStyle

            For n As Integer = 0 To strFormats.Length - 1
                str = strFormats(n)

                ' Reading Cols(n) beyond the current count grows the table, so the format string
                ' decides the column count.
                s = Me.Cols(n).Style
                colwidth = ""
                s.TextAlignVert = AlignVertEnum.Top

                ' Codes may come in any order, and every other character is kept as part of the
                ' width: "<2.5" means left-aligned and 2.5cm wide.
                For Each c In str
                    Select Case c
                        Case "<"c
                            s.TextAlignHorz = AlignHorzEnum.Left
                        Case "^"c
                            s.TextAlignHorz = AlignHorzEnum.Center
                        Case ">"c
                            s.TextAlignHorz = AlignHorzEnum.Right
                        Case "="c
                            s.TextAlignHorz = AlignHorzEnum.Justify

                        Case "+"c
                            s.TextAlignVert = AlignVertEnum.Center
                        Case "_"c
                            s.TextAlignVert = AlignVertEnum.Bottom

                        ' ":" is meant for narrow columns: the text is centred and turned 90
                        ' degrees.
                        Case ":"c
                            s.TextAlignHorz = AlignHorzEnum.Center
                            s.TextAngle = 90
                        Case "~"c
                            s.WordWrap = False
                        Case "!"c
                            blnIsFilter = True
                        Case Else
                            colwidth = colwidth & c
                    End Select
                Next c
                ' Bare numbers are taken as centimetres: ".5" becomes ".5cm", while "4cm" is kept
                ' as it is.
                If Not (colwidth.EndsWith("cm")) Then
                    colwidth += "cm"
                End If
                Me.Cols(n).Width = colwidth
            Next n

        End Sub

        ''' <summary>
        ''' Sets column headings for the grid
        ''' </summary>
        ''' <param name="args">Specifies the column heading text, i.e. a series of strings separated by the ColumnSeparator character</param>
        Public Sub ColumnHeadings(ByVal ParamArray args() As String)
            Dim strColumnHeadings As String = ""
            Dim s As String

            For Each s In args
                If strColumnHeadings = "" Then
                    strColumnHeadings = s
                Else
                    strColumnHeadings += Me.ColumnSeparator & s
                End If

            Next


            Call ColumnHeadings(strColumnHeadings)
        End Sub

        ''' <summary>
        ''' Sets column headings for the grid
        ''' </summary>
        ''' <param name="ColumnColumnHeadings">Specifies the column heading text, i.e. a series of strings separated by the ColumnSeparator character</param>
        ''' <remarks>
        ''' E.g.: ColumnHeadings("Number|Text|Price")
        ''' </remarks>
        Public Sub ColumnHeadings(ByVal ColumnColumnHeadings As String)
            Dim blnRotated As Boolean = False
            Dim rt As RenderText
            Dim str As String = ""

            ' Auto sizing lets row 0 grow to fit rotated headings.
            Me.RowSizingMode = TableSizingModeEnum.Auto

            ' Heading i goes to row 0, column i, which is the row ColumnFormats inserts, so
            ' ColumnFormats should come first.
            Dim ary As String() = ColumnColumnHeadings.Split(Me.ColumnSeparator)
            Dim i As Integer
            For i = 0 To ary.Length - 1
                str = ary(i)
                blnRotated = False
                ' A leading "!" marks a rotated heading and is stripped: "!Qty" prints "Qty"
                ' turned 90 degrees.
                If str.StartsWith("!") Then
                    str = Mid(str, 2)
                    blnRotated = True
                End If
                rt = New RenderText(str, Me.HeaderStyle)
                ' Bottom alignment makes headings of different heights share a baseline.
                Me.Cells(0, i).Style.TextAlignVert = AlignVertEnum.Bottom
                If blnRotated Then
                    rt.Style.TextAngle = 90
                    Me.Cells(0, i).Style.TextAlignHorz = AlignHorzEnum.Left
                    Me.Cells(0, i).Style.TextAlignVert = AlignVertEnum.Center
                Else
                    If Me.Cells(0, i).Style.TextAlignHorz = AlignHorzEnum.Left Then
                        rt.Style.Padding.Left = "1mm"
                    ElseIf Me.Cells(0, i).Style.TextAlignHorz = AlignHorzEnum.Right Then
                        rt.Style.Padding.Right = "1mm"
                    End If
                End If
                Me.Cells(0, i).RenderObject = rt

            Next i
            ' Data filling starts under the heading row. The column index is left as it is.
            m_intCurrentRowIndex = 1
        End Sub

#End Region


        ''' <summary>
        ''' Fills a row in the render grid
        ''' </summary>
        ''' <param name="args">The next text cell</param>
        Public Sub FillCells(ByVal ParamArray args() As String)
            Dim strText As String = ""
            Dim s As String

            For Each s In args
                If strText = "" Then
                    strText = s
                Else
                    strText += Me.ColumnSeparator & s
                End If
            Next
            Call FillCells(strText)
        End Sub
        ''' <summary>
        ''' Fills a row in the render grid
        ''' </summary>
        ''' <param name="Data">The text, i.e. a series of text parts separated by the ColumnSeparator character, to be appended</param>
        Public Sub FillCells(ByVal Data As String)
            Dim aryRows As String() = Data.Split(Me.RowSeparator)
            Dim col As Integer

            ' New rows start after the last existing row, not at CurrentRowIndex.
            Dim cntrow As Integer = Me.Rows.Count
            Dim firstCol As Integer = CurrentColumnIndex
            For row As Integer = cntrow To cntrow + aryRows.Length - 1

                Dim aryCols As String() = aryRows(row - cntrow).Split(Me.ColumnSeparator)

                ' Columns before the starting CurrentColumnIndex are left empty in every added row.
                For col = firstCol To aryCols.Length - 1
                    Dim celltxt As New RenderText(aryCols(col), Me.TextStyle)

                    If Me.Cells(row, col).Style.TextAlignHorz = AlignHorzEnum.Left Then
                        celltxt.Style.Padding.Left = "1mm"
                    ElseIf Me.Cells(row, col).Style.TextAlignHorz = AlignHorzEnum.Right Then
                        celltxt.Style.Padding.Right = "1mm"
                    End If

                    Me.Cells(row, col).RenderObject = celltxt

                Next
                ' After the loop, col is one past the last column filled.
                CurrentColumnIndex = col
                CurrentRowIndex = row
            Next row
        End Sub

        ''' <summary>
        ''' Inserts a new row at the end of the grid
        ''' </summary>
        Public Sub InsertRow()
            Dim intRow As Integer = Me.Rows.Count
            ' Inserting at Count places the new row after the current last row.
            Me.Rows.Insert(intRow, 1)
            Me.Rows(intRow).SplitBehavior = SplitBehaviorEnum.SplitIfLarge
            ' The current row becomes one past the last row; the next cell access there grows the
            ' table.
            m_intCurrentRowIndex = Me.Rows.Count
            m_intCurrentColIndex = 0
        End Sub

        ''' <summary>
        ''' Moves to the next cell within the current row
        ''' </summary>
        Public Sub MoveToNextCell()
            ' The index can reach Cols.Count, one past the last column, but no further.
            If m_intCurrentColIndex < Me.Cols.Count Then
                m_intCurrentColIndex += 1
            End If
        End Sub

#Region "Properties"
        ''' <summary>
        ''' Gets all cells that are part of the specified column
        ''' </summary>
        ''' <param name="index">Specifies the according column</param>
        Default Public Shadows ReadOnly Property Column(ByVal index As Integer) As TableCol
            Get
                ' Because this is the default property, grid(n) returns column n.
                Return Me.Cols(index)
            End Get
        End Property

        ''' <summary>
        ''' Gets or sets the character to be used as text cell delimiter
        ''' <remarks>
        ''' The default character is |
        ''' </remarks>
        ''' </summary>
        Public Property ColumnSeparator() As Char
            Get
                Return Me.M_CHR_ColumnSeparator
            End Get
            Set(ByVal Value As Char)
                Me.M_CHR_ColumnSeparator = Value
            End Set
        End Property

        ''' <summary>
        ''' Gets the table cell, which is currently referenced by the S1RenderGrid's m_intCurrentRowIndex and m_intCurrentColIndex variables
        ''' </summary>
        Public ReadOnly Property CurrentCell() As TableCell
            Get

                Return Cells(m_intCurrentRowIndex, m_intCurrentColIndex)
            End Get
        End Property

        Public ReadOnly Property CurrentCellStyle() As Style
            Get
                ' Uses the column before the current one, i.e. the cell most recently filled by
                ' AppendCellText or AppendCellObject, which advance the index after filling.
                Return Cells(Me.CurrentRowIndex, Me.CurrentColumnIndex - 1).Style
            End Get
        End Property

        ''' <summary>
        ''' Returns the current column index
        ''' </summary>
        Public Property CurrentColumnIndex() As Integer
            Get
                Return m_intCurrentColIndex
            End Get
            Set(ByVal Val As Integer)
                m_intCurrentColIndex = Val
            End Set
        End Property

        ''' <summary>
        ''' Returns the current row
        ''' </summary>
        Public ReadOnly Property CurrentRow() As TableRow
            Get
                Return Rows(m_intCurrentRowIndex)
            End Get
        End Property

        ''' <summary>
        ''' Returns the current row index
        ''' </summary>
        Public Property CurrentRowIndex() As Integer
            Get
                Return m_intCurrentRowIndex
            End Get
            Set(ByVal Val As Integer)
                m_intCurrentRowIndex = Val
            End Set
        End Property

        ''' <summary>
        ''' Gets or sets the character to be used as row delimiter
        ''' <remarks>
        ''' The default character is LF (Line Feed)
        ''' </remarks>
        ''' </summary>
        Public Property RowSeparator() As Char
            Get
                Return M_CHR_RowSeparator
            End Get
            Set(ByVal Value As Char)
                M_CHR_RowSeparator = Value
            End Set
        End Property

        ''' <summary>
        ''' Gets the number of cells in the current row (i.e. the number of columns)
        ''' </summary>
        Public ReadOnly Property CellCount() As Integer
            Get
                ' Counts the table's columns, whether or not the current row has content in them.
                Return Me.Cols.Count
            End Get
        End Property

        Public Property HeaderStyle() As Style
            Get
                Return m_HdrStyle
            End Get
            Set(ByVal Val As Style)
                m_HdrStyle = Val
            End Set
        End Property

        ''' <summary>
        ''' Used for the text created by AppendCellText and FillCells; CellText ignores it.
        ''' </summary>
        Public Property TextStyle() As Style
            Get
                Return m_TxtStyle
            End Get
            Set(ByVal Val As Style)
                m_TxtStyle = Val
            End Set
        End Property

#End Region

    End Class

End Namespace
