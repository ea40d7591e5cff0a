' Writes the program's current formatting and print options as section/key attributes and, if the
' in-memory page document has content, saves it to a settings file. SaveSettingsFile does this in
' one pass, gated on IsDirty. It reads option groups from FormatCommand.Options and hands each
' value to WriteAttribute under a section chosen just before the call. It also refreshes a block
' of integer properties through ReadIntProperty and runs UpdateEntryValue and ApplyFontSettings.
' The file is written only at the end, after any read-only or hidden attribute on the target has
' been cleared, and every exception is logged rather than raised to the caller.
Namespace App
Partial Friend Class DocumentPropertySync

    ''' <summary>
    ''' sInFile is only used as the context text for error logging; sOutFile names the target and
    ''' may be empty, in which case a path from GetAppDataFolder is used instead.
    ''' </summary>
    Friend Sub SaveSettingsFile(ByVal sInFile As String, ByVal sOutFile As String)
        ' Set to the input path before any work begins and never changed afterwards, so an error
        ' logged from any step carries the same context.
        Dim errorContext As String = ""
        Dim sCleanText As String = ""
        Dim sSection As String, sColor As String
        Dim clrColor As System.Drawing.Color
        Dim strCustomColor As String

        Try
            ' The action is logged before the IsDirty check, so it is recorded even when nothing
            ' is written.
            FormatCommand.Logger.BeginAction(StringTable.ReadString(29123), StringTable.ReadString(35940), "")

            errorContext = sInFile
            ' When IsDirty is False, no attribute is written and no file is touched; the whole
            ' save body sits inside this branch.
            If IsDirty Then
                sSection = StringTable.ReadString(29727)
                With FormatCommand.Options
                    ' The colour's ToString text is cut down to the part between two marker
                    ' strings. If that part starts with a given prefix, the four channels are
                    ' written instead of the extracted text.
                    sColor = FormatCommand.GetTextBefore(FormatCommand.GetTextAfter(.AlternateLines.Color.ToString, StringTable.ReadString(35360)), StringTable.ReadString(21866))
                    If sColor.StartsWith(StringTable.ReadString(35375)) Then
                        ' Channels are joined with the same separator in the order A, R, G, B. For
                        ' example, Color.FromArgb(128, 10, 20, 30) is written as 128, 10, 20 and
                        ' 30 with the separator between each.
                        WriteAttribute(sSection, StringTable.ReadString(29784), .AlternateLines.Color.A.ToString & StringTable.ReadString(29824) & .AlternateLines.Color.R.ToString & StringTable.ReadString(29824) & .AlternateLines.Color.G.ToString & StringTable.ReadString(29824) & .AlternateLines.Color.B.ToString)
                    Else
                        WriteAttribute(sSection, StringTable.ReadString(29784), sColor)
                    End If
                    WriteAttribute(sSection, StringTable.ReadString(29827), .AlternateLines.Intensity)
                    WriteAttribute(sSection, StringTable.ReadString(29848), .AlternateLines.IsEnabled)
                End With

                sSection = StringTable.ReadString(25551)
                ' These reads fill class properties and write nothing. Each call passes a group
                ' key, one of three item keys and the text form of 2 as its third argument. The
                ' group changes every three properties.
                RowHeight = ReadIntProperty(StringTable.ReadString(15710), StringTable.ReadString(15438), CStr(2))
                PageHeight = ReadIntProperty(StringTable.ReadString(15710), StringTable.ReadString(15607), CStr(2))
                StartPage = ReadIntProperty(StringTable.ReadString(15710), StringTable.ReadString(32842), CStr(2))
                PaperSize = ReadIntProperty(StringTable.ReadString(15710), StringTable.ReadString(15438), CStr(2))
                TopMargin = ReadIntProperty(StringTable.ReadString(15710), StringTable.ReadString(15607), CStr(2))
                Contrast = ReadIntProperty(StringTable.ReadString(15710), StringTable.ReadString(32842), CStr(2))
                Duplex = ReadIntProperty(StringTable.ReadString(32865), StringTable.ReadString(15438), CStr(2))
                BottomMargin = ReadIntProperty(StringTable.ReadString(32865), StringTable.ReadString(15607), CStr(2))
                HeaderHeight = ReadIntProperty(StringTable.ReadString(32865), StringTable.ReadString(32842), CStr(2))
                ZoomPercent = ReadIntProperty(StringTable.ReadString(15596), StringTable.ReadString(15438), CStr(2))
                PageWidth = ReadIntProperty(StringTable.ReadString(15596), StringTable.ReadString(15607), CStr(2))
                CopyCount = ReadIntProperty(StringTable.ReadString(15596), StringTable.ReadString(32842), CStr(2))
                Quality = ReadIntProperty(StringTable.ReadString(18949), StringTable.ReadString(15438), CStr(2))
                LeftMargin = ReadIntProperty(StringTable.ReadString(18949), StringTable.ReadString(15607), CStr(2))
                EndPage = ReadIntProperty(StringTable.ReadString(18949), StringTable.ReadString(32842), CStr(2))
                Rotation = ReadIntProperty(StringTable.ReadString(15429), StringTable.ReadString(15438), CStr(2))
                RightMargin = ReadIntProperty(StringTable.ReadString(15429), StringTable.ReadString(15607), CStr(2))
                Dpi = ReadIntProperty(StringTable.ReadString(15429), StringTable.ReadString(32842), CStr(2))
                Priority = ReadIntProperty(StringTable.ReadString(15496), StringTable.ReadString(15438), CStr(2))
                ColumnCount = ReadIntProperty(StringTable.ReadString(15496), StringTable.ReadString(15607), CStr(2))
                TabWidth = ReadIntProperty(StringTable.ReadString(15496), StringTable.ReadString(32842), CStr(2))
                Collate = ReadIntProperty(StringTable.ReadString(15544), StringTable.ReadString(15438), CStr(2))
                LineSpacing = ReadIntProperty(StringTable.ReadString(15544), StringTable.ReadString(15607), CStr(2))
                FooterHeight = ReadIntProperty(StringTable.ReadString(15544), StringTable.ReadString(32842), CStr(2))
                Timeout = ReadIntProperty(StringTable.ReadString(15828), StringTable.ReadString(15438), CStr(2))
                ColumnGap = ReadIntProperty(StringTable.ReadString(15828), StringTable.ReadString(15607), CStr(2))
                IndentLevel = ReadIntProperty(StringTable.ReadString(15828), StringTable.ReadString(32842), CStr(2))

                sSection = StringTable.ReadString(29349)
                ' Only this second assignment reaches the WriteAttribute calls below, since
                ' nothing reads sSection between the two assignments.
                sSection = StringTable.ReadString(29897)
                With FormatCommand.Options
                    WriteAttribute(sSection, StringTable.ReadString(29928), .PrintOptions.Alignment)
                    WriteAttribute(sSection, StringTable.ReadString(29947), .Printer.Name)
                End With

                With FormatCommand.Options
                    ' The Enabled and PrintAll values go under one section. Pen width and colour
                    ' go under another section, which reuses the colour key from the
                    ' alternate-lines section, so only the section tells the two colours apart.
                    sSection = StringTable.ReadString(30104)
                    WriteAttribute(sSection, StringTable.ReadString(30151), .ConnectingLines.Enabled)
                    sSection = StringTable.ReadString(30104)
                    WriteAttribute(sSection, StringTable.ReadString(30164), .ConnectingLines.PrintAll)
                    sSection = StringTable.ReadString(30175)
                    WriteAttribute(sSection, StringTable.ReadString(30232), .ConnectingLines.Pen.Width)
                    ' The colour is read once, so the extracted text and the A/R/G/B channels
                    ' below come from the same value.
                    clrColor = .ConnectingLines.Pen.Color
                    ' The line colour uses the same name-or-channels encoding as the
                    ' alternate-line colour.
                    strCustomColor = FormatCommand.GetTextBefore(FormatCommand.GetTextAfter(clrColor.ToString, StringTable.ReadString(35360)), StringTable.ReadString(21866))
                    If strCustomColor.StartsWith(StringTable.ReadString(35375)) Then
                        WriteAttribute(sSection, StringTable.ReadString(29784), clrColor.A.ToString & StringTable.ReadString(29824) & clrColor.R.ToString & StringTable.ReadString(29824) & clrColor.G.ToString & StringTable.ReadString(29824) & clrColor.B.ToString)
                    Else
                        WriteAttribute(sSection, StringTable.ReadString(29784), strCustomColor)
                    End If
                End With

                With FormatCommand.Options
                    sSection = StringTable.ReadString(30278)
                    ' The Enabled key used here is also used for connecting lines, scaling,
                    ' spacing and tabs; the section set before each call is what keeps these
                    ' entries apart.
                    WriteAttribute(sSection, StringTable.ReadString(30151), .Header.Enabled)
                    WriteAttribute(sSection, StringTable.ReadString(30315), .Header.Text)
                End With

                sSection = StringTable.ReadString(35963)
                ' The culture name is read at save time, so the stored value follows whatever
                ' culture the running thread has at that moment.
                WriteAttribute(sSection, StringTable.ReadString(20386), System.Globalization.CultureInfo.CurrentCulture.Name)
                ' Each of the four colour entries is updated by its own call, and all four run on every save.
                UpdateEntryValue(FormatCommand.SortOrder.Primary)
                UpdateEntryValue(FormatCommand.SortOrder.Secondary)
                UpdateEntryValue(FormatCommand.SortOrder.Tertiary)
                UpdateEntryValue(FormatCommand.SortOrder.Quaternary)

                With FormatCommand.Options
                    sSection = StringTable.ReadString(30332)
                    ' Before writing, one table string is replaced by another and a third is
                    ' removed entirely. The SmartFormat label later goes through the same two-step
                    ' cleanup.
                    sCleanText = .ExcludePatterns.Replace(StringTable.ReadString(3272), StringTable.ReadString(12872)).Replace(StringTable.ReadString(10511), "")
                    WriteAttribute(sSection, StringTable.ReadString(30373), sCleanText)
                End With
                ' Runs between the exclude-pattern section and the line-numbering section, so
                ' anything it writes falls between them in call order.
                ApplyFontSettings()

                With FormatCommand.Options
                    sSection = StringTable.ReadString(30451)
                    ' LineNumbering.Enabled is written here, while LineNumbering.Interval is
                    ' written later under a different section, so the two settings are stored
                    ' apart.
                    WriteAttribute(sSection, StringTable.ReadString(30507), .LineNumbering.Enabled)
                    WriteAttribute(sSection, StringTable.ReadString(30528), .Palette.ShowHidden)
                    WriteAttribute(sSection, StringTable.ReadString(30620), .Palette.ShowTitle)
                    WriteAttribute(sSection, StringTable.ReadString(30581), .Palette.ShowBlank)
                    WriteAttribute(sSection, StringTable.ReadString(35996), .Palette.Tag)
                    WriteAttribute(sSection, StringTable.ReadString(30482), .Palette.Alignment)
                    WriteAttribute(sSection, StringTable.ReadString(30649), .Palette.ShowDate)
                    WriteAttribute(sSection, StringTable.ReadString(30702), .Palette.ShowTime)
                End With

                With FormatCommand.Options
                    sSection = StringTable.ReadString(31252)
                    ' Each of the six header/footer positions gets its own section. Every section
                    ' holds a caption and a value under the same two keys, so only the section
                    ' name separates, say, the left header from the right footer.
                    WriteAttribute(sSection, StringTable.ReadString(21727), .HeaderFooter.Header.Left.Caption)
                    WriteAttribute(sSection, StringTable.ReadString(26984), .HeaderFooter.Header.Left.Value)
                    sSection = StringTable.ReadString(31399)
                    WriteAttribute(sSection, StringTable.ReadString(21727), .HeaderFooter.Header.Center.Caption)
                    WriteAttribute(sSection, StringTable.ReadString(26984), .HeaderFooter.Header.Center.Value)
                    sSection = StringTable.ReadString(31515)
                    WriteAttribute(sSection, StringTable.ReadString(21727), .HeaderFooter.Header.Right.Caption)
                    WriteAttribute(sSection, StringTable.ReadString(26984), .HeaderFooter.Header.Right.Value)
                End With

                With FormatCommand.Options
                    sSection = StringTable.ReadString(31643)
                    WriteAttribute(sSection, StringTable.ReadString(21727), .HeaderFooter.Footer.Left.Caption)
                    WriteAttribute(sSection, StringTable.ReadString(26984), .HeaderFooter.Footer.Left.Value)
                    sSection = StringTable.ReadString(31777)
                    WriteAttribute(sSection, StringTable.ReadString(21727), .HeaderFooter.Footer.Center.Caption)
                    WriteAttribute(sSection, StringTable.ReadString(26984), .HeaderFooter.Footer.Center.Value)
                    sSection = StringTable.ReadString(31905)
                    WriteAttribute(sSection, StringTable.ReadString(21727), .HeaderFooter.Footer.Right.Caption)
                    WriteAttribute(sSection, StringTable.ReadString(26984), .HeaderFooter.Footer.Right.Value)
                End With

                With FormatCommand.Options
                    sSection = StringTable.ReadString(32017)
                    WriteAttribute(sSection, StringTable.ReadString(32056), .LineNumbering.Interval)
                    ' Scaling.IsVisible is stored under the shared Enabled key, alongside the
                    ' line-numbering interval in this section.
                    WriteAttribute(sSection, StringTable.ReadString(30151), .Scaling.IsVisible)
                    WriteAttribute(sSection, StringTable.ReadString(32073), .Scaling.IsLocked)
                    WriteAttribute(sSection, StringTable.ReadString(32084), .Scaling.Style)
                End With

                With FormatCommand.Options
                    sSection = StringTable.ReadString(32099)
                    ' Unit and PaperSize share one section, and the four page flags go under the
                    ' next section.
                    WriteAttribute(sSection, StringTable.ReadString(32166), .PageSetup.Unit)
                    WriteAttribute(sSection, StringTable.ReadString(32136), .PageSetup.PaperSize)
                    sSection = StringTable.ReadString(32189)
                    WriteAttribute(sSection, StringTable.ReadString(32258), .PageSetup.Flags.Enabled)
                    WriteAttribute(sSection, StringTable.ReadString(36015), .PageSetup.Flags.FoldLeft)
                    WriteAttribute(sSection, StringTable.ReadString(32289), .PageSetup.Flags.Inverted)
                    WriteAttribute(sSection, StringTable.ReadString(36050), .PageSetup.Flags.Stapled)
                End With

                With FormatCommand.Options
                    sSection = StringTable.ReadString(32340)
                    ' The margin unit is written next to the four margins, so a reader can
                    ' interpret the numbers without the page-level unit.
                    WriteAttribute(sSection, StringTable.ReadString(32398), .PageSetup.PageMargins.Unit)
                    WriteAttribute(sSection, StringTable.ReadString(32429), .PageSetup.PageMargins.Top)
                    WriteAttribute(sSection, StringTable.ReadString(32442), .PageSetup.PageMargins.Left)
                    WriteAttribute(sSection, StringTable.ReadString(32458), .PageSetup.PageMargins.Right)
                    WriteAttribute(sSection, StringTable.ReadString(32451), .PageSetup.PageMargins.Bottom)
                End With

                With FormatCommand.Options
                    sSection = StringTable.ReadString(32469)
                    ' WindowBounds is passed as it stands, so its stored form is whatever
                    ' WriteAttribute makes of that value.
                    WriteAttribute(sSection, StringTable.ReadString(32500), .Preview.WindowBounds)
                    WriteAttribute(sSection, StringTable.ReadString(32558), .Preview.ZoomMode)
                    WriteAttribute(sSection, StringTable.ReadString(32575), .Preview.Scale)
                End With

                With FormatCommand.Options
                    sSection = StringTable.ReadString(29966)
                    WriteAttribute(sSection, StringTable.ReadString(29995), .SmartFormat.IsLocked)
                    ' The key for Order is the same table string used as an item key in the
                    ' ReadIntProperty calls above.
                    WriteAttribute(sSection, StringTable.ReadString(15607), .SmartFormat.Order)
                    WriteAttribute(sSection, StringTable.ReadString(30067), .SmartFormat.IsVisible)
                    WriteAttribute(sSection, StringTable.ReadString(30028), .SmartFormat.IsDefault)
                    ' This is the same replace-then-remove cleanup applied to ExcludePatterns,
                    ' applied here to the label before it is written.
                    sCleanText = .SmartFormat.Label.Replace(StringTable.ReadString(3272), StringTable.ReadString(12872)).Replace(StringTable.ReadString(10511), "")
                    WriteAttribute(sSection, StringTable.ReadString(36089), sCleanText)
                End With

                With FormatCommand.Options
                    sSection = StringTable.ReadString(32627)
                    WriteAttribute(sSection, StringTable.ReadString(32658), .ReportPrinter.Caption)
                End With

                With FormatCommand.Options
                    sSection = StringTable.ReadString(29558)
                    WriteAttribute(sSection, StringTable.ReadString(29599), .Shading.User)
                    WriteAttribute(sSection, StringTable.ReadString(29632), .Shading.UpgradeCode)
                    WriteAttribute(sSection, StringTable.ReadString(29679), .Shading.Key)
                End With

                With FormatCommand.Options
                    sSection = StringTable.ReadString(32671)
                    WriteAttribute(sSection, StringTable.ReadString(30151), .Spacing.Enabled)
                    WriteAttribute(sSection, StringTable.ReadString(32694), .Spacing.AutoAdjust)
                    WriteAttribute(sSection, StringTable.ReadString(32723), .Spacing.AllowShrink)
                    WriteAttribute(sSection, StringTable.ReadString(32758), .Spacing.AllowGrow)
                End With

                With FormatCommand.Options
                    sSection = StringTable.ReadString(32807)
                    WriteAttribute(sSection, StringTable.ReadString(30151), .Tabs.IsKeyword)
                    WriteAttribute(sSection, StringTable.ReadString(30315), .Tabs.Text)
                End With

                ' The file is saved only when the page document exists and has at least one child
                ' node. An empty document therefore never overwrites an existing file.
                If FormatCommand.PageDocument IsNot Nothing Then
                    If FormatCommand.PageDocument.HasChildNodes Then
                        Dim fi As System.IO.FileInfo
                        ' An empty target path is replaced with the value from GetAppDataFolder,
                        ' which is used as the file path exactly as returned.
                        If sOutFile = "" Then
                            sOutFile = FormatCommand.GetAppDataFolder()
                        End If
                        'set file attribute to normal, in case it's readonly or something
                        If System.IO.File.Exists(sOutFile) Then
                            fi = New System.IO.FileInfo(sOutFile)
                            ' Only the read-only bit is masked out. For example, ReadOnly plus
                            ' Archive (1 + 32 = 33) becomes 32, and the other attributes stay as
                            ' they were.
                            If (fi.Attributes And System.IO.FileAttributes.ReadOnly) > 0 Then
                                fi.Attributes = fi.Attributes And Not System.IO.FileAttributes.ReadOnly
                            End If
                            fi = Nothing
                            ' A new FileInfo is created so the hidden check below reads the
                            ' attributes as they stand after the read-only change.
                            fi = New System.IO.FileInfo(sOutFile)
                            ' The hidden bit is cleared in the same way. For example, Hidden plus
                            ' Archive (2 + 32 = 34) becomes 32.
                            If fi.Attributes <> 0 Then
                                fi.Attributes = fi.Attributes And Not System.IO.FileAttributes.Hidden
                            End If
                            ' ClearReadOnly runs after both attribute changes, still only when the
                            ' file already exists.
                            Call ClearReadOnly(sOutFile)
                        End If
                        ' Every attribute has been written before this point, so the saved file
                        ' holds all the sections set above.
                        FormatCommand.PageDocument.Save(sOutFile)
                    End If
                End If
            End If

        Catch ex As Exception
            ' Any failure is logged with the input path and swallowed. Attributes written before
            ' the failure stay written, but the file may not have been saved.
            FormatCommand.LogError(ex, errorContext)
        End Try
    End Sub

End Class
End Namespace
