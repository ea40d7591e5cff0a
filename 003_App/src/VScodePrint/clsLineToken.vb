' Buffers one run of text with a single color and weight, deferring spaces so that indentation and
' trailing blanks can be handled when the line is written. Spaces before the first content are
' only counted, and spaces after content wait until more content arrives. GetContent turns both
' counts into whitespace through Tools.GetWhitespace around the buffered text.
Imports System.Text

Namespace VScodePrint
Public Class clsLineToken
    Private _wrap As Boolean
    Private _tabsize As Integer
    Private _foregroundcolor As Integer
    Private _backgroundcolor As Integer
    Private _bold As Boolean
    Private _sb As StringBuilder
    Private _contentadded As Boolean
    Private _cachedleadingsp As Integer
    Private _cachedcharsfollowing As Integer

    Public Sub New(wrapWords As Boolean, tabSize As Integer)
        Me.New(wrapWords, tabSize, Nothing)
    End Sub

    Public Sub New(wrapWords As Boolean, tabSize As Integer, parentBlock As clsLineToken)
        _wrap = wrapWords
        _tabsize = tabSize

        ' A nested token starts with its parent's colors and weight; without a parent they are
        ' zero and not bold.
        If Not parentBlock Is Nothing Then
            _foregroundcolor = parentBlock.ForegroundColor
            _backgroundcolor = parentBlock.BackgroundColor
            _bold = parentBlock.Bold
        Else
            _foregroundcolor = 0
            _backgroundcolor = 0
            _bold = False
        End If

        _sb = New StringBuilder
        _contentadded = False
        _cachedleadingsp = 0
        _cachedcharsfollowing = 0
    End Sub

    ''' <summary>
    ''' A string always counts as content, even an empty or all-space one, and flushes pending inner
    ''' spaces first.
    ''' </summary>
    Public Sub AppendUnencoded(s As String)
        AppendCachedWhitespace()
        _sb.Append(s)
        _contentadded = True
    End Sub

    Public Sub AppendUnencoded(c As Char)
        ' For example, appending two spaces, a, b and two more spaces leaves 2 leading, ab in the
        ' buffer and 2 pending trailing spaces.
        If c = " "c Then
            If Not _contentadded Then
                _cachedleadingsp += 1
            Else
                _cachedcharsfollowing += 1
            End If
        Else
            AppendCachedWhitespace()
            _sb.Append(c)
            _contentadded = True
        End If
    End Sub

    Public Sub AppendEncoded(s As String)
        AppendCachedWhitespace()
        _sb.Append(Tools.HtmlEncode(s))
        _contentadded = True
    End Sub

    Public Sub AppendEncoded(c As Char)
        If c = " "c Then
            If Not _contentadded Then
                _cachedleadingsp += 1
            Else
                _cachedcharsfollowing += 1
            End If
        Else
            AppendCachedWhitespace()
            _sb.Append(c)
            _contentadded = True
        End If
    End Sub

    Public Function GetContent(allowLeadingSpace As Boolean, undentSpaces As Integer) As String
        ' Pending trailing spaces are still written after the text, and the leading count is
        ' lowered by undentSpaces, so 6 leading with undentSpaces 4 asks for 2.
        Return Tools.GetWhitespace(allowLeadingSpace, _wrap, _cachedleadingsp - undentSpaces, _tabsize) & _sb.ToString() & Tools.GetWhitespace(True, _wrap, _cachedcharsfollowing, _tabsize)
    End Function

    Private Sub AppendCachedWhitespace()
        ' Resetting the pending count stops flushed spaces from being written twice, once here and
        ' again by GetContent.
        _sb.Append(Tools.GetWhitespace(True, _wrap, _cachedcharsfollowing, _tabsize))
        _cachedcharsfollowing = 0
    End Sub

    Public Property ForegroundColor As Integer
        Get
            Return _foregroundcolor
        End Get
        Set(value As Integer)
            _foregroundcolor = value
        End Set
    End Property

    Public Property BackgroundColor As Integer
        Get
            Return _backgroundcolor
        End Get
        Set(value As Integer)
            _backgroundcolor = value
        End Set
    End Property

    Public Property Bold As Boolean
        Get
            Return _bold
        End Get
        Set(value As Boolean)
            _bold = value
        End Set
    End Property

    Public ReadOnly Property HasContent As Boolean
        Get
            Return _contentadded
        End Get
    End Property

    Public ReadOnly Property LeadingSpaces As Integer
        Get
            Return _cachedleadingsp
        End Get
    End Property
End Class
End Namespace
