' Loads font and colour definitions from the page's XML document into the custom font list, then
' builds the editor font list from that custom list, overwriting its entries with the fonts and
' colours the IDE currently reports. LoadCustomFonts fills
' FormatCommand.Options.Fonts.CustomFontItems. ApplyFontColors reads that collection, so it should
' run after loading: an empty custom list leaves EditorFontItems empty and every IDE item
' unmatched. Both methods turn an item name into a lookup key with the same prefix and replacement
' chain, so a key built from an IDE item name can match a key built from an XML attribute.
Imports EnvDTE
Imports BelveNex.PrintPreview
Imports System.Xml

Namespace App
    Partial Friend Class DocumentPropertySync

#Region "Set FC Colors"
        ''' <summary>
        ''' Works in three stages. It reads the font family and size from an IDE options page, then
        ''' recreates every editor font item as a copy of a custom font item. Finally it walks the
        ''' IDE's colourable items, overwriting the matching editor copies with the IDE's values.
        ''' Each missing piece of the options page stops the method with a warning box and leaves
        ''' the editor list as it was. Errors are logged under strProcName, which stays empty here.
        ''' </summary>
        Friend Sub ApplyFontColors(ByVal intColorUsing As enColorUsing)
            Dim strProcName As String = ""
            Dim blnStatus As Boolean = True
            Dim strName As String
            Dim fontEnumerator As IDictionaryEnumerator
            Try
                FormatCommand.Logger.BeginAction(StringTable.ReadString(29123), StringTable.ReadString(34385), "")
                If (Not FormatCommand.Dte Is Nothing) Then
                    Dim colorableItems As FontsAndColorsItems
                    Dim colorable As ColorableItems
                    Dim prpFamily As [Property]
                    Dim prpSize As [Property]
                    Dim customFont As clsFontItem
                    Dim clsCI As clsFontItem
                    Dim prpProperty As [Property]
                    Dim pageProperties As Properties

                    ' The enum selects one of two option pages under the same category; the rest
                    ' of the method reads the same property names from whichever page was chosen.
                    If intColorUsing = enColorUsing.enUsingSCP Then
                        pageProperties = FormatCommand.Dte.Properties(StringTable.ReadString(33344), StringTable.ReadString(33434))
                    Else
                        pageProperties = FormatCommand.Dte.Properties(StringTable.ReadString(33344), StringTable.ReadString(15408))
                    End If
                    If pageProperties Is Nothing Then
                        FormatCommand.ShowMessage(StringTable.ReadString(33480), StringTable.ReadString(33489), MsgBoxStyle.Exclamation)
                    Else
                        ' Family and size are read once from the page and then applied to every
                        ' matched editor item, so every overwritten item ends up with the same
                        ' font name and size.
                        prpFamily = pageProperties.Item(StringTable.ReadString(33396))
                        If prpFamily Is Nothing Then
                            FormatCommand.ShowMessage(StringTable.ReadString(33608), StringTable.ReadString(33617), MsgBoxStyle.Exclamation)
                        Else
                            prpSize = pageProperties.Item(StringTable.ReadString(33417))
                            If prpSize Is Nothing Then
                                FormatCommand.ShowMessage(StringTable.ReadString(33728), StringTable.ReadString(33737), MsgBoxStyle.Exclamation)
                            Else
                                Try
                                    FormatCommand.Logger.BeginAction(StringTable.ReadString(29123), StringTable.ReadString(34385), "")
                                    FormatCommand.Logger.LastMessage = StringTable.ReadString(33844)
                                    prpProperty = pageProperties.Item(StringTable.ReadString(33931))
                                    If pageProperties Is Nothing Then
                                        FormatCommand.ShowMessage(StringTable.ReadString(33970), StringTable.ReadString(33979), MsgBoxStyle.Exclamation)
                                    Else
                                        FormatCommand.Logger.LastMessage = StringTable.ReadString(34109)
                                        ' The property's Object is used as the FontsAndColorsItems
                                        ' collection whose ColorableItems supply the per-item
                                        ' foreground, background and bold values below.
                                        colorableItems = prpProperty.Object
                                        If colorableItems Is Nothing Then
                                            FormatCommand.ShowMessage(StringTable.ReadString(34184), StringTable.ReadString(34193), MsgBoxStyle.Exclamation)
                                        Else
                                            ' This flag is set before the editor list is rebuilt
                                            ' and cleared at the end of the outer Try block. Other
                                            ' code can test it to tell these programmatic changes
                                            ' apart from user edits.
                                            FormatCommand.IsChangingColor = True            '    /* set not to make modifs */
                                            ' The editor list is rebuilt from scratch on each
                                            ' call, so no editor item survives from an earlier
                                            ' run. Only custom items present at this moment are
                                            ' carried over.
                                            FormatCommand.Options.Fonts.EditorFontItems.Clear()
                                            fontEnumerator = FormatCommand.Options.Fonts.CustomFontItems.GetEnumerator()
                                            Do While fontEnumerator.MoveNext()
                                                ' Each custom item gets a new clsFontItem with its
                                                ' fields copied one by one. Later changes to the
                                                ' editor copy therefore leave the custom item
                                                ' unchanged.
                                                Dim customItem As clsFontItem = CType(fontEnumerator.Value, clsFontItem)
                                                Dim editorItem As New clsFontItem
                                                With editorItem
                                                    ' Custom items flagged as code fonts are shown
                                                    ' disabled in the editor list; all other items are
                                                    ' shown enabled.
                                                    If customItem.isCodeFont = True Then
                                                        .ShowDisabled = True
                                                    Else
                                                        .ShowDisabled = False
                                                    End If
                                                    .AllowColorMaintenance = customItem.AllowColorMaintenance
                                                    .Background = customItem.Background
                                                    .Bold = customItem.Bold
                                                    .DisplayName = customItem.DisplayName
                                                    .FontFor = customItem.FontFor
                                                    .Foreground = customItem.Foreground
                                                    .ID = customItem.ID
                                                    .isCodeFont = customItem.isCodeFont
                                                    .Italic = customItem.Italic
                                                    .Name = customItem.Name
                                                    .Size = customItem.Size
                                                    .Underline = customItem.Underline
                                                End With
                                                FormatCommand.Options.Fonts.EditorFontItems.Add(editorItem)
                                                ' ProcessMessages is called once per copied item and
                                                ' again once per IDE item in the loop below.
                                                FormatCommand.ProcessMessages()
                                            Loop

                                            ' Nothing entries in the IDE collection are skipped.
                                            ' An IDE item with no matching custom key is only
                                            ' logged and leaves its editor copy unchanged.
                                            For Each colorable In colorableItems
                                                If Not colorable Is Nothing Then
                                                    strName = colorable.Name
                                                    ' The IDE name gets the same prefix and the same
                                                    ' replacement chain that LoadCustomFonts applies to
                                                    ' the FontFor attribute, so both sides produce the
                                                    ' same key for the same source name.
                                                    strName = StringTable.ReadString(34300) & strName.Replace(StringTable.ReadString(34313), StringTable.ReadString(19895)).Replace(StringTable.ReadString(34316), StringTable.ReadString(19895)).Replace(StringTable.ReadString(465), StringTable.ReadString(19895)).Replace(StringTable.ReadString(462), StringTable.ReadString(19895)).Replace(StringTable.ReadString(33077), StringTable.ReadString(19895)).Replace(StringTable.ReadString(23060), StringTable.ReadString(19895)).Replace(StringTable.ReadString(20587), StringTable.ReadString(19895)).Replace(StringTable.ReadString(34319), StringTable.ReadString(19895))

                                                    customFont = FormatCommand.Options.Fonts.CustomFontItems.Font(strName)
                                                    FormatCommand.ProcessMessages()

                                                    If customFont Is Nothing Then
                                                        FormatCommand.Logger.WriteEntry(StringTable.ReadString(29123), StringTable.ReadString(34385), String.Format(StringTable.ReadString(34416), strName))
                                                    Else
                                                        ' The log line records the key twice with the prefix
                                                        ' removed by GetTextAfter, the second time with the
                                                        ' replacement string swapped back. It also records
                                                        ' the IDE's colours, family, size and bold flag next
                                                        ' to the custom item's ID.
                                                        FormatCommand.Logger.AppendLog(String.Format(StringTable.ReadString(34479), customFont.ID, FormatCommand.GetTextAfter(strName, StringTable.ReadString(34300)), FormatCommand.GetTextAfter(strName, StringTable.ReadString(34300)).Replace(StringTable.ReadString(19895), StringTable.ReadString(465)), colorable.Foreground, prpFamily.Value, prpSize.Value, colorable.Bold, colorable.Background, False))
                                                        ' An editor item is overwritten only when the found
                                                        ' custom item's FontFor equals the built key
                                                        ' exactly. The editor copy is then looked up by that
                                                        ' same key.
                                                        If strName.Equals(customFont.FontFor) Then
                                                            FormatCommand.Logger.WriteEntry(StringTable.ReadString(29123), StringTable.ReadString(34385), String.Format(StringTable.ReadString(34883), strName))
                                                            Dim editorFont As clsFontItem = FormatCommand.Options.Fonts.EditorFontItems.Font(strName)
                                                            If Not editorFont Is Nothing Then
                                                                With editorFont
                                                                    .Name = prpFamily.Value
                                                                    .Size = prpSize.Value
                                                                    .Foreground = colorable.Foreground
                                                                    .Background = colorable.Background
                                                                    .Bold = colorable.Bold
                                                                    ' Italic and underline are forced off because the
                                                                    ' values taken from the IDE item cover only
                                                                    ' foreground, background and bold. The ID stays the
                                                                    ' custom item's, and DisplayName becomes the raw IDE
                                                                    ' name rather than the key.
                                                                    .Italic = False
                                                                    .Underline = False
                                                                    .FontFor = strName
                                                                    .ID = customFont.ID
                                                                    .DisplayName = colorable.Name
                                                                End With
                                                            End If
                                                        End If
                                                    End If
                                                End If
                                            Next

                                            ' After the loop, the print-text item takes its name
                                            ' and size from the editor-font item, so printing uses
                                            ' whatever family and size the IDE reported. If either
                                            ' lookup returns Nothing, the resulting exception is
                                            ' caught and logged by the inner handler.
                                            Dim editorFontItem As clsFontItem = FormatCommand.Options.Fonts.EditorFontItems.Font(enFonts.enEditorFontItem)
                                            FormatCommand.Options.Fonts.EditorFontItems.Font(enFonts.enPrintText).Name = editorFontItem.Name
                                            FormatCommand.Options.Fonts.EditorFontItems.Font(enFonts.enPrintText).Size = editorFontItem.Size

                                        End If
                                    End If
                                Catch ex As Exception
                                    FormatCommand.LogError(ex, strProcName)
                                End Try
                            End If
                        End If
                    End If
                End If
                ' Exceptions inside the inner Try are caught there, so a failure during the
                ' rebuild still reaches this reset.
                FormatCommand.IsChangingColor = False
            Catch ex As Exception
                FormatCommand.LogError(ex, strProcName)
            End Try
        End Sub

        ''' <summary>
        ''' Applies the colours using the enUsingSCP option page.
        ''' </summary>
        Friend Sub ApplyDefaultColors()
            ApplyFontColors(enColorUsing.enUsingSCP)
        End Sub

        ''' <summary>
        ''' Applies the colours using the enUsingCustom option page.
        ''' </summary>
        Friend Sub ApplyCustomColors()
            ApplyFontColors(enColorUsing.enUsingCustom)
        End Sub
#End Region

#Region "Load Custom Fonts"
        ''' <summary>
        ''' Replaces the custom font list with one entry per node that the XPath query selects from
        ''' FormatCommand.PageDocument. Each node supplies its values through attributes. Any
        ''' attribute that is missing falls back to a fixed default.
        ''' </summary>
        Friend Sub LoadCustomFonts()
            Dim strAllowColor, strBackground, strBold, strDisplayName, strFontName, strSize, strForeground, strID, strCodeFont, strItalic, strFontFor As String
            Dim strProcName As String = ""
            Dim strUnderline As String
            Dim xnFont As XmlNode
            Dim xnlFonts As XmlNodeList
            Try
                FormatCommand.Logger.BeginAction(StringTable.ReadString(29123), StringTable.ReadString(34926), "")
                xnlFonts = FormatCommand.PageDocument.SelectNodes(StringTable.ReadString(34945))
                ' The list is emptied before the nodes are read, so the result reflects only the
                ' current document. If a later node throws, the items added before it remain and
                ' the rest are not loaded.
                FormatCommand.Options.Fonts.CustomFontItems.RemoveAll()
                For Each xnFont In xnlFonts
                    ' A missing FontFor attribute becomes an empty string. It is still prefixed
                    ' and added, so such nodes all share the same key.
                    strFontFor = GetAttributeOrDefault(xnFont, StringTable.ReadString(20386), "")
                    strID = GetAttributeOrDefault(xnFont, StringTable.ReadString(34982), StringTable.ReadString(19892))
                    strDisplayName = GetAttributeOrDefault(xnFont, StringTable.ReadString(34987), "")
                    strFontName = GetAttributeOrDefault(xnFont, StringTable.ReadString(35010), StringTable.ReadString(33321))
                    ' With no size attribute the default is CStr(9), giving the text "9", which
                    ' Integer.Parse below turns into 9.
                    strSize = GetAttributeOrDefault(xnFont, StringTable.ReadString(33417), CStr(9))
                    strForeground = GetAttributeOrDefault(xnFont, StringTable.ReadString(35027), StringTable.ReadString(35048))
                    strBackground = GetAttributeOrDefault(xnFont, StringTable.ReadString(35059), StringTable.ReadString(35080))
                    strBold = GetAttributeOrDefault(xnFont, StringTable.ReadString(35101), StringTable.ReadString(19892))
                    strItalic = GetAttributeOrDefault(xnFont, StringTable.ReadString(35110), StringTable.ReadString(19892))
                    strUnderline = GetAttributeOrDefault(xnFont, StringTable.ReadString(35123), StringTable.ReadString(19892))
                    strCodeFont = GetAttributeOrDefault(xnFont, StringTable.ReadString(35142), StringTable.ReadString(19892))
                    strAllowColor = GetAttributeOrDefault(xnFont, StringTable.ReadString(35163), StringTable.ReadString(19892))

                    ' For four specific FontFor values, the display name read from XML is replaced
                    ' by the text that Messages.ResolveText returns for the FontFor value. All
                    ' other nodes keep the XML display name. The comparison uses the raw
                    ' attribute, before the key is built.
                    Select Case strFontFor
                        Case StringTable.ReadString(35206)
                            strDisplayName = FormatCommand.Messages.ResolveText(strFontFor)
                        Case StringTable.ReadString(35229)
                            strDisplayName = FormatCommand.Messages.ResolveText(strFontFor)
                        Case StringTable.ReadString(35268)
                            strDisplayName = FormatCommand.Messages.ResolveText(strFontFor)
                        Case StringTable.ReadString(35303)
                            strDisplayName = FormatCommand.Messages.ResolveText(strFontFor)
                    End Select

                    ' The key is built exactly as in ApplyFontColors. Changing either replacement
                    ' chain without the other would stop IDE items from matching custom items.
                    strFontFor = StringTable.ReadString(34300) & strFontFor.Replace(StringTable.ReadString(34313), StringTable.ReadString(19895)).Replace(StringTable.ReadString(34316), StringTable.ReadString(19895)).Replace(StringTable.ReadString(465), StringTable.ReadString(19895)).Replace(StringTable.ReadString(462), StringTable.ReadString(19895)).Replace(StringTable.ReadString(33077), StringTable.ReadString(19895)).Replace(StringTable.ReadString(23060), StringTable.ReadString(19895)).Replace(StringTable.ReadString(20587), StringTable.ReadString(19895)).Replace(StringTable.ReadString(34319), StringTable.ReadString(19895))

                    ' ID and size must parse as integers; otherwise Integer.Parse throws and
                    ' loading stops at this node. Each boolean is true when its attribute equals
                    ' either of two table strings. The last argument tests AllowColor against a
                    ' different pair, one of which is the default used for a missing AllowColor.
                    ' So a node with no AllowColor attribute always passes True as the last
                    ' argument.
                    FormatCommand.Options.Fonts.CustomFontItems.Add(strFontFor, Integer.Parse(strID), strDisplayName, strFontName, Integer.Parse(strSize), strForeground, strBackground,
                        strBold = StringTable.ReadString(33155) Or strBold = StringTable.ReadString(15875),
                        strItalic = StringTable.ReadString(33155) Or strItalic = StringTable.ReadString(15875),
                        strUnderline = StringTable.ReadString(33155) Or strUnderline = StringTable.ReadString(15875),
                        strCodeFont = StringTable.ReadString(33155) Or strCodeFont = StringTable.ReadString(15875),
                        strAllowColor = StringTable.ReadString(33155) Or strAllowColor = StringTable.ReadString(15875),
                        strAllowColor = StringTable.ReadString(35326) Or strAllowColor = StringTable.ReadString(19892))
                Next
            Catch ex As Exception
                ' A parse or XML failure ends the whole load here after being logged. No exception
                ' reaches the caller.
                FormatCommand.LogError(ex, strProcName)
            End Try
        End Sub
#End Region
    End Class
End Namespace
