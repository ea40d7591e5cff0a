' Stand-in of the ComponentOne preview library, written from the project's calls.
' Units, enums and the small value types the project uses. Lengths are kept in twips internally.
Namespace C1.C1Preview

    Public Enum UnitTypeEnum
        Twip = 0
        Point = 1
        Inch = 2
        Cm = 3
        Pixel = 4
    End Enum

    Public Enum AlignHorzEnum
        Left
        Center
        Right
        Justify
    End Enum

    Public Enum AlignVertEnum
        Top
        Center
        Bottom
    End Enum

    ' 0 is the default (not set).
    Public Enum FlowAlignEnum
        Near = 1
        Center = 2
        Far = 3
    End Enum

    ' 0 is the default; the project also uses the value 3.
    Public Enum SplitBehaviorEnum
        SplitIfNeeded = 1
        SplitIfLarge = 2
    End Enum

    Public Enum TableSizingModeEnum
        Auto
        Fixed
    End Enum

    Public Enum BreakEnum
        None
        Page
    End Enum

    Public Enum BusyStateEnum
        Dormant
        Generating
    End Enum

    Public Enum MeasurementDeviceEnum
        Screen
    End Enum

    ''' <summary>A length. A number without a unit is taken as twips; text that is not a number
    ''' with a known unit (in, cm, mm, pt, px, tw, twips) gives Empty, which means "automatic".</summary>
    Public Structure Unit
        Private _v As Double, _t As UnitTypeEnum, _set As Boolean
        Public Shared ReadOnly Empty As Unit

        Public Sub New(value As Double)
            Me.New(value, UnitTypeEnum.Twip)
        End Sub

        Public Sub New(value As Double, unitType As UnitTypeEnum)
            _v = value : _t = unitType : _set = True
        End Sub

        ''' <summary>
        ''' Text that is not a plain number with one of the listed units, such as a percentage like
        ''' 50% or an expression, matches nothing here and leaves the Unit Empty, so it is treated
        ''' as automatic; C1 instead sizes such values relative to the parent or other objects.
        ''' </summary>
        Public Sub New(text As String)
            Dim m = System.Text.RegularExpressions.Regex.Match(If(text, "").Trim().ToLowerInvariant(), "^([-+]?[0-9]*\.?[0-9]+)\s*([a-z]*)$")
            If Not m.Success Then Return
            Dim v = Double.Parse(m.Groups(1).Value, System.Globalization.CultureInfo.InvariantCulture)
            Select Case m.Groups(2).Value
                Case "", "tw", "twip", "twips" : _t = UnitTypeEnum.Twip
                Case "pt" : _t = UnitTypeEnum.Point
                Case "in" : _t = UnitTypeEnum.Inch
                Case "cm" : _t = UnitTypeEnum.Cm
                Case "mm" : _t = UnitTypeEnum.Cm : v /= 10
                Case "px" : _t = UnitTypeEnum.Pixel
                Case Else : Return
            End Select
            _v = v : _set = True
        End Sub

        Public ReadOnly Property Value As Double
            Get
                Return _v
            End Get
        End Property

        Friend ReadOnly Property IsEmpty As Boolean
            Get
                Return Not _set
            End Get
        End Property

        Private Shared Function PerTwip(t As UnitTypeEnum) As Double
            Select Case t
                Case UnitTypeEnum.Point : Return 20
                Case UnitTypeEnum.Inch : Return 1440
                Case UnitTypeEnum.Cm : Return 1440 / 2.54
                Case UnitTypeEnum.Pixel : Return 15
            End Select
            Return 1
        End Function

        ''' <summary>Twips (0 for Empty).</summary>
        Friend ReadOnly Property Tw As Double
            Get
                Return _v * PerTwip(_t)
            End Get
        End Property

        Public Function ConvertUnit(unitType As UnitTypeEnum) As Double
            Return Tw / PerTwip(unitType)
        End Function

        Public Overrides Function ToString() As String
            If Not _set Then Return "auto"
            Return _v.ToString(System.Globalization.CultureInfo.InvariantCulture) & Choose(_t + 1, "twips", "pt", "in", "cm", "px")
        End Function

        Public Shared Widening Operator CType(text As String) As Unit
            Return New Unit(text)
        End Operator

        Public Shared Widening Operator CType(value As Double) As Unit
            Return New Unit(value)
        End Operator
    End Structure

    Public Structure SizeD
        Public Width As Double
        Public Height As Double
    End Structure

    Public Structure UnitPoint
        Public X As Unit
        Public Y As Unit
        Public Sub New(x As Unit, y As Unit)
            Me.X = x : Me.Y = y
        End Sub
    End Structure

    Public Class LineDef
        Public Property Width As Unit
        Public Property Color As Color
        Public Sub New(width As Unit, color As Color)
            Me.Width = width : Me.Color = color
        End Sub
        Friend Function MakePen() As Pen
            Return New Pen(Color, CSng(Math.Max(Width.Tw, 1)))
        End Function
    End Class

    ''' <summary>Padding or spacing: four sides, each Empty until set.</summary>
    Public Class Offsets
        Friend ReadOnly S(3) As Unit ' Left, Top, Right, Bottom
        Public Property Left As Unit
            Get
                Return S(0)
            End Get
            Set(value As Unit)
                S(0) = value
            End Set
        End Property
        Public Property Top As Unit
            Get
                Return S(1)
            End Get
            Set(value As Unit)
                S(1) = value
            End Set
        End Property
        Public Property Right As Unit
            Get
                Return S(2)
            End Get
            Set(value As Unit)
                S(2) = value
            End Set
        End Property
        Public Property Bottom As Unit
            Get
                Return S(3)
            End Get
            Set(value As Unit)
                S(3) = value
            End Set
        End Property
        Public WriteOnly Property All As Unit
            Set(value As Unit)
                For i = 0 To 3 : S(i) = value : Next
            End Set
        End Property
    End Class

    Public Class Borders
        Friend ReadOnly S(3) As LineDef ' Left, Top, Right, Bottom
        Public Property Left As LineDef
            Get
                Return S(0)
            End Get
            Set(value As LineDef)
                S(0) = value
            End Set
        End Property
        Public Property Top As LineDef
            Get
                Return S(1)
            End Get
            Set(value As LineDef)
                S(1) = value
            End Set
        End Property
        Public Property Right As LineDef
            Get
                Return S(2)
            End Get
            Set(value As LineDef)
                S(2) = value
            End Set
        End Property
        Public Property Bottom As LineDef
            Get
                Return S(3)
            End Get
            Set(value As LineDef)
                S(3) = value
            End Set
        End Property
        Public WriteOnly Property All As LineDef
            Set(value As LineDef)
                For i = 0 To 3 : S(i) = value : Next
            End Set
        End Property
    End Class

    Public Class TableLines
        Public Property All As LineDef
    End Class

    ''' <summary>A plain list; the collections the project reaches through members.</summary>
    Public Class ItemList(Of T)
        Implements IEnumerable(Of T)
        Friend ReadOnly L As New List(Of T)

        Public Function Add(item As T) As Integer
            Insert(L.Count, item)
            Return L.Count - 1
        End Function
        Public Overridable Sub Insert(index As Integer, item As T)
            L.Insert(index, item)
        End Sub
        Public Sub Remove(item As T)
            L.Remove(item)
        End Sub
        Public Sub Clear()
            L.Clear()
        End Sub
        Public ReadOnly Property Count As Integer
            Get
                Return L.Count
            End Get
        End Property
        Default Public ReadOnly Property Item(index As Integer) As T
            Get
                Return L(index)
            End Get
        End Property
        Public Function GetEnumerator() As IEnumerator(Of T) Implements IEnumerable(Of T).GetEnumerator
            Return L.GetEnumerator()
        End Function
        Private Function GetEnumerator1() As IEnumerator Implements IEnumerable.GetEnumerator
            Return L.GetEnumerator()
        End Function
    End Class

End Namespace
