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

        ''' <summary>
        ''' Writes inPath to outPath through Rijndael (CBC) with the given key and IV: First
        ''' encrypts, Second decrypts.
        ''' </summary>
        Friend Sub FileEncrypt(ByVal inPath As String, ByVal outPath As String, ByVal key() As Byte, ByVal iv() As Byte, ByVal direction As Mode)
            firstPath = inPath
            secondPath = outPath
            Using rijndael As New System.Security.Cryptography.RijndaelManaged()
                Dim transform As System.Security.Cryptography.ICryptoTransform = If(direction = Mode.First, rijndael.CreateEncryptor(key, iv), rijndael.CreateDecryptor(key, iv))
                firstStream = New System.IO.FileStream(firstPath, System.IO.FileMode.Open, System.IO.FileAccess.Read)
                secondStream = New System.IO.FileStream(secondPath, System.IO.FileMode.Create, System.IO.FileAccess.Write)
                Try
                    Using crypto As New System.Security.Cryptography.CryptoStream(secondStream, transform, System.Security.Cryptography.CryptoStreamMode.Write)
                        firstStream.CopyTo(crypto)
                    End Using
                Finally
                    firstStream.Close()
                    secondStream.Close()
                End Try
            End Using
        End Sub
    End Module
End Namespace
