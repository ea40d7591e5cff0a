' Holds formatting and menu options as a plain settings object. Each field initializer supplies a
' default, and each public property reads or writes one backing field without validation or side
' effects. The class applies no option itself; whatever reads an instance decides what each value
' means. IncludeRtf is the one option without a setter, so it keeps its initial False unless code
' inside the class assigns the field.
Namespace VScodePrint
Public Class clsPreferences

    Private m_blnNumberLines As Boolean = True
    ''' <summary>
    ''' Defaults to 1. The setter stores any Integer, including zero or negatives, so range checks
    ''' fall to the caller.
    ''' </summary>
    Private m_intNumberLinesFrom As Integer = 1

    Private m_blnWrapWords As Boolean = True
    Private m_blnEmbedStyles As Boolean = True
    Private m_blnStripLineBreaks As Boolean = False
    Private m_blnRemoveIndentation As Boolean = False

    Private m_blnOverrideFontList As Boolean = False
    Private m_blnOverrideTabSize As Boolean = False
    ''' <summary>
    ''' Defaults to 4, unlike the 2 that the parameterless constructor of clsTokenisedLines uses. If
    ''' this value reaches Tools.GetWhitespace as tabSize, zero throws there once more than one
    ''' space is requested.
    ''' </summary>
    Private m_intTabSize As Integer = 4

    ''' <summary>
    ''' Already in the "name, name" shape that Tools.CleanFontList produces, with multi-word names
    ''' quoted and a generic monospace fallback last.
    ''' </summary>
    Private m_strFontList As String = "Consolas, 'DejaVu Sans Mono', 'Andale Mono', 'Courier New', monospace"
    Private m_blnOverrideFontSize As Boolean = False
    ''' <summary>
    ''' Defaults to 10 and, like every numeric option here, is stored without any range check.
    ''' </summary>
    Private m_intFontSize As Integer = 10

    ''' <summary>
    ''' Nothing means unset. Tools.ProperStyle and Tools.NiceStyle both return Nothing for Nothing,
    ''' so an unset style passes through either conversion unchanged.
    ''' </summary>
    Private m_strFileStyle As String = Nothing
    Private m_strLineStyle As String = Nothing
    Private m_strBlockStyle As String = Nothing

    ''' <summary>
    ''' Both styles start as Nothing, so any reader must handle a missing ColorableItemStyle.
    ''' </summary>
    Private m_objPlainTextStyle As ColorableItemStyle = Nothing
    Private m_objLineNumberStyle As ColorableItemStyle = Nothing

    Private m_blnIncludeRtf As Boolean = False

    ''' <summary>
    ''' The copy and copy-now items default to on and the test items to off, in the same pattern for
    ''' the context menu and the edit menu.
    ''' </summary>
    Private m_blnAddCopyContextMenu As Boolean = True
    Private m_blnAddCopyNowContextMenu As Boolean = True
    Private m_blnAddTestContextMenu As Boolean = False
    Private m_blnAddCopyEditMenu As Boolean = True
    Private m_blnAddCopyNowEditMenu As Boolean = True
    Private m_blnAddTestEditMenu As Boolean = False

    Public Property NumberLines() As Boolean
        Get
            Return m_blnNumberLines
        End Get
        Set(ByVal value As Boolean)
            m_blnNumberLines = value
        End Set
    End Property

    Public Property NumberLinesFrom() As Integer
        Get
            Return m_intNumberLinesFrom
        End Get
        Set(ByVal value As Integer)
            m_intNumberLinesFrom = value
        End Set
    End Property

    Public Property WrapWords() As Boolean
        Get
            Return m_blnWrapWords
        End Get
        Set(ByVal value As Boolean)
            m_blnWrapWords = value
        End Set
    End Property

    Public Property EmbedStyles() As Boolean
        Get
            Return m_blnEmbedStyles
        End Get
        Set(ByVal value As Boolean)
            m_blnEmbedStyles = value
        End Set
    End Property

    Public Property StripLineBreaks() As Boolean
        Get
            Return m_blnStripLineBreaks
        End Get
        Set(ByVal value As Boolean)
            m_blnStripLineBreaks = value
        End Set
    End Property

    Public Property RemoveIndentation() As Boolean
        Get
            Return m_blnRemoveIndentation
        End Get
        Set(ByVal value As Boolean)
            m_blnRemoveIndentation = value
        End Set
    End Property

    Public Property OverrideFontList() As Boolean
        Get
            Return m_blnOverrideFontList
        End Get
        Set(ByVal value As Boolean)
            m_blnOverrideFontList = value
        End Set
    End Property

    Public Property OverrideTabSize() As Boolean
        Get
            Return m_blnOverrideTabSize
        End Get
        Set(ByVal value As Boolean)
            m_blnOverrideTabSize = value
        End Set
    End Property

    Public Property TabSize() As Integer
        Get
            Return m_intTabSize
        End Get
        Set(ByVal value As Integer)
            m_intTabSize = value
        End Set
    End Property

    ''' <summary>
    ''' Text is stored as given, without normalizing. Passing it through Tools.CleanFontList first
    ''' removes empty entries and uneven spacing.
    ''' </summary>
    Public Property FontList() As String
        Get
            Return m_strFontList
        End Get
        Set(ByVal value As String)
            m_strFontList = value
        End Set
    End Property

    Public Property OverrideFontSize() As Boolean
        Get
            Return m_blnOverrideFontSize
        End Get
        Set(ByVal value As Boolean)
            m_blnOverrideFontSize = value
        End Set
    End Property

    Public Property FontSize() As Integer
        Get
            Return m_intFontSize
        End Get
        Set(ByVal value As Integer)
            m_intFontSize = value
        End Set
    End Property

    Public Property FileStyle() As String
        Get
            Return m_strFileStyle
        End Get
        Set(ByVal value As String)
            m_strFileStyle = value
        End Set
    End Property

    Public Property LineStyle() As String
        Get
            Return m_strLineStyle
        End Get
        Set(ByVal value As String)
            m_strLineStyle = value
        End Set
    End Property

    Public Property BlockStyle() As String
        Get
            Return m_strBlockStyle
        End Get
        Set(ByVal value As String)
            m_strBlockStyle = value
        End Set
    End Property

    Public Property PlainTextStyle() As ColorableItemStyle
        Get
            Return m_objPlainTextStyle
        End Get
        Set(ByVal value As ColorableItemStyle)
            m_objPlainTextStyle = value
        End Set
    End Property

    Public Property LineNumberStyle() As ColorableItemStyle
        Get
            Return m_objLineNumberStyle
        End Get
        Set(ByVal value As ColorableItemStyle)
            m_objLineNumberStyle = value
        End Set
    End Property

    ''' <summary>
    ''' Having no setter, this option can be read from outside but never changed there.
    ''' </summary>
    Public ReadOnly Property IncludeRtf() As Boolean
        Get
            Return m_blnIncludeRtf
        End Get
    End Property

    Public Property AddCopyContextMenu() As Boolean
        Get
            Return m_blnAddCopyContextMenu
        End Get
        Set(ByVal value As Boolean)
            m_blnAddCopyContextMenu = value
        End Set
    End Property

    Public Property AddCopyNowContextMenu() As Boolean
        Get
            Return m_blnAddCopyNowContextMenu
        End Get
        Set(ByVal value As Boolean)
            m_blnAddCopyNowContextMenu = value
        End Set
    End Property

    Public Property AddTestContextMenu() As Boolean
        Get
            Return m_blnAddTestContextMenu
        End Get
        Set(ByVal value As Boolean)
            m_blnAddTestContextMenu = value
        End Set
    End Property

    Public Property AddCopyEditMenu() As Boolean
        Get
            Return m_blnAddCopyEditMenu
        End Get
        Set(ByVal value As Boolean)
            m_blnAddCopyEditMenu = value
        End Set
    End Property

    Public Property AddCopyNowEditMenu() As Boolean
        Get
            Return m_blnAddCopyNowEditMenu
        End Get
        Set(ByVal value As Boolean)
            m_blnAddCopyNowEditMenu = value
        End Set
    End Property

    Public Property AddTestEditMenu() As Boolean
        Get
            Return m_blnAddTestEditMenu
        End Get
        Set(ByVal value As Boolean)
            m_blnAddTestEditMenu = value
        End Set
    End Property

End Class
End Namespace
