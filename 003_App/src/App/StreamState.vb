Namespace App
    Friend Module StreamState
        ''' <summary>
        ''' Paths and streams live in module-level fields, so every call overwrites them and all
        ''' callers share one set.
        ''' </summary>
        Private inputPath As String
        Private outputPath As String
        Private inputText As String
        Private outputText As String
        Private inputStream As System.IO.FileStream
        Private outputStream As System.IO.FileStream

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
            inputPath = inPath
            outputPath = outPath
            Using rijndael As New System.Security.Cryptography.RijndaelManaged()
                ' Only Mode.First picks the encryptor; any other value, including Second or an
                ' unset 0, picks the decryptor.
                Dim transform As System.Security.Cryptography.ICryptoTransform = If(direction = Mode.First, rijndael.CreateEncryptor(key, iv), rijndael.CreateDecryptor(key, iv))
                inputStream = New System.IO.FileStream(inputPath, System.IO.FileMode.Open, System.IO.FileAccess.Read)
                ' FileMode.Create empties an existing output file before anything is written.
                outputStream = New System.IO.FileStream(outputPath, System.IO.FileMode.Create, System.IO.FileAccess.Write)
                Try
                    ' Disposing the CryptoStream writes the final padded block and closes
                    ' outputStream, so the Close below finds it already closed.
                    Using crypto As New System.Security.Cryptography.CryptoStream(outputStream, transform, System.Security.Cryptography.CryptoStreamMode.Write)
                        ' CopyTo moves the data in buffered chunks, so the whole file is never
                        ' held in memory.
                        inputStream.CopyTo(crypto)
                    End Using
                Finally
                    ' The Finally closes both files even when the copy or the final block throws,
                    ' for example on bad padding after decrypting with the wrong key.
                    inputStream.Close()
                    outputStream.Close()
                End Try
            End Using
        End Sub
    End Module
End Namespace
