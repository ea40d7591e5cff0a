' Holds the encoded strings and result codes used by licence checking, and a helper that turns
' Base64 AES-CBC ciphertext back into UTF-8 text. DecryptString takes the key as raw bytes but the
' IV as an ASCII string, and keeps no state between calls.
Imports System
Imports System.IO
Imports System.Security.Cryptography
Imports System.Text

Namespace App
Module ValidationConstants
    Friend Const EncodedValue1 As String =
        "1C3C49272B30061D37042204030700735B5D5D5D52474535063D070B05160C1D2F131E4F2B2E061" &
        "300010A5D4A6B5943465A"

    Friend Const EncodedValue2 As String =
        "1C3C49272B30061D37042204030700735B5D5D5D52474535063D070B05160C1D2F131E4F2B2E061" &
        "300010A4529061115040B0D110E5155555C435A55"

    Friend Const EncodedValue3 As String =
        "1C3C49272B30061D3B3631001F041D546D63585D4D48523A170A123A211207190B041E7F04051B1" &
        "B0730316E515242505D6E"
    Friend Const EncodedValue4 As String =
        "1C3C49272B30061D3B3631001F041D546D63585D4D48523A170A123A211207190B041E7F04051B1" &
        "B07303176323E02061F3E300D3255594A7B5E5758"

    Friend Const EncodedValue5 As String =
        "1C3C04060A013500363D1552445A58467F7E493D1F0A140F16161D303C00025620011B2B280E1C5" &
        "756666D67585B"
    Friend Const EncodedValue6 As String =
        "1C3C04060A013500363D1552445A58467F7E493D1F0A140F16161D303C00025620011B2B280E1C4" &
        "F350A2F311B0A160430676C515C5C5043"

    Friend Const EncodedValue7 As String =
        "1C3C04060A013500363D1552445A58477F7E493D1F0A140F16161D303C00025620011B2B280E1C5" &
        "7566669675A5B"
    Friend Const EncodedValue8 As String =
        "1C3C04060A013500363D1552445A58477F7E493D1F0A140F16161D303C00025620011B2B280E1C4" &
        "F350A2F311B0A160430676C51585C5243"

    ''' <summary>
    ''' Several names share a value: Valid equals Code8896, and ValidSection and Licensed both equal
    ''' Code8897, so a Select Case on this enum cannot tell those pairs apart.
    ''' </summary>
    Friend Enum ResultCode As Integer
        Code8888 = 8888
        Code8889 = 8889
        Code8890 = 8890
        Code8891 = 8891
        Code8892 = 8892
        Code8893 = 8893
        Code8896 = 8896
        Code8897 = 8897
        Code9999 = 9999
        ' The licence results by what they enable (Connect.IsPrintSupported): a licence for the
        ' listed host versions, one for a section, and the refusals.
        None = 0
        Valid = Code8896
        ValidSection = Code8897
        Licensed = Code8897
        Unlicensed = Code9999

    End Enum
End Module
Friend Class AesDecryptor
    ''' <summary>
    ''' The key must be 16, 24 or 32 bytes and the IV string 16 ASCII characters for the default
    ''' 128-bit block, or CreateDecryptor throws; text that isn't Base64 makes FromBase64String
    ''' throw.
    ''' </summary>
    Friend Shared Function DecryptString(ByVal encryptedText As String,
        ByVal key As Byte(), ByVal salt As String,
        ByVal iv As String) As [String]

        Dim ivBytes As Byte() = System.Text.ASCIIEncoding.ASCII.GetBytes(iv)

        Dim saltBytes As Byte() = System.Text.ASCIIEncoding.ASCII.GetBytes(salt)
        Dim cipherBytes As Byte() = Convert.FromBase64String(encryptedText)

        Dim rijndael As New System.Security.Cryptography.RijndaelManaged()
        rijndael.Mode = CipherMode.CBC

        Dim decryptor As ICryptoTransform =
            rijndael.CreateDecryptor(key,
            ivBytes)

        Dim memoryStream As New System.IO.MemoryStream(cipherBytes)
        Dim cryptoStream As New CryptoStream(memoryStream, decryptor, CryptoStreamMode.Read)

        ' VB sizes arrays by upper bound, so this holds Length + 1 bytes; with the default PKCS7
        ' padding the plaintext is shorter than the ciphertext, e.g. 32 cipher bytes give at most
        ' 31.
        Dim plainBytes As [Byte]() = New [Byte](cipherBytes.Length) {}

        Dim bytesRead As Integer = cryptoStream.Read(plainBytes, 0, plainBytes.Length)

        memoryStream.Close()
        cryptoStream.Close()

        ' Only the first bytesRead bytes are decoded, so the unused tail of the buffer stays out
        ' of the string.
        Return System.Text.Encoding.UTF8.GetString(plainBytes, 0, bytesRead)
    End Function

End Class
End Namespace
