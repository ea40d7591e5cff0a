Namespace App

    ''' <summary>
    ''' The project's hidden string table. Its data is not part of this tree and is not decoded:
    ''' each call returns the marker "S" &amp; N, a name for the hidden entry, not its text.
    ''' </summary>
    Public Module StringTable

        Public Function ReadString(ByVal N As Integer) As String
            Return "S" & N
        End Function

        Public Function GetString2(ByVal N As Integer) As String
            Return "S" & N
        End Function

    End Module

End Namespace
