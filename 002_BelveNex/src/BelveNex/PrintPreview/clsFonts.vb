' Models font and colour settings. clsFontItem holds one setting's name, size, colours and style
' flags, and clsFonts keeps two collections of such items, custom and editor, choosing one as
' current. The ColorUsing value decides which collection CurrentFontItems returns, and custom is
' selected from construction. Dispose empties both collections and drops them, after which
' CurrentFontItems returns Nothing.
Option Compare Text

Namespace BelveNex.PrintPreview
''' <summary>
''' This is a plain data holder: no assignment validates or converts anything, so names and colour
''' strings are kept exactly as given.
''' </summary>
Public Class clsFontItem
    Private m_FontFor As String
    Private m_Id As Integer
    Private m_DisplayName As String
    Private m_Name As String
    ''' <summary>
    ''' The size is stored as Double so the Size property can take fractional sizes, although the
    ''' constructor and Add accept only whole-number sizes.
    ''' </summary>
    Private m_Size As Double
    Private m_Foreground As String
    Private m_Background As String
    Private m_Bold As Boolean
    Private m_Italic As Boolean
    Private m_Underline As Boolean
    Private m_isCodeFont As Boolean
    Private m_AllowColorMaintenance As Boolean
    Private m_ShowDisabled As Boolean

    Private g_enUS As New Globalization.CultureInfo("en-US")

    ''' <summary>
    ''' This constructor leaves strings as Nothing, Size as 0 and every flag False until the
    ''' properties are set.
    ''' </summary>
    Public Sub New()

    End Sub
    ''' <summary>
    ''' Assigns all thirteen settings in one call, and FontSize widens from Integer to Double.
    ''' </summary>
    Public Sub New(ByVal FontFor As String, ByVal Id As Integer, ByVal DisplayName As String, ByVal FontName As String, ByVal FontSize As Integer, ByVal FontForeground As String, ByVal FontBackground As String, ByVal FontBold As Boolean, ByVal FontItalic As Boolean, ByVal FontUnderline As Boolean, ByVal isCodeFont As Boolean, ByVal AllowColorMainenance As Boolean, ByVal ShowDisabled As Boolean)
        MyBase.New()
        m_FontFor = FontFor
        m_Id = Id
        m_DisplayName = DisplayName
        m_Name = FontName
        m_Size = FontSize
        m_Foreground = FontForeground
        m_Background = FontBackground
        m_Bold = FontBold
        m_Italic = FontItalic
        m_Underline = FontUnderline
        m_isCodeFont = isCodeFont
        m_AllowColorMaintenance = AllowColorMainenance
        m_ShowDisabled = ShowDisabled
    End Sub


    ''' <summary>
    ''' Overwrites every field of this same instance with the same assignments as the constructor.
    ''' Nothing is appended to any collection, so calling it twice keeps only the second set of
    ''' values.
    ''' </summary>
    Public Sub Add(ByVal FontFor As String, ByVal Id As Integer, ByVal DisplayName As String, ByVal FontName As String, ByVal FontSize As Integer, ByVal FontForeground As String, ByVal FontBackground As String, ByVal FontBold As Boolean, ByVal FontItalic As Boolean, ByVal FontUnderline As Boolean, ByVal isCodeFont As Boolean, ByVal AllowColorMainenance As Boolean, ByVal ShowDisabled As Boolean)
        m_FontFor = FontFor
        m_Id = Id
        m_DisplayName = DisplayName
        m_Name = FontName
        m_Size = FontSize
        m_Foreground = FontForeground
        m_Background = FontBackground
        m_Bold = FontBold
        m_Italic = FontItalic
        m_Underline = FontUnderline
        m_isCodeFont = isCodeFont
        m_AllowColorMaintenance = AllowColorMainenance
        m_ShowDisabled = ShowDisabled
    End Sub

    Property FontFor As String
        Get
            Return m_FontFor
        End Get
        Set(value As String)
            m_FontFor = value
        End Set
    End Property

    Property ID As Integer
        Get
            Return m_Id
        End Get
        Set(value As Integer)
            m_Id = value
        End Set
    End Property

    Property DisplayName As String
        Get
            Return m_DisplayName
        End Get
        Set(value As String)
            m_DisplayName = value
        End Set
    End Property

    Property Name As String
        Get
            Return m_Name
        End Get
        Set(value As String)
            m_Name = value
        End Set
    End Property

    Property Size As Double
        Get
            Return m_Size
        End Get
        Set(value As Double)
            m_Size = value
        End Set
    End Property

    Property Foreground As String
        Get
            Return m_Foreground
        End Get
        Set(value As String)
            m_Foreground = value
        End Set
    End Property

    Property Background As String
        Get
            Return m_Background
        End Get
        Set(value As String)
            m_Background = value
        End Set
    End Property

    Property Bold As Boolean
        Get
            Return m_Bold
        End Get
        Set(value As Boolean)
            m_Bold = value
        End Set
    End Property

    Property Italic As Boolean
        Get
            Return m_Italic
        End Get
        Set(value As Boolean)
            m_Italic = value
        End Set
    End Property

    Property Underline As Boolean
        Get
            Return m_Underline
        End Get
        Set(value As Boolean)
            m_Underline = value
        End Set
    End Property

    Property isCodeFont As Boolean
        Get
            Return m_isCodeFont
        End Get
        Set(value As Boolean)
            m_isCodeFont = value
        End Set
    End Property

    Property AllowColorMaintenance As Boolean
        Get
            Return m_AllowColorMaintenance
        End Get
        Set(value As Boolean)
            m_AllowColorMaintenance = value
        End Set
    End Property

    Property ShowDisabled As Boolean
        Get
            Return m_ShowDisabled
        End Get
        Set(value As Boolean)
            m_ShowDisabled = value
        End Set
    End Property
End Class


Public Class clsFonts
    Implements IDisposable
#Region " Font Related "
    Private m_ColorMode As Boolean
    Private m_colorUsing As enColorUsing
    Private m_CustomFontItems As clsFontItems
    Private m_EditorFontItems As clsFontItems
    ''' <summary>
    ''' Holds a cached reference to the collection ColorUsing selected. CurrentFontItems does not
    ''' read it but works out the choice from m_colorUsing on each read.
    ''' </summary>
    Private m_CurrentFontItems As clsFontItems

    ''' <summary>
    ''' Both collections start empty and custom is selected, which matches the Case Else fallback
    ''' used in this class.
    ''' </summary>
    Sub New()
        m_CustomFontItems = New clsFontItems
        m_EditorFontItems = New clsFontItems

        m_colorUsing = enColorUsing.CUSTOM_FONTS_AND_COLORS
        m_CurrentFontItems = m_CustomFontItems
    End Sub
    Public Property ColorMode() As Boolean
        Get
            Return m_ColorMode
        End Get
        Set(ByVal Value As Boolean)
            m_ColorMode = Value
        End Set
    End Property

    Public Property ColorUsing() As enColorUsing
        Get
            Return m_colorUsing
        End Get
        Set(value As enColorUsing)
            m_colorUsing = value
            ' CURRENT selects the editor collection, the same as EDITOR_FONTS_AND_COLORS. Any
            ' value not listed, such as a number cast to the enum, falls back to custom.
            Select Case m_colorUsing
                Case enColorUsing.CUSTOM_FONTS_AND_COLORS
                    m_CurrentFontItems = m_CustomFontItems
                Case enColorUsing.EDITOR_FONTS_AND_COLORS
                    m_CurrentFontItems = m_EditorFontItems
                Case enColorUsing.CURRENT
                    m_CurrentFontItems = m_EditorFontItems
                Case Else
                    ' default to custom color scheme
                    m_CurrentFontItems = m_CustomFontItems
            End Select
        End Set
    End Property
    '***********************************************************
    Public Property EditorFontItems() As clsFontItems
        Get
            Return m_EditorFontItems
        End Get
        Set(ByVal Value As clsFontItems)
            ' A replacement collection shows up at once through CurrentFontItems, which reads this
            ' field live, while m_CurrentFontItems keeps pointing at the previous object.
            m_EditorFontItems = Value
        End Set
    End Property
    '***********************************************************

    Public Property CustomFontItems() As clsFontItems
        Get
            Return m_CustomFontItems
        End Get
        Set(ByVal Value As clsFontItems)
            m_CustomFontItems = Value
        End Set
    End Property
    '***********************************************************
    Protected Overridable Overloads Sub Dispose(ByVal disposing As Boolean)
        ' With disposing True, the items are removed before the references are dropped, and the
        ' IsNot Nothing guards make a second Dispose do nothing. No finalizer is declared, so the
        ' False path has no work to do.
        If disposing Then
            ' Dispose managed resources
            If m_CustomFontItems IsNot Nothing Then m_CustomFontItems.RemoveAll()
            m_CustomFontItems = Nothing
            If m_EditorFontItems IsNot Nothing Then m_EditorFontItems.RemoveAll()
            m_EditorFontItems = Nothing

        End If
    End Sub


    ''' <summary>
    ''' Releases managed state through Dispose(True), then tells the garbage collector that no
    ''' finalization is needed.
    ''' </summary>
    Public Overloads Sub Dispose() Implements IDisposable.Dispose
        Dispose(True)
        GC.SuppressFinalize(Me)
    End Sub
    '***********************************************************
    Public ReadOnly Property CurrentFontItems() As clsFontItems
        Get

            ' Uses the same mapping as the ColorUsing setter, worked out on every read, so the
            ' result follows later assignments to either collection property. After Dispose both
            ' fields are Nothing, so this returns Nothing.
            Select Case m_colorUsing
                Case enColorUsing.CUSTOM_FONTS_AND_COLORS
                    Return m_CustomFontItems
                Case enColorUsing.EDITOR_FONTS_AND_COLORS
                    Return m_EditorFontItems
                Case enColorUsing.CURRENT
                    Return m_EditorFontItems
                Case Else
                    ' default to custom color scheme
                    Return m_CustomFontItems
            End Select
        End Get
    End Property

#End Region 'Font Related Code

End Class
End Namespace
