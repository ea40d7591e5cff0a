Namespace App
    Friend Class LicenseValidator


        Private Const LicenseKeyName As String = "LicenseKey"
        ''' <summary>
        ''' Grows one entry at a time in AddBitRange, and TryReadLicense walks it in reverse; only
        ''' the first bitRangeCount entries are filled.
        ''' </summary>
        Private bitRanges() As BitRange
        Private bitRangeCount As Integer


        ''' <summary>
        ''' Names a part of the split key and a bit in each of two parts. ApplyBitRange pairs
        ''' FirstIndex with SecondBit and SecondIndex with FirstBit.
        ''' </summary>
        Friend Structure BitRange

            Friend FirstIndex As Byte
            Friend FirstBit As Byte
            Friend SecondIndex As Byte
            Friend SecondBit As Byte
        End Structure

        Friend Enum ValidationStep

            Step0 = 0
            Step1 = 1
            Step2 = 2
            Step3 = 3
            Step4 = 4
        End Enum

        Friend Enum KeySegment
            Segment0 = 0
            Segment1 = 1
            Segment2 = 2
            Segment3 = 3
            Segment4 = 4
        End Enum

        Private Declare Function MapFileAndCheckSumA Lib "IMAGEHLP.DLL" _
                                     (ByVal FileName As String, _
                                      ByVal HeaderSum As Long, _
                                      ByVal CheckSum As Long) As Long


        ''' <summary>
        ''' Accepts a key when the checksum of the upper-cased user name joined with key parts 0 to
        ''' 3 equals the number parsed from part 4.
        ''' </summary>
        Friend Function CheckLicense(ByVal licenseKey As String, ByVal userName As String) As Boolean
            Dim parts(0) As String
            Dim nameHash As Long
            Dim result As Boolean = True
            Try

                If Not SplitKey(licenseKey, parts) Then Return False

                nameHash = ComputeChecksum(UCase(userName & parts(0) & parts(1) _
                                                      & parts(2) & parts(3)))
                ' Any exception raised before this assignment is swallowed, and the function
                ' returns whatever result holds at that point.
                result = (nameHash = ParseValue(parts(4))) _
                                                      And Not IsExecutablePathBlocked(Application.ExecutablePath)
            Catch ex As Exception
            End Try
            Return result
        End Function

        ''' <summary>
        ''' Also fills the ByRef outputs. expiryDate and demoCount are set only when the chained
        ''' checksum matches part 3, and on a mismatch they keep their incoming values.
        ''' </summary>
        Friend Function TryReadLicense(ByVal licenseKey As String, _
                                          ByVal productCode As String, _
                                          ByRef userName As String, _
                                          ByRef version As Integer, _
                                          Optional ByRef expiryDate As Date = #1/1/2001#, _
                                          Optional ByRef demoCount As Long = 0) As Boolean

            Dim parts(0) As String
            Dim fnName As String = ""
            Dim result As Boolean = True
            Try

                If Not SplitKey(licenseKey, parts) Then Return False


                Dim nameHash As Long
                nameHash = ComputeChecksum(UCase(userName) & _
                                      parts(0) & parts(1) & _
                                      parts(2) & parts(3))


                If nameHash <> ParseValue(parts(4)) Then
                    result = False
                End If

                ' Ranges are applied last-added first, rewriting parts 0 to 3 in place before they
                ' feed the chained checksum below.
                For index As Integer = bitRangeCount - 1 To 0 Step -1
                    ApplyBitRange(bitRanges(index), parts)
                Next

                ' When the caller's version equals part 0 and part 4 still matches, the chain
                ' restarts from the checksum of the user name alone instead of the name-plus-parts
                ' checksum.
                If version = ParseValue(parts(0)) Then
                    If ParseValue(parts(4)) = nameHash Then
                        nameHash = ComputeChecksum(UCase(userName))
                    End If
                End If


                Dim firstHash As Long
                Dim middleHash As Long
                Dim finalHash As Long

                ' Each ComputeChecksum result seeds the next call, so the order parts 0, 1, 2,
                ' then productCode matters; reordering changes finalHash.
                firstHash = ComputeChecksum(UCase(parts(0)), nameHash)
                middleHash = ComputeChecksum(UCase(parts(1)), firstHash)
                middleHash = ComputeChecksum(UCase(parts(2)), middleHash)
                finalHash = ComputeChecksum(UCase(productCode), middleHash)

                If finalHash = ParseValue(parts(3)) Then
                    ' Part 1 is a count of the string-table interval added to 1 January 1970; part
                    ' 2 becomes the demo count.
                    expiryDate = DateAdd(StringTable.ReadString(72131), ParseValue(parts(1)), #1/1/1970#)
                    demoCount = ParseValue(parts(2))

                Else
                    result = False
                End If

            Catch ex As Exception
                FormatCommand.LogError(ex, fnName)
            End Try

            Return result


        End Function

        ''' <summary>
        ''' Indices are limited to 0 to 3, so part 4, the stored checksum, is never altered. Bits
        ''' are limited to 0 to 15, matching the 16-bit checksum width. Bad values raise error 5.
        ''' The slot is allocated and counted before these checks, so a rejected call still leaves a
        ''' zeroed entry in the table.
        ''' </summary>
        Friend Sub AddBitRange(ByVal firstIndex As Long, _
                                                     ByVal firstBit As Long, _
                                                     ByVal secondIndex As Long, _
                                                     ByVal secondBit As Long)

            ' With bitRangeCount = 2, the ReDim Preserve upper bound becomes 2, giving three
            ' slots, and the new entry is written at index 2.
            If bitRangeCount = 0 Then
                ReDim bitRanges(bitRangeCount)
            Else
                ReDim Preserve bitRanges(bitRangeCount)
            End If
            bitRangeCount = bitRangeCount + 1
            If firstIndex < 0 Or firstIndex > 3 Or _
               secondIndex < 0 Or secondIndex > 3 Then
                Err.Raise(5, StringTable.ReadString(72134), StringTable.ReadString(72155))
            End If

            If firstBit < 0 Or firstBit > 15 Or _
               secondBit < 0 Or secondBit > 15 Then
                Err.Raise(5, StringTable.ReadString(72134), StringTable.ReadString(72230))
            End If

            With bitRanges(bitRangeCount - 1)
                .FirstIndex = CType(firstIndex, Byte)
                .FirstBit = CType(firstBit, Byte)
                .SecondIndex = CType(secondIndex, Byte)
                .SecondBit = CType(secondBit, Byte)
            End With

        End Sub

        ''' <summary>
        ''' Returns False unless the separator occurs. Split is capped at 5 pieces, so any further
        ''' separators stay inside part 4, and exactly 5 pieces are required. parts is replaced, not
        ''' appended to.
        ''' </summary>
        Private Function SplitKey(ByVal licenseKey As String, ByRef parts() As String) As Boolean


            If InStr(licenseKey, StringTable.ReadString(20587)) = 0 Then Return False
            ' Replaces one string-table text with another, case-insensitively, across the whole
            ' key before it is split.
            licenseKey = Replace(licenseKey, StringTable.ReadString(72305), StringTable.ReadString(19892), 1, -1, CompareMethod.Text)

            parts = Split(UCase(licenseKey), StringTable.ReadString(20587), 5)

            If UBound(parts) <> 4 Then Return False

            Return True

        End Function

        ''' <summary>
        ''' Blank or whitespace-only text gives 0. Otherwise the string-table prefix is prepended
        ''' before CLng, and any conversion failure also yields 0, so callers cannot tell a bad part
        ''' from a zero.
        ''' </summary>
        Private Function ParseValue(ByVal text As String) As Long
            If text.TrimEnd <> "" Then
                Try
                    Return CLng(StringTable.ReadString(3772) & text)
                Catch ex As Exception
                End Try
            End If

            Return 0
        End Function
        Private Sub ApplyBitRange( _
                                        ByVal range As BitRange, _
                                        ByVal parts() As String)

            ' Tests bit SecondBit of part FirstIndex, then writes that part back through
            ' ToHexString, setting or clearing the same bit according to the test.
            If (ParseValue(parts(range.FirstIndex)) And 2 ^ range.SecondBit) = (2 ^ range.SecondBit) Then
                parts(range.FirstIndex) = ToHexString(ParseValue(parts(range.FirstIndex)) Or 2 ^ range.SecondBit)
            Else
                parts(range.FirstIndex) = ToHexString(ParseValue(parts(range.FirstIndex)) And Not (2 ^ range.SecondBit))
            End If


            If (ParseValue(parts(range.SecondIndex)) And 2 ^ range.FirstBit) = (2 ^ range.FirstBit) Then
                parts(range.SecondIndex) = ToHexString(ParseValue(parts(range.SecondIndex)) Or 2 ^ range.FirstBit)
            Else
                parts(range.SecondIndex) = ToHexString(ParseValue(parts(range.SecondIndex)) And Not (2 ^ range.FirstBit))
            End If

        End Sub

        ''' <summary>
        ''' A bitwise checksum using generator 4129 (0x1021, the CRC-16-CCITT polynomial). Each
        ''' character contributes its Default-encoding byte followed by a zero byte, and data bits
        ''' are taken low bit first. Empty text returns the seed unchanged.
        ''' </summary>
        Private Function ComputeChecksum(ByVal text As String, _
                 Optional ByVal seed As Long = 0) As Long

            Dim textLength As Integer = text.Length
            ' Sized for two bytes per character. If Default encoding yields more than one byte per
            ' character, the index runs past the end and the catch returns the partial crc.
            Dim buffer(textLength * 2 - 1) As Byte
            Dim flag As Long
            Dim i As Integer, j As Integer
            Dim crc As Long
            Dim fnName As String = ""
            Dim sourceBytes() As Byte

            crc = 0
            Try
                j = 0
                sourceBytes = System.Text.Encoding.Default.GetBytes(text)
                For i = 0 To sourceBytes.Length - 1
                    buffer(j) = sourceBytes(i)
                    buffer(j + 1) = 0
                    j += 2
                Next


                crc = seed

                For i = LBound(buffer) To UBound(buffer)
                    For j = 0 To 7
                        ' The flag is set when crc bit 15 differs from the current data bit. For
                        ' example, crc 0 with byte 65 at bit 0 gives 4129, and bit 1 (clear) then
                        ' gives 8258.
                        flag = CLng(((crc And 2 ^ 15) = 2 ^ 15) Xor ((buffer(i) And 2 ^ j) = 2 ^ j))
                        ' Masking to the low 15 bits before doubling keeps crc within 0 to 65535.
                        crc = (crc And (2 ^ 15 - 1)) * 2
                        If flag <> 0 Then crc = crc Xor 4129
                    Next
                Next
            Catch ex As Exception
                FormatCommand.LogError(ex, fnName)
            End Try

            ComputeChecksum = crc

        End Function

        Friend Function ToHexString(ByVal value As Long, Optional ByVal prefix As String = "") As String
            Dim bytes(4) As Byte
            ' Starts from the Default-encoding bytes of the value's decimal text.
            bytes = System.Text.Encoding.Default.GetBytes(value.ToString)
            ToHexString = prefix
            For i As Integer = 3 To bytes.Length Step -1
                If Len(Hex(bytes(i))) = 1 Then
                    ToHexString = ToHexString & StringTable.ReadString(19892) & LCase(Hex(bytes(i)))
                Else
                    ToHexString = ToHexString & LCase(Hex(bytes(i)))
                End If

            Next
            ' The returned string is rebuilt from those same bytes, replacing the text assembled
            ' in the loop.
            ToHexString = System.Text.Encoding.Default.GetChars(bytes)
        End Function

        Friend Function IsExecutablePathBlocked(ByVal path As String) As Boolean
            Return False
        End Function
    End Class
End Namespace
