' Accumulates CSS declarations as one string whose text defines both output and identity, so equal
' text means equal styles in lookups.
Namespace VScodePrint
Public Class HtmlStyle
    Private _style As String = ""

    Public Sub Append(s As String)
        ' Pieces are trimmed and joined by one space, so color:Red; followed by font-weight:bold;
        ' gives color:Red; font-weight:bold;.
        If _style.Length > 0 Then _style &= " "

        _style &= s.Trim()
    End Sub

    Public Sub AppendFormat(format As String, ParamArray args As Object())
        Me.Append(String.Format(format, args))
    End Sub

    Public Overrides Function ToString() As String
        Return _style
    End Function

    Public Overrides Function Equals(style As Object) As Boolean
        Return _style.Equals(DirectCast(style, HtmlStyle)._style)
    End Function

    Public Overrides Function GetHashCode() As Integer
        Return _style.GetHashCode()
    End Function

    Public ReadOnly Property Length As Integer
        Get
            Return _style.Length
        End Get
    End Property
End Class
End Namespace
