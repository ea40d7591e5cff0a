' Pairs a display text with an ID string, both fixed by the constructor and exposed only through
' read-only properties.
Namespace VScodePrint
Public Class clsListItem

    ''' <summary>
    ''' Text comes first and ID second, so callers passing them positionally must keep this order.
    ''' </summary>
    Public Sub New(Text As String, ID As String)
        Me.m_Text = Text
        Me.m_ID = ID
    End Sub

    Private m_ID As String
    Public ReadOnly Property ID As String
        Get
            Return m_ID
        End Get
    End Property

    Private m_Text As String
    Public ReadOnly Property Text As String
        Get
            Return m_Text
        End Get
    End Property

End Class
End Namespace
