' Writes formatting options from FormatCommand.Options into the XML held by
' FormatCommand.PageDocument, and reads typed attribute values back out of it. UpdateEntryValue
' and ApplyFontSettings build XPath strings from StringTable pieces and pass each value to
' WriteAttribute. ReadAttributeValue turns an attribute string into a value of the same type as
' its default. GetOrCreateElement splits a config path into a parent node lookup and a new leaf
' element. The two writers log errors and carry on, while the reader passes its errors on to the
' caller.
Imports System.Globalization
Imports System.Xml
Imports BelveNex.PrintPreview

Namespace App
Partial Friend Class DocumentPropertySync
#Region "Member Declarations"

#End Region
#Region "Formatting Properties"

    ''' <summary>
    ''' Writes alignment, pen color and pen width for one sort-order entry. The base path is
    ''' extended with a suffix for that entry, and any SortOrder value not listed keeps the base
    ''' path unchanged.
    ''' </summary>
    Private Sub UpdateEntryValue(ByVal whichEntry As FormatCommand.SortOrder)

        Dim c_ThisProc As String = ""
        Dim strXPath As String
        Dim strColor As String

        Try
            FormatCommand.Logger.BeginAction(StringTable.ReadString(29123), StringTable.ReadString(35337), "")
            strXPath = StringTable.ReadString(33187)
            Select Case whichEntry
                Case FormatCommand.SortOrder.Editor
                    strXPath &= StringTable.ReadString(33220)
                Case FormatCommand.SortOrder.Text_Editor
                    strXPath &= StringTable.ReadString(33247)
                Case FormatCommand.SortOrder.Basic_Text_Editor
                    strXPath &= StringTable.ReadString(33270)
                Case FormatCommand.SortOrder.C_C_Plus_Plus_Text_Editor
                    strXPath &= StringTable.ReadString(33287)
            End Select
            ' Alignment is written before the path is extended, so it goes to the entry path while
            ' color and width go to the longer path built next.
            WriteAttribute(strXPath, StringTable.ReadString(27507), FormatCommand.Options.Entries(whichEntry).Alignment)
            strXPath &= StringTable.ReadString(33310)

            With FormatCommand.Options.Entries(whichEntry)
                ' Color.ToString gives a bracketed text; the part between the two markers is kept.
                ' When that part starts with the tested prefix, the four A, R, G and B byte values
                ' are written joined by a separator in its place.
                strColor = FormatCommand.GetTextBefore(FormatCommand.GetTextAfter(.Pen.Color.ToString, StringTable.ReadString(35360)), StringTable.ReadString(21866))
                If strColor.StartsWith(StringTable.ReadString(35375)) Then
                    WriteAttribute(strXPath, StringTable.ReadString(29784), _
                        .Pen.Color.A.ToString & StringTable.ReadString(29824) & _
                        .Pen.Color.R.ToString & StringTable.ReadString(29824) & _
                        .Pen.Color.G.ToString & StringTable.ReadString(29824) & _
                        .Pen.Color.B.ToString)
                Else
                    WriteAttribute(strXPath, StringTable.ReadString(29784), strColor)
                End If
                WriteAttribute(strXPath, StringTable.ReadString(30232), .Pen.Width)
            End With

        Catch ex As Exception
            FormatCommand.LogError(ex, c_ThisProc)
        End Try

    End Sub

    ''' <summary>
    ''' Writes the color mode and color usage, then writes seven attributes for each font item in
    ''' the collection chosen by ColorUsing.
    ''' </summary>
    Private Sub ApplyFontSettings()

        Dim c_ThisProc As String = ""
        Dim curFontItem As clsFontItem
        Dim fontEnumerator As IDictionaryEnumerator
        Dim strXPath As String

        Try
            FormatCommand.Logger.BeginAction(StringTable.ReadString(29123), StringTable.ReadString(35380), "")
            fontEnumerator = Nothing

            With FormatCommand.Options.Fonts
                strXPath = StringTable.ReadString(30384)
                WriteAttribute(strXPath, StringTable.ReadString(30411), .ColorMode)
                WriteAttribute(strXPath, StringTable.ReadString(30430), .ColorUsing)
            End With

            ' AllElementsDisplayed walks CustomFontItems, and both other listed modes walk
            ' EditorFontItems.
            If FormatCommand.Options.Fonts.ColorUsing = enColorUsing.AllElementsDisplayed Then
                fontEnumerator = FormatCommand.Options.Fonts.CustomFontItems.GetEnumerator()
            ElseIf FormatCommand.Options.Fonts.ColorUsing = enColorUsing.BasicBackgroundForegroundBold Then
                fontEnumerator = FormatCommand.Options.Fonts.EditorFontItems.GetEnumerator()
            ElseIf FormatCommand.Options.Fonts.ColorUsing = enColorUsing.ExtendedFontSettings Then
                fontEnumerator = FormatCommand.Options.Fonts.EditorFontItems.GetEnumerator()
            End If

            Do While fontEnumerator.MoveNext()
                curFontItem = CType(fontEnumerator.Value, clsFontItem)
                ' Only items that allow color maintenance and are not shown disabled are written;
                ' the rest are skipped without touching the document.
                If curFontItem.AllowColorMaintenance Then
                    If Not curFontItem.ShowDisabled Then
                        ' The item ID sits between two fixed pieces, so each item gets its own
                        ' node path.
                        strXPath = StringTable.ReadString(35399) & CStr(curFontItem.ID) & StringTable.ReadString(35448)
                        With curFontItem
                            WriteAttribute(strXPath, StringTable.ReadString(35010), .Name)
                            WriteAttribute(strXPath, StringTable.ReadString(33417), .Size)
                            WriteAttribute(strXPath, StringTable.ReadString(35027), .Foreground)
                            WriteAttribute(strXPath, StringTable.ReadString(35059), .Background)
                            WriteAttribute(strXPath, StringTable.ReadString(35101), .Bold)
                            WriteAttribute(strXPath, StringTable.ReadString(35110), .Italic)
                            WriteAttribute(strXPath, StringTable.ReadString(35123), .Underline)
                        End With
                    End If
                End If
            Loop

        Catch ex As Exception
            FormatCommand.LogError(ex, c_ThisProc)
        End Try

    End Sub

    ''' <summary>
    ''' Returns defaultValue when the node or attribute is missing or empty, when the text is not
    ''' numeric for a numeric default, or when it is out of range. The type of defaultValue picks
    ''' how the text is converted.
    ''' </summary>
    Friend Function ReadAttributeValue(ByRef nodeName As String, ByRef attributeName As String, ByRef defaultValue As Object, Optional minVal As Long = -1, Optional maxVal As Long = -1) As Object

        Dim dblValue As Double
        Dim decValue As Decimal
        Dim configElement As XmlElement
        Dim intValue As Integer
        Dim strValue As String
        Dim strMessage As String

        ReadAttributeValue = ""
        Try
            FormatCommand.Logger.BeginAction(StringTable.ReadString(29123), StringTable.ReadString(35453), "")
            ReadAttributeValue = defaultValue

            ' A SelectSingleNode failure, such as an invalid XPath, is logged and handled like a
            ' missing node instead of being thrown.
            Try
                configElement = FormatCommand.PageDocument.SelectSingleNode(nodeName)
            Catch exSelect As Exception
                strMessage = StringTable.ReadString(35474) & nodeName & StringTable.ReadString(35519)
                FormatCommand.Logger.AppendLog(strMessage)
                FormatCommand.Logger.Leave(StringTable.ReadString(29123), StringTable.ReadString(35453), strMessage)
                configElement = Nothing
            End Try

            If configElement Is Nothing Then
                ReadAttributeValue = defaultValue
            Else
                strValue = configElement.GetAttribute(attributeName.Trim)
                If strValue = "" Then
                    ReadAttributeValue = defaultValue
                ElseIf TypeOf defaultValue Is FormatCommand.ReferenceKind Or _
                       TypeOf defaultValue Is FormatCommand.ContentAlignment2 Or _
                       TypeOf defaultValue Is FormatCommand.TextAlignment Or _
                       TypeOf defaultValue Is Integer Then

                    If FormatCommand.IsNumeric(strValue) Then
                        Try
                            intValue = Integer.Parse(strValue)
                            ReadAttributeValue = intValue
                        Catch exParse As Exception
                            ' When parsing fails, the default is used as the value, and the range
                            ' check below is still applied to it.
                            intValue = CInt(defaultValue)
                        End Try
                        ' The range check only runs when both bounds differ from -1, so -1 can
                        ' never be used as a real bound. For example, with minVal 1 and maxVal 10,
                        ' the text "12" returns defaultValue, while "7" returns 7.
                        If minVal = -1 Or maxVal = -1 Then
                            ReadAttributeValue = intValue
                        Else
                            If intValue < minVal Or intValue > maxVal Then
                                ' The early Return statements skip the closing Leave log call at
                                ' the end of the function.
                                Return defaultValue
                            End If
                            ReadAttributeValue = intValue
                        End If
                    Else
                        ReadAttributeValue = defaultValue
                    End If

                ElseIf TypeOf defaultValue Is Decimal Then

                    If FormatCommand.IsNumeric(strValue) Then
                        ' The invariant culture makes a period the decimal separator, whatever the
                        ' machine's locale.
                        decValue = Decimal.Parse(strValue, CultureInfo.InvariantCulture)
                        If minVal = -1 Or maxVal = -1 Then
                            ReadAttributeValue = decValue
                        Else
                            If decValue < minVal Or decValue > maxVal Then
                                Return defaultValue
                            End If
                            ReadAttributeValue = decValue
                        End If
                    Else
                        ReadAttributeValue = defaultValue
                    End If

                ElseIf TypeOf defaultValue Is Double Then

                    If FormatCommand.IsNumeric(strValue) Then
                        dblValue = Double.Parse(strValue, CultureInfo.InvariantCulture)
                        If minVal = -1 Or maxVal = -1 Then
                            ReadAttributeValue = dblValue
                        Else
                            If dblValue < minVal Or dblValue > maxVal Then
                                Return defaultValue
                            End If
                            ReadAttributeValue = dblValue
                        End If
                    Else
                        Return defaultValue
                    End If

                ElseIf TypeOf defaultValue Is Boolean Then
                    ' Any text other than the one table string counts as True, including text that
                    ' is not a boolean at all.
                    If Not (strValue = StringTable.ReadString(19892)) Then
                        ReadAttributeValue = True
                    Else
                        ReadAttributeValue = False
                    End If

                Else
                    ' Any other default type gets the raw attribute text back without conversion.
                    ReadAttributeValue = strValue

                End If
            End If
        Catch ex As Exception
            ' The outer handler rethrows, so a Decimal or Double parse failure reaches the caller.
            Throw

        End Try

        ' The log records the node, the attribute and the result returned.
        FormatCommand.Logger.Leave(StringTable.ReadString(29123), StringTable.ReadString(35453),
                                    String.Format(StringTable.ReadString(35542),
                                                  nodeName,
                                                  attributeName,
                                                  ReadAttributeValue))

    End Function

    ''' <summary>
    ''' Looks up the parent of strConfigEntry and returns it through parentElement, which is Nothing
    ''' if no node matches. Also returns a new element named after the last path segment. That
    ''' element is created but not attached to the document.
    ''' </summary>
    Private Function GetOrCreateElement(strConfigEntry As String, ByRef parentElement As XmlElement) As XmlElement

        Dim strXpath As String

        ' The separator check ensures the split gives at least two parts, so dropping the last
        ' part leaves at least one part.
        If strConfigEntry.Contains(StringTable.ReadString(23060)) Then
            Dim strParts() As String = strConfigEntry.Split("/"c)
            ' For segments a, b and c, the parent path is built from a and b, and the new element
            ' is named c.
            ReDim Preserve strParts(UBound(strParts) - 1)
            strXpath = JoinArray(strParts, StringTable.ReadString(23060))
        Else
            strXpath = strConfigEntry
        End If
        parentElement = FormatCommand.PageDocument.SelectSingleNode(strXpath)

        If strConfigEntry.Contains(StringTable.ReadString(23060)) Then
            Dim strParts() As String = strConfigEntry.Split("/"c)
            strXpath = strParts(UBound(strParts))
        Else
            ' With no separator, the whole entry is used both to look up the parent and as the new
            ' element's name.
            strXpath = strConfigEntry
        End If

        Return FormatCommand.PageDocument.CreateElement(strXpath)

    End Function

#End Region


End Class

End Namespace
