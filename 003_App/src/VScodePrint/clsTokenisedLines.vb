' Collects formatted text as an ArrayList of clsLine objects, each holding a sequence of
' clsLineToken runs. Callers append text to the current token and set colours or boldness; a
' change made after text was written starts a fresh token. PushToken saves the current token on a
' stack, and PopToken starts the next token from the saved one. The current token is always the
' last token of the current line, and the current line is always the last entry in Lines.
Namespace VScodePrint
Public Class clsTokenisedLines

    Private m_blnWrapWords As Boolean = False
    Private m_intTabSize As Integer = 2

    Private m_objLines As System.Collections.ArrayList
    Private m_objCurrentLine As clsLine
    Private m_objTokenStack As System.Collections.Stack
    Private m_objCurrentToken As clsLineToken

    Private m_dominantIndent As Integer = 0

    ''' <summary>
    ''' Starts with one line holding one empty token, so appends always have a target. This overload
    ''' uses the field defaults of no wrapping and tab size 2.
    ''' </summary>
    Public Sub New()
        m_objLines = New System.Collections.ArrayList
        m_objCurrentLine = New clsLine
        m_objLines.Add(m_objCurrentLine)
        m_objTokenStack = New System.Collections.Stack
        m_objCurrentToken = New clsLineToken(m_blnWrapWords, m_intTabSize)
        m_objCurrentLine.Add(m_objCurrentToken)
    End Sub

    Public Sub New(ByVal wrapWords As Boolean, ByVal tabSize As Integer)
        m_blnWrapWords = wrapWords
        m_intTabSize = tabSize
        m_objLines = New System.Collections.ArrayList
        m_objCurrentLine = New clsLine
        m_objLines.Add(m_objCurrentLine)
        m_objTokenStack = New System.Collections.Stack
        m_objCurrentToken = New clsLineToken(wrapWords, tabSize)
        m_objCurrentLine.Add(m_objCurrentToken)
    End Sub

    Public ReadOnly Property Lines() As System.Collections.ArrayList
        Get
            Return m_objLines
        End Get
    End Property

    Public Sub PushToken()
        m_objTokenStack.Push(m_objCurrentToken)
        StartNewToken(m_objCurrentToken)
    End Sub

    Public Sub PopToken()
        ' Stack.Pop throws InvalidOperationException if no PushToken came first. The popped token
        ' is not reused; it seeds a new token added to the current line, so text already written
        ' stays in order.
        Dim objPopped As clsLineToken = CType(m_objTokenStack.Pop, clsLineToken)
        StartNewToken(objPopped)
    End Sub

    Public Sub NewLine()
        StartNewLine()
    End Sub

    Public Sub AppendUnencoded(ByVal s As String)
        m_objCurrentToken.AppendUnencoded(s)
    End Sub

    Public Sub AppendUnencoded(ByVal c As Char)
        m_objCurrentToken.AppendUnencoded(c)
    End Sub

    Public Sub AppendEncoded(ByVal s As String)
        m_objCurrentToken.AppendEncoded(s)
    End Sub

    Public Sub AppendEncoded(ByVal c As Char)
        m_objCurrentToken.AppendEncoded(c)
    End Sub

    ''' <summary>
    ''' The new line's first token is passed the previous line's last token.
    ''' </summary>
    Private Sub StartNewLine()
        m_objCurrentLine = New clsLine
        m_objLines.Add(m_objCurrentLine)
        StartNewToken(m_objCurrentToken)
    End Sub

    Private Sub StartNewToken(ByVal lastToken As clsLineToken)
        m_objCurrentToken = New clsLineToken(m_blnWrapWords, m_intTabSize, lastToken)
        m_objCurrentLine.Add(m_objCurrentToken)
    End Sub

    Private Sub ContinueToken()
        ' An empty token with no leading spaces is reused rather than split. So Bold = True
        ' followed by ForegroundColor = 3 before any text yields one token, not an empty one plus
        ' another.
        If m_objCurrentToken.HasContent OrElse m_objCurrentToken.LeadingSpaces > 0 Then StartNewToken(m_objCurrentToken)
    End Sub

    Public WriteOnly Property ForegroundColor() As Integer
        Set(ByVal value As Integer)
            ' Comparing first means that setting an unchanged value never splits a token.
            If Me.m_objCurrentToken.ForegroundColor <> value Then
                ContinueToken()
                Me.m_objCurrentToken.ForegroundColor = value
            End If
        End Set
    End Property

    Public WriteOnly Property BackgroundColor() As Integer
        Set(ByVal value As Integer)
            If Me.m_objCurrentToken.BackgroundColor <> value Then
                ContinueToken()
                Me.m_objCurrentToken.BackgroundColor = value
            End If
        End Set
    End Property

    Public WriteOnly Property Bold() As Boolean
        Set(ByVal value As Boolean)
            If Me.m_objCurrentToken.Bold <> value Then
                ContinueToken()
                Me.m_objCurrentToken.Bold = value
            End If
        End Set
    End Property

    Friend Property DominantIndent() As Integer
        Get
            Return Me.m_dominantIndent
        End Get
        Set(ByVal value As Integer)
            Me.m_dominantIndent = value
        End Set
    End Property

End Class
End Namespace
