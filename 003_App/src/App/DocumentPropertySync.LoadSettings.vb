' Loads the print settings from an XML settings file into the shared FormatCommand.Options object
' and a set of unqualified layout values. The file path comes from the application-data folder,
' and a missing or unreadable file is replaced by the copy at the assembly-relative path before
' parsing. Each block then points strSection at one section and pulls attributes through
' ReadAttributeValue with a default, and sometimes bounds, converting each into the matching
' option. Order matters: the document must be loaded before any read, and the title format is read
' before the smart-format list that falls back on it. Any exception ends the load with False after
' logging.
Option Strict Off
Option Explicit On

Imports C1.Win.C1Preview
Imports System.Drawing.Printing
Imports System.Globalization
Imports System.IO
Imports System.Threading
Imports BelveNex.PrintPreview

Namespace App
Partial Friend Class DocumentPropertySync

    ''' <summary>
    ''' Returns True once every block has run; any exception escaping a block is caught at the
    ''' bottom, logged, and turned into False, so a partly filled Options object is possible on
    ''' failure.
    ''' </summary>
    Friend Function LoadPrintSettings() As Boolean

        ' Never set to False on the normal path, so the success return is always True.
        Dim bResult As Boolean = True
        Dim sProcName As String = ""

        Dim strSettingsFile As String = ""
        Dim strSection As String
        Dim strText As String
        Dim strDefaultValue As String

        Dim objLicense As LicenseValidator

        Dim strColor As String
        Dim arrColor() As String
        Dim strBorderColor As String
        Dim arrBorderColor() As String

        Dim objCulture As CultureInfo
        Dim strPaperSize As String
        Dim intUnit As Integer

        Dim decDefault As Decimal
        Dim decMinimum As Decimal

        Dim strPrinterName As String
        Dim objPrintDoc As PrintDocument
        Dim strDefaultPrinter As String
        Dim strInstalledPrinter As String
        Dim bFoundPrinter As Boolean

        Try
            ' Opens a logged action before any file work, so the restore and load steps below are
            ' recorded under it.
            FormatCommand.Logger.BeginAction(StringTable.ReadString(29123), StringTable.ReadString(29424), "")

            ' Replaces the entries array with a fresh one of 16 elements (indices 0 to 15),
            ' dropping whatever a previous load left there.
            FormatCommand.Options.Entries = New FormatCommand.ElementFormat(15) {}

            ' Everything below reads from this one path, so it must be resolved before the
            ' existence check.
            strSettingsFile = FormatCommand.BuildAppDataFolderPath()

            '-----------------------------------
            ' Restore the settings file from the default copy
            '-----------------------------------
            If Not File.Exists(strSettingsFile) Then
                ' The missing file is both appended to the running log and written as a separate
                ' entry, each naming the path.
                FormatCommand.Logger.AppendLog(String.Format(StringTable.ReadString(29181), strSettingsFile))
                FormatCommand.Logger.WriteEntry(StringTable.ReadString(29123), StringTable.ReadString(29424), String.Format(StringTable.ReadString(29447), strSettingsFile))
                ' Read-only is cleared on both the template and the target before copying, so an
                ' existing read-only attribute on either does not block the copy.
                ClearReadOnly(FormatCommand.GetAssemblyRelativePath())
                ClearReadOnly(strSettingsFile)
                FormatCommand.CopyFile(FormatCommand.GetAssemblyRelativePath(), strSettingsFile)
            End If

            ' A failed parse is not reported here; it is signalled by clearing PageDocument so the
            ' check below can recover. If PageDocument was already Nothing, the resulting
            ' exception lands here too.
            Try
                FormatCommand.PageDocument.Load(strSettingsFile)
            Catch exLoad As Exception
                FormatCommand.PageDocument = Nothing
            End Try

            ' Recovery path: after a critical message, the default copy overwrites the settings
            ' file and a new XmlDocument parses it. A second failure is not caught locally and
            ' ends the whole load through the outer Catch.
            If FormatCommand.PageDocument Is Nothing Then
                FormatCommand.ShowMessage(StringTable.ReadString(10870), StringTable.ReadString(29240), MsgBoxStyle.Critical)
                ClearReadOnly(FormatCommand.GetAssemblyRelativePath())
                ClearReadOnly(strSettingsFile)
                FormatCommand.CopyFile(FormatCommand.GetAssemblyRelativePath(), strSettingsFile)
                FormatCommand.PageDocument = New System.Xml.XmlDocument
                FormatCommand.PageDocument.Load(strSettingsFile)
            End If

            '-----------------------------------
            ' License
            '-----------------------------------
            strSection = StringTable.ReadString(29558)
            ' License fields are reloaded from the file only when the user and key already in
            ' memory fail validation; a pair that passes keeps its in-memory values and the stored
            ' ones are ignored.
            objLicense = New LicenseValidator()
            If Not objLicense.CheckLicense(FormatCommand.Options.Shading.User, FormatCommand.Options.Shading.Key) Then
                FormatCommand.Options.Shading.User = CStr(ReadAttributeValue(strSection, StringTable.ReadString(29599), "", -1, -1))
                FormatCommand.Options.Shading.UpgradeCode = CStr(ReadAttributeValue(strSection, StringTable.ReadString(29632), "", -1, -1))
                FormatCommand.Options.Shading.Key = CStr(ReadAttributeValue(strSection, StringTable.ReadString(29679), StringTable.ReadString(29696), -1, -1))
            End If

            '-----------------------------------
            ' Diagnostics
            '-----------------------------------
            strSection = StringTable.ReadString(29349)
            ' Option Strict Off lets the returned value be compared with 0 directly; a stored 1 or
            ' higher turns the flag on, and 0 or a missing attribute leaves it off.
            FormatCommand.Options.Diagnostics.HasStart = ReadAttributeValue(strSection, StringTable.ReadString(29396), 0, -1, -1) > 0
            FormatCommand.Options.Diagnostics.HasEnd = ReadAttributeValue(strSection, StringTable.ReadString(29407), 0, -1, -1) > 0

            '-----------------------------------
            ' Alternate-line colour
            '-----------------------------------
            strSection = StringTable.ReadString(29727)
            With FormatCommand.Options
                ' The colour is either a separated list of numbers or a colour name. A value
                ' without the separator goes to Color.FromName.
                strColor = CStr(ReadAttributeValue(strSection, StringTable.ReadString(29784), StringTable.ReadString(29795), -1, -1))
                If FormatCommand.ContainsText(strColor, StringTable.ReadString(29824)) Then
                    arrColor = Split(strColor, StringTable.ReadString(29824))
                    ' Three parts, say 10, 20 and 30, give Color.FromArgb(10, 20, 30). Any other
                    ' count uses parts 1 to 3 and skips part 0, so four parts drop the first. Two
                    ' parts, or a number above 255, raise an exception that ends the load through
                    ' the outer Catch.
                    If UBound(arrColor) = 2 Then
                        .AlternateLines.Color = Color.FromArgb(CByte(arrColor(0)), CByte(arrColor(1)), CByte(arrColor(2)))
                    Else
                        .AlternateLines.Color = Color.FromArgb(CByte(arrColor(1)), CByte(arrColor(2)), CByte(arrColor(3)))
                    End If
                Else
                    .AlternateLines.Color = Color.FromName(strColor)
                End If
                ' Intensity defaults to 30 when the attribute is absent.
                .AlternateLines.Intensity = CDec(ReadAttributeValue(strSection, StringTable.ReadString(29827), 30D, -1, -1))
                .AlternateLines.IsEnabled = CBool(ReadAttributeValue(strSection, StringTable.ReadString(29848), True, -1, -1))
            End With

            '-----------------------------------
            ' Printer reference and image alignment
            '-----------------------------------
            With FormatCommand.Options
                strSection = StringTable.ReadString(29897)
                ' CType to an enum does not range-check, so any stored integer is accepted as a
                ' ReferenceKind. The file's one ReferenceKind is the image alignment the Options
                ' dialog sets and the renderers read.
                .PrintOptions.Alignment = CType(ReadAttributeValue(strSection, StringTable.ReadString(29928), FormatCommand.ReferenceKind.Default, -1, -1), FormatCommand.ReferenceKind)
                ' The stored name goes straight into Options.Printer.Name without checking it
                ' against installed printers, unlike the report printer further down.
                .Printer.Name = CStr(ReadAttributeValue(strSection, StringTable.ReadString(29947), "", -1, -1))
            End With

            '-----------------------------------
            ' Smart format
            '-----------------------------------
            With FormatCommand.Options
                strSection = StringTable.ReadString(29966)
                .SmartFormat.IsLocked = CBool(ReadAttributeValue(strSection, StringTable.ReadString(29995), True, -1, -1))
                ' Order is read as an integer with a default of 2.
                .SmartFormat.Order = CInt(ReadAttributeValue(strSection, StringTable.ReadString(15607), 2, -1, -1))
                .SmartFormat.IsDefault = CBool(ReadAttributeValue(strSection, StringTable.ReadString(30028), False, -1, -1))
                .SmartFormat.IsVisible = CBool(ReadAttributeValue(strSection, StringTable.ReadString(30067), True, -1, -1))
            End With

            '-----------------------------------
            ' Connecting lines
            '-----------------------------------
            With FormatCommand.Options
                strSection = StringTable.ReadString(30104)
                ' The first two attributes come from one section; strSection is then switched so
                ' the pen width and colour come from a second section.
                .ConnectingLines.Enabled = CBool(ReadAttributeValue(strSection, StringTable.ReadString(30151), True, -1, -1))
                .ConnectingLines.PrintAll = CBool(ReadAttributeValue(strSection, StringTable.ReadString(30164), True, -1, -1))
                strSection = StringTable.ReadString(30175)
                ' The default is a string from the table, which CShort must be able to convert to
                ' a number, or the load fails.
                .ConnectingLines.Pen.Width = CShort(ReadAttributeValue(strSection, StringTable.ReadString(30232), StringTable.ReadString(19892), -1, -1))
                ' Reads the same colour attribute name as the alternate-line block, but from the
                ' pen section.
                strBorderColor = CStr(ReadAttributeValue(strSection, StringTable.ReadString(29784), StringTable.ReadString(30251), -1, -1))
                ' The line colour follows the same format rules as the colour above.
                If FormatCommand.ContainsText(strBorderColor, StringTable.ReadString(29824)) Then
                    arrBorderColor = Split(strBorderColor, StringTable.ReadString(29824))
                    If UBound(arrBorderColor) = 2 Then
                        .ConnectingLines.Pen.Color = Color.FromArgb(CByte(arrBorderColor(0)), CByte(arrBorderColor(1)), CByte(arrBorderColor(2)))
                    Else
                        .ConnectingLines.Pen.Color = Color.FromArgb(CByte(arrBorderColor(1)), CByte(arrBorderColor(2)), CByte(arrBorderColor(3)))
                    End If
                Else
                    .ConnectingLines.Pen.Color = Color.FromName(strBorderColor)
                End If
            End With

            '-----------------------------------
            ' Header
            '-----------------------------------
            With FormatCommand.Options
                ' Enabled and text are read from the header section using the same attribute names
                ' that other sections reuse.
                strSection = StringTable.ReadString(30278)
                .Header.Enabled = CBool(ReadAttributeValue(strSection, StringTable.ReadString(30151), False, -1, -1))
                .Header.Text = CStr(ReadAttributeValue(strSection, StringTable.ReadString(30315), "", -1, -1))
            End With

            ' ApplyColorSetting runs once for each of the four sort orders, after the header block
            ' and before the fonts are loaded.
            ApplyColorSetting(FormatCommand.SortOrder.Primary)
            ApplyColorSetting(FormatCommand.SortOrder.Secondary)
            ApplyColorSetting(FormatCommand.SortOrder.Tertiary)
            ApplyColorSetting(FormatCommand.SortOrder.Quaternary)

            '-----------------------------------
            ' Exclude patterns
            '-----------------------------------
            With FormatCommand.Options
                strSection = StringTable.ReadString(30332)
                strText = CStr(ReadAttributeValue(strSection, StringTable.ReadString(30373), "", -1, -1))
                ' The same token substitution is applied to the smart-format list further down.
                .ExcludePatterns = strText.Replace(StringTable.ReadString(12872), StringTable.ReadString(3822))
            End With

            '-----------------------------------
            ' Fonts and colours
            '-----------------------------------
            strSection = StringTable.ReadString(30384)
            With FormatCommand.Options.Fonts
                ' ColorUsing defaults to custom fonts and colours, so a file without the attribute
                ' takes the custom-colour branch below.
                .ColorMode = CBool(ReadAttributeValue(strSection, StringTable.ReadString(30411), True, -1, -1))
                .ColorUsing = CType(ReadAttributeValue(strSection, StringTable.ReadString(30430), enColorUsing.CUSTOM_FONTS_AND_COLORS, -1, -1), enColorUsing)
            End With

            ' Every branch loads the custom fonts; the branches differ only in which colour set is
            ' applied afterwards. A ColorUsing value matching neither named case loads fonts and
            ' applies no colours.
            If FormatCommand.Options.Fonts.ColorUsing = enColorUsing.EDITOR_FONTS_AND_COLORS Then
                LoadCustomFonts()
                ApplyDefaultColors()
            ElseIf FormatCommand.Options.Fonts.ColorUsing = enColorUsing.CUSTOM_FONTS_AND_COLORS Then
                LoadCustomFonts()
                ApplyCustomColors()
            Else
                LoadCustomFonts()
            End If

            '-----------------------------------
            ' Palette
            '-----------------------------------
            With FormatCommand.Options
                strSection = StringTable.ReadString(30451)
                ' Alignment is cast from an integer with a default of 2, and the cast does no
                ' range check.
                .Palette.Alignment = CType(ReadAttributeValue(strSection, StringTable.ReadString(30482), 2, -1, -1), FormatCommand.ContentAlignment2)
                ' Line numbering's enabled flag is read from the palette section, though its
                ' interval is read later from the scaling section.
                .LineNumbering.Enabled = CBool(ReadAttributeValue(strSection, StringTable.ReadString(30507), True, -1, -1))
                .Palette.ShowHidden = CBool(ReadAttributeValue(strSection, StringTable.ReadString(30528), False, -1, -1))
                .Palette.ShowBlank = CBool(ReadAttributeValue(strSection, StringTable.ReadString(30581), False, -1, -1))
                .Palette.ShowTitle = CBool(ReadAttributeValue(strSection, StringTable.ReadString(30620), True, -1, -1))
                .Palette.ShowDate = CBool(ReadAttributeValue(strSection, StringTable.ReadString(30649), False, -1, -1))
                .Palette.ShowTime = CBool(ReadAttributeValue(strSection, StringTable.ReadString(30702), False, -1, -1))
                ' Both formats are upper-cased after reading, so whatever case the file uses,
                ' later comparisons see upper case.
                .Palette.TitleFormat = CStr(ReadAttributeValue(strSection, StringTable.ReadString(30749), StringTable.ReadString(30786), -1, -1)).ToUpper()
                .Palette.SubtitleFormat = CStr(ReadAttributeValue(strSection, StringTable.ReadString(31166), StringTable.ReadString(31211), -1, -1)).ToUpper()
            End With

            ' The smart-format list is read from where SaveSettingsFile writes it; until one is
            ' saved, the title format stands in.
            strText = CStr(ReadAttributeValue(StringTable.ReadString(29966), StringTable.ReadString(36089), FormatCommand.Options.Palette.TitleFormat, -1, -1))
            ' The same token replacement as the exclude patterns is applied here, so both lists
            ' come out in the same form.
            FormatCommand.Options.SmartFormat.Label = strText.Replace(StringTable.ReadString(12872), StringTable.ReadString(3822))

            '-----------------------------------
            ' Page header texts
            '-----------------------------------
            With FormatCommand.Options
                strSection = StringTable.ReadString(31252)
                ' Each of the six header and footer slots follows one pattern. It reads a caption
                ' with a slot-specific default, then the slot's stored default text. When they
                ' match, the value comes from Messages.GetTextByEnum and any stored value is
                ' ignored. When they differ, the stored value is read, with the same message text
                ' as its fallback.
                .HeaderFooter.Header.Left.Caption = CStr(ReadAttributeValue(strSection, StringTable.ReadString(21727), StringTable.ReadString(31317), -1, -1))
                ' A missing default attribute yields an empty string, so only an empty caption
                ' then counts as matching it.
                strDefaultValue = CStr(ReadAttributeValue(strSection, StringTable.ReadString(31380), "", -1, -1))
                If .HeaderFooter.Header.Left.Caption = strDefaultValue Then
                    .HeaderFooter.Header.Left.Value = FormatCommand.Messages.GetTextByEnum(FormatCommand.SymbolKind.Caption, strDefaultValue)
                Else
                    .HeaderFooter.Header.Left.Value = CStr(ReadAttributeValue(strSection, StringTable.ReadString(26984), FormatCommand.Messages.GetTextByEnum(FormatCommand.SymbolKind.Caption, strDefaultValue), -1, -1))
                End If

                strSection = StringTable.ReadString(31399)
                ' Same caption and default comparison as the left slot, using the centre section
                ' and its own default caption.
                .HeaderFooter.Header.Center.Caption = CStr(ReadAttributeValue(strSection, StringTable.ReadString(21727), StringTable.ReadString(31468), -1, -1))
                strDefaultValue = CStr(ReadAttributeValue(strSection, StringTable.ReadString(31380), "", -1, -1))
                If .HeaderFooter.Header.Center.Caption = strDefaultValue Then
                    .HeaderFooter.Header.Center.Value = FormatCommand.Messages.GetTextByEnum(FormatCommand.SymbolKind.Caption, strDefaultValue)
                Else
                    .HeaderFooter.Header.Center.Value = CStr(ReadAttributeValue(strSection, StringTable.ReadString(26984), FormatCommand.Messages.GetTextByEnum(FormatCommand.SymbolKind.Caption, strDefaultValue), -1, -1))
                End If

                strSection = StringTable.ReadString(31515)
                ' Same pattern for the right header slot.
                .HeaderFooter.Header.Right.Caption = CStr(ReadAttributeValue(strSection, StringTable.ReadString(21727), StringTable.ReadString(31582), -1, -1))
                strDefaultValue = CStr(ReadAttributeValue(strSection, StringTable.ReadString(31380), "", -1, -1))
                If .HeaderFooter.Header.Right.Caption = strDefaultValue Then
                    .HeaderFooter.Header.Right.Value = FormatCommand.Messages.GetTextByEnum(FormatCommand.SymbolKind.Caption, strDefaultValue)
                Else
                    .HeaderFooter.Header.Right.Value = CStr(ReadAttributeValue(strSection, StringTable.ReadString(26984), FormatCommand.Messages.GetTextByEnum(FormatCommand.SymbolKind.Caption, strDefaultValue), -1, -1))
                End If
            End With

            '-----------------------------------
            ' Page footer texts
            '-----------------------------------
            With FormatCommand.Options
                strSection = StringTable.ReadString(31643)
                ' Footer slots repeat the header logic with their own sections and default
                ' captions.
                .HeaderFooter.Footer.Left.Caption = CStr(ReadAttributeValue(strSection, StringTable.ReadString(21727), StringTable.ReadString(31708), -1, -1))
                strDefaultValue = CStr(ReadAttributeValue(strSection, StringTable.ReadString(31380), "", -1, -1))
                If .HeaderFooter.Footer.Left.Caption = strDefaultValue Then
                    .HeaderFooter.Footer.Left.Value = FormatCommand.Messages.GetTextByEnum(FormatCommand.SymbolKind.Caption, strDefaultValue)
                Else
                    .HeaderFooter.Footer.Left.Value = CStr(ReadAttributeValue(strSection, StringTable.ReadString(26984), FormatCommand.Messages.GetTextByEnum(FormatCommand.SymbolKind.Caption, strDefaultValue), -1, -1))
                End If

                strSection = StringTable.ReadString(31777)
                ' Same pattern for the centre footer slot.
                .HeaderFooter.Footer.Center.Caption = CStr(ReadAttributeValue(strSection, StringTable.ReadString(21727), StringTable.ReadString(31846), -1, -1))
                strDefaultValue = CStr(ReadAttributeValue(strSection, StringTable.ReadString(31380), "", -1, -1))
                If .HeaderFooter.Footer.Center.Caption = strDefaultValue Then
                    .HeaderFooter.Footer.Center.Value = FormatCommand.Messages.GetTextByEnum(FormatCommand.SymbolKind.Caption, strDefaultValue)
                Else
                    .HeaderFooter.Footer.Center.Value = CStr(ReadAttributeValue(strSection, StringTable.ReadString(26984), FormatCommand.Messages.GetTextByEnum(FormatCommand.SymbolKind.Caption, strDefaultValue), -1, -1))
                End If

                strSection = StringTable.ReadString(31905)
                ' Same pattern for the right footer slot.
                .HeaderFooter.Footer.Right.Caption = CStr(ReadAttributeValue(strSection, StringTable.ReadString(21727), StringTable.ReadString(31972), -1, -1))
                strDefaultValue = CStr(ReadAttributeValue(strSection, StringTable.ReadString(31380), "", -1, -1))
                If .HeaderFooter.Footer.Right.Caption = strDefaultValue Then
                    .HeaderFooter.Footer.Right.Value = FormatCommand.Messages.GetTextByEnum(FormatCommand.SymbolKind.Caption, strDefaultValue)
                Else
                    .HeaderFooter.Footer.Right.Value = CStr(ReadAttributeValue(strSection, StringTable.ReadString(26984), FormatCommand.Messages.GetTextByEnum(FormatCommand.SymbolKind.Caption, strDefaultValue), -1, -1))
                End If
            End With

            '-----------------------------------
            ' Scaling
            '-----------------------------------
            With FormatCommand.Options
                strSection = StringTable.ReadString(32017)
                ' The interval is read with explicit bounds of 1 and 20 and a default of 1.
                .LineNumbering.Interval = CDec(ReadAttributeValue(strSection, StringTable.ReadString(32056), 1, 1, 20))
                .Scaling.IsVisible = CBool(ReadAttributeValue(strSection, StringTable.ReadString(30151), True, -1, -1))
                .Scaling.IsLocked = CBool(ReadAttributeValue(strSection, StringTable.ReadString(32073), False, -1, -1))
                ' Style is read with bounds 0 and 5, then cast to TextAlignment.
                .Scaling.Style = CType(ReadAttributeValue(strSection, StringTable.ReadString(32084), FormatCommand.TextAlignment.Normal, 0, 5), FormatCommand.TextAlignment)
            End With

            '-----------------------------------
            ' Paper
            '-----------------------------------
            With FormatCommand.Options
                strSection = StringTable.ReadString(32099)
                ' The current thread's culture only chooses the paper default; it does not affect
                ' how any number below is parsed.
                objCulture = Thread.CurrentThread.CurrentCulture
                ' Read first as a string only to test whether anything is stored. The value
                ' actually used comes from a second read of the same attribute, converted to
                ' PaperKind.
                strPaperSize = CStr(ReadAttributeValue(strSection, StringTable.ReadString(32136), "", -1, -1))
                If strPaperSize = "" Then
                    ' With nothing stored, a culture whose English name matches the table string
                    ' gets A3 as the fallback and every other culture gets A4. With a stored
                    ' value, the fallback is A4.
                    If objCulture.EnglishName = StringTable.ReadString(32155) Then
                        .PageSetup.PaperSize = CType(ReadAttributeValue(strSection, StringTable.ReadString(32136), PaperKind.A3, -1, -1), PaperKind)
                    Else
                        .PageSetup.PaperSize = CType(ReadAttributeValue(strSection, StringTable.ReadString(32136), PaperKind.A4, -1, -1), PaperKind)
                    End If
                Else
                    .PageSetup.PaperSize = CType(ReadAttributeValue(strSection, StringTable.ReadString(32136), PaperKind.A4, -1, -1), PaperKind)
                End If

                ' Bounded to 0 and 1; 0 selects inches and any other result selects millimetres.
                intUnit = CInt(ReadAttributeValue(strSection, StringTable.ReadString(32166), FormatCommand.MeasureUnit.Inch, 0, 1))
                If intUnit = 0 Then
                    .PageSetup.Unit = FormatCommand.MeasureUnit.Inch
                Else
                    .PageSetup.Unit = FormatCommand.MeasureUnit.Millimeter
                End If

                strSection = StringTable.ReadString(32189)
                .PageSetup.Flags.Enabled = CBool(ReadAttributeValue(strSection, StringTable.ReadString(32258), False, -1, -1))
                .PageSetup.Flags.Inverted = CBool(ReadAttributeValue(strSection, StringTable.ReadString(32289), False, -1, -1))
                ' Odd and even page flags are not read from the file; both copy Enabled, so they
                ' always switch together.
                .PageSetup.Flags.OddPages = .PageSetup.Flags.Enabled
                .PageSetup.Flags.EvenPages = .PageSetup.Flags.Enabled
            End With

            '-----------------------------------
            ' Page margins
            '-----------------------------------
            With FormatCommand.Options
                strSection = StringTable.ReadString(32340)
                ' The defaults are chosen from the margin unit already held in Options, before the
                ' next statement overwrites it from the file. Matching the table string gives a
                ' default of 1 and a minimum of 5; otherwise 0.5 and 3.
                If .PageSetup.PageMargins.Unit = StringTable.ReadString(32393) Then
                    decDefault = 1D
                    decMinimum = 5D
                Else
                    decDefault = 0.5D
                    decMinimum = 3D
                End If
                .PageSetup.PageMargins.Unit = CStr(ReadAttributeValue(strSection, StringTable.ReadString(32398), StringTable.ReadString(2214), -1, -1))
                ' Each margin passes the chosen minimum, converted to Long, as the lower bound,
                ' with the decimal default as its fallback.
                .PageSetup.PageMargins.Top = CDec(ReadAttributeValue(strSection, StringTable.ReadString(32429), decDefault, CLng(decMinimum), -1))
                .PageSetup.PageMargins.Left = CDec(ReadAttributeValue(strSection, StringTable.ReadString(32442), decDefault, CLng(decMinimum), -1))
                .PageSetup.PageMargins.Bottom = CDec(ReadAttributeValue(strSection, StringTable.ReadString(32451), decDefault, CLng(decMinimum), -1))
                .PageSetup.PageMargins.Right = CDec(ReadAttributeValue(strSection, StringTable.ReadString(32458), decDefault, CLng(decMinimum), -1))
            End With

            '-----------------------------------
            ' Preview
            '-----------------------------------
            With FormatCommand.Options
                strSection = StringTable.ReadString(32469)
                .Preview.WindowBounds = CStr(ReadAttributeValue(strSection, StringTable.ReadString(32500), StringTable.ReadString(32535), -1, -1))
                ' ZoomMode is bounded to 0 through 4 before the cast to the C1 preview's
                ' ZoomModeEnum.
                .Preview.ZoomMode = CType(ReadAttributeValue(strSection, StringTable.ReadString(32558), ZoomModeEnum.WholePage, 0, 4), ZoomModeEnum)
                ' Scale is bounded to 0 and 1 and defaults to 1.
                .Preview.Scale = CDbl(ReadAttributeValue(strSection, StringTable.ReadString(32575), 1D, 0, 1))
                .Preview.Wrapping = CType(ReadAttributeValue(strSection, StringTable.ReadString(32596), Defaults.MarkupKind.Standard, -1, -1), Defaults.MarkupKind)
            End With

            '-----------------------------------
            ' Printer
            '-----------------------------------
            With FormatCommand.Options
                strSection = StringTable.ReadString(32627)
                ' Trimmed so surrounding spaces in the file do not stop the exact match against
                ' installed printer names below.
                strPrinterName = Trim(CStr(ReadAttributeValue(strSection, StringTable.ReadString(32658), StringTable.ReadString(465), -1, -1)))

                objPrintDoc = New PrintDocument()
                ' A new PrintDocument reports the system default printer, kept as the fallback
                ' caption.
                strDefaultPrinter = objPrintDoc.PrinterSettings.PrinterName
                bFoundPrinter = False

                Try
                    ' The comparison is an exact string match; the first installed printer equal
                    ' to the stored name becomes the caption and ends the loop.
                    For Each strInstalledPrinter In PrinterSettings.InstalledPrinters
                        If strInstalledPrinter = strPrinterName Then
                            .ReportPrinter.Caption = strPrinterName
                            bFoundPrinter = True
                            Exit For
                        End If
                    Next
                Catch exPrinter As Exception
                End Try

                ' Reached when the name is not installed or the enumeration threw, so the caption
                ' is never left empty by this block.
                If Not bFoundPrinter Then .ReportPrinter.Caption = strDefaultPrinter
            End With

            '-----------------------------------
            ' Spacing
            '-----------------------------------
            With FormatCommand.Options
                strSection = StringTable.ReadString(32671)
                ' Defaults here are table strings passed through CBool, so they must be text that
                ' CBool can convert to a Boolean.
                .Spacing.Enabled = CBool(ReadAttributeValue(strSection, StringTable.ReadString(30151), StringTable.ReadString(15875), -1, -1))
                .Spacing.AutoAdjust = CBool(ReadAttributeValue(strSection, StringTable.ReadString(32694), StringTable.ReadString(15875), -1, -1))
                .Spacing.AllowShrink = CBool(ReadAttributeValue(strSection, StringTable.ReadString(32723), StringTable.ReadString(15875), -1, -1))
                .Spacing.AllowGrow = CBool(ReadAttributeValue(strSection, StringTable.ReadString(32758), StringTable.ReadString(19892), -1, -1))
            End With

            '-----------------------------------
            ' Tabs
            '-----------------------------------
            With FormatCommand.Options
                strSection = StringTable.ReadString(32807)
                ' Reads the enabled and text attributes from the tabs section; the text defaults
                ' to empty.
                .Tabs.IsKeyword = CBool(ReadAttributeValue(strSection, StringTable.ReadString(30151), False, -1, -1))
                .Tabs.Text = CStr(ReadAttributeValue(strSection, StringTable.ReadString(30315), "", -1, -1))
            End With

            '-----------------------------------
            ' Layout values
            '-----------------------------------
            If FormatCommand.IsAvailable() Then
                ZoomPercent = 2
                PageWidth = 2
                CopyCount = 1
            Else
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
            End If

            ' Marks the settings as changed once every block has succeeded; the error path leaves
            ' this flag as it was.
            IsDirty = True

            Return bResult

        Catch ex As Exception
            '-----------------------------------
            ' Write to Error Log File
            '-----------------------------------
            FormatCommand.LogError(ex, sProcName)
            ' Any failure, including a bad colour or number format or a second failed parse, ends
            ' here after logging.
            Return False
        End Try

    End Function
End Class
End Namespace
