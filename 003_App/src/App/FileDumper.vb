' Writes a byte range of a file to debug output in blocks of at most maxBytes, listing each
' block's bytes and then its printable characters; GetUtf8Bytes is an unrelated helper.
Imports System.IO

Namespace App
Module FileDumper

    ' Displays the contents of a portion of a binary file.
    Public Sub DumpFileRange(ByVal filename As String, ByVal startPosition As Integer, _
        ByVal endPosition As Integer, ByVal maxBytes As Integer)

        Using fs As New FileStream(filename, FileMode.Open, FileAccess.Read)
            Debug.WriteLine(String.Format("Contents of {0}", filename))
            Debug.WriteLine(String.Format("start: {0}", startPosition))
            Debug.WriteLine(String.Format("end..: {0}", endPosition))
            Debug.WriteLine(String.Format("max..: {0}", maxBytes))

            ' A startPosition at or past the file length writes only the header lines.
            If fs.Length() > startPosition Then
                ' Read a block of bytes from the file stream.
                fs.Position = startPosition
                Dim bytes(maxBytes - 1) As Byte
                Dim bytesSoFar As Integer = 0
                Dim endPositionF As Integer = endPosition - startPosition
                Dim bytesRead As Integer
                Dim read As Integer
                Dim sawEndPosition As Boolean = False
                Do Until sawEndPosition
                    ' Asks for the smaller of the remaining range and maxBytes: start 10, end 30,
                    ' maxBytes 8 gives a 20-byte range read as 8, 8, then 4.
                    read = CInt(IIf((endPositionF - bytesSoFar) < maxBytes, _
                        endPositionF - bytesSoFar, maxBytes))
                    bytesRead = fs.Read(bytes, 0, read)

                    bytesSoFar += bytesRead
                    ' A short read ends the loop, covering both the final partial block and end of
                    ' file.
                    sawEndPosition = (bytesRead < maxBytes) Or _
                        (bytesSoFar = endPositionF)
                    For i As Integer = 0 To bytesRead - 1
                        Debug.WriteLine(String.Format("Byte {0} of old file", bytes(i)))
                    Next
                    ' One marker per unfilled slot of a short block.
                    For j As Integer = bytesRead To maxBytes - 1
                        Debug.Write(" * ")
                    Next
                    Debug.Write(" ")
                    ' Demonstrate parsing out the text.
                    For y As Integer = 0 To bytesRead - 1
                        Dim ch As Integer = bytes(y)
                        ' Only codes 33 through 125 print as characters; others, space included,
                        ' show as a dot.
                        Debug.WriteLine(IIf((ch > 32) And (ch < 126), ChrW(ch), "."))
                    Next
                    Debug.WriteLine("")
                Loop
            End If
        End Using

    End Sub

    Public Function GetUtf8Bytes(ByVal sData As String) As Byte()
        ' Utility function to convert a string to a UTF-8 byte array.
        Dim encoding As New Text.UTF8Encoding()
        Return encoding.GetBytes(sData)
    End Function
End Module
End Namespace
