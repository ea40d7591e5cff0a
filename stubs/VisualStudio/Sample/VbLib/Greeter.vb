' A small class of the sample solution that the host stand-in opens.
Public Class Greeter
    Public Function Greet(name As String) As String
        Return "Hello, " & name
    End Function
End Class
