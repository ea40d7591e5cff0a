' Holds the tokens of one output line in order and reports, across all of them, whether the line
' has content and how deep its indentation is.
Namespace VScodePrint
Public Class clsLine
    Private _tokens As ArrayList
    Private _lineconnectiontype As BelveNex.PrintPreview.BasPrintPreviewMain.LineConnectionType

    Public Sub New()
        _tokens = New ArrayList
    End Sub

    Public Sub Add(Token As clsLineToken)
        _tokens.Add(Token)
    End Sub

    Public ReadOnly Property HasContent As Boolean
        Get
            For Each t As clsLineToken In _tokens
                If t.HasContent Then Return True
            Next
            Return False
        End Get
    End Property

    Public ReadOnly Property LeadingSpaces As Integer
        Get
            Dim spaces As Integer = 0

            ' Sums leading spaces up to and including the first token with content; an empty token
            ' with 4 followed by a token with 2 and text gives 6.
            For Each t As clsLineToken In _tokens
                spaces += t.LeadingSpaces

                If t.HasContent Then Exit For
            Next
            Return spaces
        End Get
    End Property

    Public ReadOnly Property LineTokens As ArrayList
        Get
            ' Returns the live list, so changes made by the caller alter this line.
            Return _tokens
        End Get
    End Property

    Public Property LineConnectionType As BelveNex.PrintPreview.BasPrintPreviewMain.LineConnectionType
        Get
            Return _lineconnectiontype
        End Get
        Set(value As BelveNex.PrintPreview.BasPrintPreviewMain.LineConnectionType)
            _lineconnectiontype = value
        End Set
    End Property
End Class
End Namespace
