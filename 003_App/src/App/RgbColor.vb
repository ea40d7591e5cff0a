' Turns OLE color values into text that can be used as a CSS color. FromOleColor asks OLE to
' translate the value into an RGB COLORREF and splits it into channels. The constructor then
' formats those channels as six hex digits and replaces a few exact matches with their color
' names.
Namespace App
Friend Class RgbColor
    <Runtime.InteropServices.DllImport("olepro32.dll")>
    Private Shared Function OleTranslateColor(oleColor As UInt32, hPalette As UInt32,
            ByRef colorRef As UInt32) As UInt32
    End Function

    Private _value As String

    Friend Sub New(red As Integer, green As Integer, blue As Integer)
        _value = String.Format("{0:X2}{1:X2}{2:X2}", red, green, blue)

        ' A name replaces the hex text only on an exact six-digit match; anything else, such as
        ' 0,128,255 giving 0080FF, stays as hex with no leading hash sign.
        Select Case _value
            Case "000000"
                _value = "Black"
            Case "0000FF"
                _value = "Blue"
            Case "FF0000"
                _value = "Red"
            Case "C0C0C0"
                _value = "Silver"
            Case "808080"
                _value = "Gray"
            Case "800000"
                _value = "Maroon"
            Case "008000"
                _value = "Green"
            Case "808000"
                _value = "Olive"
            Case "80"
                _value = "Brown"
            Case "008080"
                _value = "Teal"
            Case "FFFF00"
                _value = "Yellow"
            Case "800080"
                _value = "Purple"
            Case "FF00FF"
                _value = "Fuchsia"
            Case "000080"
                _value = "Navy"
            Case "00FF00"
                _value = "Lime"
            Case "FFFFFF"
                _value = "White"
        End Select
    End Sub

    Friend Shared Function FromOleColor(oleColor As UInt32) As RgbColor
        Dim intBlue, intGreen, intRed As Integer
        Dim colorRef As UInt32 = 0
        Dim result As UInt32

        ' Convert long (OLE_COLOR) variable to RGB
        result = OleTranslateColor(oleColor, 0, colorRef)

        ' A nonzero return means the translation failed and colorRef holds no usable value.
        If result <> 0 Then
            Throw New Exception("OleTranslateColor returned an invalid result")
        End If

        ' COLORREF keeps red in the low byte, then green, then blue; for example &H00FF8000 gives
        ' red 0, green 128 and blue 255.
        intRed = colorRef And &HFF
        intGreen = (colorRef >> 8) And &HFF
        intBlue = (colorRef >> 16) And &HFF

        Return New RgbColor(intRed, intGreen, intBlue)
    End Function

    Public Overrides Function ToString() As String
        Return _value
    End Function
End Class
End Namespace
