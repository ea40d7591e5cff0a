' Loads named style settings from an XML configuration file beside the assembly, reads page
' alignment and pen settings for each editor entry, and copies IDE font and color data into custom
' font items. All routines work on shared state held by FormatCommand: its configuration document,
' the Resources collection, the Options entries and fonts, the logger and Dte. The routines with
' handlers open a logger action first, then report problems through message boxes or logged
' exceptions, so callers get a Boolean or nothing rather than an exception. The two default-font
' helpers have no handler, so their automation errors reach the caller.
Imports System.Drawing
Imports System.IO
Imports System.Xml
Imports EnvDTE
Imports BelveNex.PrintPreview

Namespace App
Partial Friend Class DocumentPropertySync


    ''' <summary>
    ''' Returns True only when the file exists and every style element parses without throwing. A
    ''' missing file shows a critical message and returns False. Any exception returns False through
    ''' the outer handler, for example malformed XML or a non-numeric size field reaching CInt.
    ''' </summary>
    Friend Function LoadFontConfig(ByVal bWithDefault As Boolean) As Boolean
        Try


            Dim configFilePath As String

            FormatCommand.Logger.BeginAction(StringTable.ReadString(29123), StringTable.ReadString(32880), "")


            ' The config path is the assembly directory with a table string appended directly, so
            ' that string must supply any path separator.
            configFilePath = FormatCommand.GetAssemblyDirectory() & StringTable.ReadString(32917)

            If File.Exists(configFilePath) = False Then
                FormatCommand.Logger.AppendLog(StringTable.ReadString(32986) & configFilePath & StringTable.ReadString(32999))
                FormatCommand.ShowMessage(String.Format(FormatCommand.Messages.ResolveText(StringTable.ReadString(33030)), configFilePath), "", MsgBoxStyle.Critical)
                Return False
            End If


            ' Resources is cleared only after Load succeeds, so a file that fails to load keeps
            ' the previous styles. A failure later in the loop leaves Resources holding only the
            ' styles added so far.
            FormatCommand.ConfigDocument.Load(configFilePath)

            FormatCommand.Resources.Clear()
            Dim xmlNodeList As XmlNodeList
            xmlNodeList = FormatCommand.ConfigDocument.SelectNodes(StringTable.ReadString(33039))

            For Each styleElement As XmlElement In xmlNodeList
                Dim styleValuesText As String
                Dim StyleValues As String()

                Dim Item As New StyleSettings
                With Item
                    ' The name is read before validation so that the error message below can
                    ' include it.
                    .Name = styleElement.GetAttribute(StringTable.ReadString(20386))
                    styleValuesText = styleElement.GetAttribute(StringTable.ReadString(33064))

                    ' Two table strings and tab characters are stripped from the value text, so
                    ' only separators and digits should remain for CInt.
                    styleValuesText = Replace(styleValuesText, StringTable.ReadString(462), "")
                    styleValuesText = Replace(styleValuesText, StringTable.ReadString(33077), "")
                    styleValuesText = Replace(styleValuesText, CStr(ControlChars.Tab), "")
                    ' One separator is appended before splitting, which always adds a final
                    ' element. For example, four fields with three separators become five
                    ' elements, UBound 4, and pass the check. Fewer than four elements only raises
                    ' a message, and the loop goes on to the next element.
                    StyleValues = Split(styleValuesText & StringTable.ReadString(29824), StringTable.ReadString(29824))
                    If UBound(StyleValues) < 3 Then
                        FormatCommand.ShowMessage(String.Format(FormatCommand.Messages.ResolveText(StringTable.ReadString(33080)), configFilePath, .Name), "", MsgBoxStyle.Critical)
                    Else
                        .Size = CInt(StyleValues(0))
                        .Indent = CInt(StyleValues(1))
                        .Spacing = CInt(StyleValues(2))
                        .Padding = CInt(StyleValues(3))
                        ' Bold and Italic are True only when their attribute text equals the same
                        ' table string exactly; any other value gives False.
                        .Bold = styleElement.GetAttribute(StringTable.ReadString(33089)) = StringTable.ReadString(33118)
                        .Italic = styleElement.GetAttribute(StringTable.ReadString(33121)) = StringTable.ReadString(33118)
                        ' An item that Resources.Add rejects is skipped without a message, and the
                        ' remaining elements are still loaded.
                        Try
                            FormatCommand.Resources.Add(Item)
                        Catch ex As Exception
                        End Try
                    End If
                End With
            Next

            Return True
        Catch ex As Exception
            Return False
        End Try
    End Function


    ''' <summary>
    ''' Compares the name exactly, and case-sensitively under the default text compare, with three
    ''' fixed table strings. Or evaluates all three comparisons.
    ''' </summary>
    Friend Function IsPredefinedFont(ByVal fontName As String) As Boolean
        If fontName = StringTable.ReadString(33150) Or fontName = StringTable.ReadString(15875) Or fontName = StringTable.ReadString(33155) Then
            Return True
        Else
            Return False
        End If
    End Function

    ''' <summary>
    ''' The entry chooses a suffix for a base section path. An entry outside the four cases keeps
    ''' the bare base section. Failures, including out-of-range colour parts, are logged and the pen
    ''' keeps whatever values were already set.
    ''' </summary>
    Private Sub ApplyColorSetting(ByVal entry As FormatCommand.SortOrder)
        Dim ErrRoutine As String = ""
        Dim section, strColor As String
        Dim arrColor As String()
        Try
            FormatCommand.Logger.BeginAction(StringTable.ReadString(29123), StringTable.ReadString(33164), "")
            section = StringTable.ReadString(33187)
            Select Case entry
                Case FormatCommand.SortOrder.Editor
                    section &= StringTable.ReadString(33220)
                Case FormatCommand.SortOrder.Text_Editor
                    section &= StringTable.ReadString(33247)
                Case FormatCommand.SortOrder.Basic_Text_Editor
                    section &= StringTable.ReadString(33270)
                Case FormatCommand.SortOrder.C_C_Plus_Plus_Text_Editor
                    section &= StringTable.ReadString(33287)
            End Select

            ' Alignment is read before the section is extended at 101, so it comes from the
            ' editor's own section. The pen values below come from the nested section.
            FormatCommand.Options.Entries(entry).Alignment = CType(ReadAttributeValue(section, StringTable.ReadString(27507), FormatCommand.PageAlignment.Top, 0, 4), FormatCommand.PageAlignment)

            section &= StringTable.ReadString(33310)
            With FormatCommand.Options.Entries(entry)
                strColor = CStr(ReadAttributeValue(section, StringTable.ReadString(29784), StringTable.ReadString(30251), -1, -1))
                ' Text containing the separator is treated as numeric parts. Exactly three parts
                ' map to R, G and B. Any other count uses parts 1 to 3 and skips part 0, so four
                ' parts are read as a leading value followed by RGB. A part above 255 makes CByte
                ' throw.
                If FormatCommand.ContainsText(strColor, StringTable.ReadString(29824)) Then
                    arrColor = Split(strColor, StringTable.ReadString(29824))
                    If UBound(arrColor) = 2 Then
                        .Pen.Color = Color.FromArgb(CByte(arrColor(0)), CByte(arrColor(1)), CByte(arrColor(2)))
                    Else
                        .Pen.Color = Color.FromArgb(CByte(arrColor(1)), CByte(arrColor(2)), CByte(arrColor(3)))
                    End If
                Else
                    ' Text without the separator is taken as a colour name. Color.FromName does
                    ' not throw on an unknown name; it returns a colour with all ARGB components
                    ' zero.
                    .Pen.Color = Color.FromName(strColor)
                End If

                ' The width is converted with CShort, so a non-numeric or out-of-range value
                ' throws and is logged.
                .Pen.Width = CShort(ReadAttributeValue(section, StringTable.ReadString(30232), StringTable.ReadString(19892), -1, -1))
            End With
        Catch ex As Exception
            FormatCommand.LogError(ex, ErrRoutine)
        End Try
    End Sub


    ''' <summary>
    ''' Starts from a table-string font name at size 8. It replaces both values from the IDE only
    ''' when Dte is set. Size is read before name, so a failure there leaves the fallback name in
    ''' place.
    ''' </summary>
    Private Function GetDefaultTextFont() As clsFontItem
        Dim FontProp As EnvDTE.Property
        Dim Result As New clsFontItem
        Dim Props As EnvDTE.Properties
        With Result
            .Name = StringTable.ReadString(33321)
            .Size = 8
        End With
        If Not FormatCommand.Dte Is Nothing Then
            Props = FormatCommand.Dte.Properties(StringTable.ReadString(33344), StringTable.ReadString(33373))
            FontProp = Props.Item(StringTable.ReadString(33396))
            Result.Size = CDbl(Props.Item(StringTable.ReadString(33417)).Value)
            Result.Name = CStr(FontProp.Value)
        End If
        Return Result
    End Function

    ''' <summary>
    ''' Same as GetDefaultTextFont except for the second category string passed to Dte.Properties.
    ''' </summary>
    Private Function GetFallbackTextFont() As clsFontItem
        Dim FontProp As EnvDTE.Property
        Dim Result As New clsFontItem
        Dim Props As EnvDTE.Properties
        With Result
            .Name = StringTable.ReadString(33321)
            .Size = 8
        End With
        If Not FormatCommand.Dte Is Nothing Then
            Props = FormatCommand.Dte.Properties(StringTable.ReadString(33344), StringTable.ReadString(33434))
            FontProp = Props.Item(StringTable.ReadString(33396))
            Result.Size = CDbl(Props.Item(StringTable.ReadString(33417)).Value)
            Result.Name = CStr(FontProp.Value)
        End If
        Return Result
    End Function

    ''' <summary>
    ''' Each property lookup is checked for Nothing in turn, and the first missing one shows its own
    ''' warning and stops the sync. Every matched font item gets the same global name and size,
    ''' while the colours and bold vary per colourable item.
    ''' </summary>
    Friend Sub SyncFontsWithIde(ByVal colorUsing As enColorUsing)
        Dim Items As FontsAndColorsItems
        Dim FontNameProp, FontSizeProp As EnvDTE.Property
        Dim FontItem As clsFontItem
        Dim ItemsProp As EnvDTE.Property
        Dim Props As EnvDTE.Properties
        Dim ErrRoutine As String = ""
        Dim ItemName As String
        Try
            FormatCommand.Logger.BeginAction(StringTable.ReadString(29123), StringTable.ReadString(33449), "")
            If Not FormatCommand.Dte Is Nothing Then
                Props = FormatCommand.Dte.Properties(StringTable.ReadString(33344), StringTable.ReadString(15408))
                If Props Is Nothing Then
                    FormatCommand.ShowMessage(StringTable.ReadString(33480), StringTable.ReadString(33489), MsgBoxStyle.Exclamation)
                Else
                    FontNameProp = Props.Item(StringTable.ReadString(33396))
                    If FontNameProp Is Nothing Then
                        FormatCommand.ShowMessage(StringTable.ReadString(33608), StringTable.ReadString(33617), MsgBoxStyle.Exclamation)
                    Else
                        FontSizeProp = Props.Item(StringTable.ReadString(33417))
                        If FontSizeProp Is Nothing Then
                            FormatCommand.ShowMessage(StringTable.ReadString(33728), StringTable.ReadString(33737), MsgBoxStyle.Exclamation)
                        Else
                            ' The inner handler covers the item loop, so one failing item logs and
                            ' ends the loop while the outer handler still covers the lookups
                            ' above.
                            Try
                                FormatCommand.Logger.BeginAction(StringTable.ReadString(29123), StringTable.ReadString(33449), "")
                                FormatCommand.Logger.LastMessage = StringTable.ReadString(33844)
                                ItemsProp = Props.Item(StringTable.ReadString(33931))
                                If ItemsProp Is Nothing Then
                                    FormatCommand.ShowMessage(StringTable.ReadString(33970), StringTable.ReadString(33979), MsgBoxStyle.Exclamation)
                                Else
                                    FormatCommand.Logger.LastMessage = StringTable.ReadString(34109)
                                    Items = CType(ItemsProp.Object, FontsAndColorsItems)
                                    If Items Is Nothing Then
                                        FormatCommand.ShowMessage(StringTable.ReadString(34184), StringTable.ReadString(34193), MsgBoxStyle.Exclamation)
                                    Else
                                        For Each Colorable As ColorableItems In Items
                                            If Not Colorable Is Nothing Then
                                                ItemName = Colorable.Name
                                                ' The IDE item name gets a table prefix, and eight
                                                ' table substrings are each replaced with the same
                                                ' table string to form the key for the custom font
                                                ' lookup.
                                                ItemName = StringTable.ReadString(34300) & ItemName.Replace(StringTable.ReadString(34313), StringTable.ReadString(19895)).Replace(StringTable.ReadString(34316), StringTable.ReadString(19895)).Replace(StringTable.ReadString(465), StringTable.ReadString(19895)).Replace(StringTable.ReadString(462), StringTable.ReadString(19895)).Replace(StringTable.ReadString(33077), StringTable.ReadString(19895)).Replace(StringTable.ReadString(23060), StringTable.ReadString(19895)).Replace(StringTable.ReadString(20587), StringTable.ReadString(19895)).Replace(StringTable.ReadString(34319), StringTable.ReadString(19895))
                                                FontItem = FormatCommand.Options.Fonts.CustomFontItems.Font(ItemName)
                                                FormatCommand.ProcessMessages()
                                                If FontItem Is Nothing Then
                                                Else
                                                    ' The returned item is updated only when its FontFor
                                                    ' equals the normalised name exactly; String.Equals
                                                    ' is case-sensitive.
                                                    If ItemName.Equals(FontItem.FontFor) Then
                                                        FormatCommand.Logger.LastMessage = StringTable.ReadString(34322) & ItemName & StringTable.ReadString(10782)
                                                        With FontItem
                                                            .Name = CStr(FontNameProp.Value)
                                                            .Size = CDbl(FontSizeProp.Value)
                                                            ' ColorableItems exposes Foreground and Background
                                                            ' as numeric colour values, so CStr stores their
                                                            ' decimal text. Italic and Underline are cleared
                                                            ' because only Bold is taken from the IDE.
                                                            .Foreground = CStr(Colorable.Foreground)
                                                            .Background = CStr(Colorable.Background)
                                                            .Bold = Colorable.Bold
                                                            .Italic = False
                                                            .Underline = False
                                                        End With
                                                    End If
                                                End If
                                            End If
                                        Next
                                    End If
                                End If
                            Catch ex As Exception
                                FormatCommand.LogError(ex, ErrRoutine)
                            End Try
                        End If
                    End If
                End If
            End If
        Catch ex As Exception
            FormatCommand.LogError(ex, ErrRoutine)
        End Try
    End Sub

End Class

End Namespace
