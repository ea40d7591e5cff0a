Namespace App

    ''' <summary>
    ''' The project's hidden string table. Its data is not part of this tree and is not decoded:
    ''' each call returns the marker "S" &amp; N, a name for the hidden entry, not its text.
    ''' Entry 32155 names the culture FormatCommand builds its InvariantCulture field from; a marker names no
    ''' culture, so that entry returns the framework's own name of the invariant culture.
    ''' </summary>
    Public Module StringTable

        Public Function ReadString(ByVal N As Integer) As String
            If N = 32155 Then Return Globalization.CultureInfo.InvariantCulture.Name
            Return "S" & N
        End Function

        Public Function GetString2(ByVal N As Integer) As String
            Return "S" & N
        End Function

    End Module

End Namespace
