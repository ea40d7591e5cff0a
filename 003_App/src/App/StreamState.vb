Namespace App
    Friend Module StreamState
        Private firstPath As String
        Private secondPath As String
        Private firstText As String
        Private secondText As String
        Private firstStream As System.IO.FileStream
        Private secondStream As System.IO.FileStream

        ''' <summary>
        ''' Starts at 1, so a default value of 0 matches neither mode.
        ''' </summary>
        Friend Enum Mode As Integer
            First = 1
            Second = 2
        End Enum
    End Module
End Namespace
