' Builds a print-preview multi-document from a 1-based collection of source lines, laid out in one
' of several markup views. A print document is set up with printer settings and a header and
' footer, and a source-code renderer is wrapped around it with an indent size chosen for the view.
' The line-by-line views (Pretty, Classy, CB_ColorsBar, cbTraditional) scan each line for three
' marker strings, which set an include flag, a pending element kind and a sort order, and then
' pass the line to that view's renderer. The remaining views join every line into one character
' buffer, which a token or line renderer consumes by advancing an index. Shared counters on
' FormatCommand track the current source and line numbers, and any exception is logged and yields
' a multi-document with no page document in it.
Imports BelveNex.PrintPreview

Namespace App
    Partial Friend Class CodeElementPrinter
        Implements IDisposable

        ''' <summary>
        ''' The result is oMultiDocument; it gains the print document only when every step succeeds,
        ''' so callers receive an empty multi-document after a logged failure rather than an
        ''' exception.
        ''' </summary>
        Friend Function BuildPrintDocument(ByVal selectedView As Defaults.MarkupKind, ByVal listLineNumbers As SortedList, ByVal toPrint As Collection) As S1MultiDocument
            Dim sTextOfRegion As String = ""
            Dim errorContext As String = ""
            Dim projectItemDetails = New IndexBuilder
            Dim oMultiDocument As New S1MultiDocument()
            Dim oPrintDocument As New S1PrintDocument(FormatCommand.Options.Fonts, False)


            Try
                ' Printer settings go onto the print document before the source-code renderer is
                ' created over it.
                ApplyPrinterSettings(oPrintDocument)
                Dim oRenderSourceCode = New S1RenderSourceCode(oPrintDocument)

                ' CurrentSourceLine carries the 1-based index of the line being processed, and stays
                ' 1 when toPrint is empty.
                FormatCommand.CurrentSourceLine = 1
                Dim specialKindBefore As EnvDTE.vsCMElement
                Dim specialKind As EnvDTE.vsCMElement
                Dim findIncludeKind As Boolean
                Dim markupLanguage As Boolean
                Dim orderKind As FormatCommand.SortOrder
                Dim connectionMode As Defaults.ConnectionMode
                Dim oRtfParser As CodeWindowRtfParser = Nothing
                Dim projectItemMembers As New VScodePrint.clsProjectItemMembers()
                ' Every view gets its own indent option, except RB_BlackBar, which reads the
                ' cb_5BlocksIndentSize setting.
                Select Case selectedView
                    Case Defaults.MarkupKind.Pretty
                        oRenderSourceCode.IndentSize = FormatCommand.Options.cboPrettyIndentSize
                    Case Defaults.MarkupKind.Classy
                        oRenderSourceCode.IndentSize = FormatCommand.Options.cboClassyIndentSize
                    Case Defaults.MarkupKind.CB_ColorsBar
                        oRenderSourceCode.IndentSize = FormatCommand.Options.cb_ColorsBarIndentSize
                    Case Defaults.MarkupKind.Cb_End2EndBar
                        oRenderSourceCode.IndentSize = FormatCommand.Options.Cb_End2EndBarIndentSize
                    Case Defaults.MarkupKind.RB_BlackBar
                        oRenderSourceCode.IndentSize = FormatCommand.Options.cb_5BlocksIndentSize
                    Case Defaults.MarkupKind.CB_Rectangular
                        oRenderSourceCode.IndentSize = FormatCommand.Options.cb_RectangularIndentSize
                    Case Defaults.MarkupKind.CB_Compact
                        oRenderSourceCode.IndentSize = FormatCommand.Options.cb_CompactIndentSize
                    Case Defaults.MarkupKind.cbTraditional
                        oRenderSourceCode.IndentSize = FormatCommand.Options.cbTraditionalIndentSize
                End Select


                oPrintDocument.SetPageHeaderFooter(StringTable.ReadString(1296), StringTable.ReadString(1349), 0, False, False)
                Dim pageNumberToShow As Integer = 1
                Dim projectDefaults As New Defaults()

                ' ProjectMembers is set before BuildDocument runs, and the renderer properties are
                ' read only after it.
                ProjectMembers = projectItemMembers
                BuildDocument(oPrintDocument, oRenderSourceCode)

                Dim oBasicRenderer = BasicRenderer
                Dim oSourceRenderer = BasicSourceRenderer
                Dim oPreviewRenderer = PreviewRenderer
                Dim oRenderBasic = RenderBasic
                Dim oCssRenderer = CssPreviewRenderer


                ' Both renderers read the same line-number list.
                oBasicRenderer.HierarchyLevels = listLineNumbers
                oSourceRenderer.LabelMap = listLineNumbers
                specialKindBefore = EnvDTE.vsCMElement.vsCMElementClass
                oRenderSourceCode.ProcessingMarkupLanguage = False

                ' Line numbering and the include-pending flag are reset for each document built.
                FormatCommand.CurrentLineNumber = 1
                FormatCommand.IncludeKindPending = False
                For index As Integer = 1 To toPrint.Count
                    FormatCommand.CurrentSourceLine = index
                    ' Each entry is read through the Collection's 1-based index and formatted with
                    ' a carriage return, the same way the buffered views below build their text.
                    Dim rawSourceLine = String.Format(StringTable.ReadString(1452), toPrint(index), ControlChars.Cr)
                    Select Case selectedView
                        ' The three marker checks run in order, so a line holding more than one
                        ' marker is classified by the first that matches.
                        Case Defaults.MarkupKind.Pretty, Defaults.MarkupKind.Classy, Defaults.MarkupKind.CB_ColorsBar, Defaults.MarkupKind.cbTraditional

                            If rawSourceLine.IndexOf(StringTable.ReadString(1465)) >= 0 Then
                                findIncludeKind = True
                                specialKindBefore = EnvDTE.vsCMElement.vsCMElementNamespace
                                ' orderKind changes only when this entry is left-aligned;
                                ' otherwise it keeps the value from an earlier marker, or the
                                ' enum's default if none has set it.
                                Select Case FormatCommand.Options.Entries(4).Alignment
                                    Case FormatCommand.PageAlignment.Left
                                        orderKind = FormatCommand.SortOrder.Region
                                    Case Else
                                End Select
                            ElseIf rawSourceLine.IndexOf(StringTable.ReadString(1488)) >= 0 Then
                                findIncludeKind = True
                                specialKindBefore = EnvDTE.vsCMElement.vsCMElementClass
                                Select Case FormatCommand.Options.Entries(3).Alignment
                                    Case FormatCommand.PageAlignment.Left
                                        orderKind = FormatCommand.SortOrder.Member
                                    Case Else
                                End Select
                            ElseIf rawSourceLine.IndexOf(StringTable.ReadString(1503)) >= 0 Then
                                ' Line numbering restarts at 1 at this marker only when numbering
                                ' is enabled and its mode is Restart; both conditions are
                                ' evaluated because And does not short-circuit.
                                If FormatCommand.Options.LineNumbering.Enabled And FormatCommand.Options.LineNumbering.Mode = FormatCommand.TextAlignment.Restart Then FormatCommand.CurrentLineNumber = 1
                                findIncludeKind = True
                                specialKindBefore = EnvDTE.vsCMElement.vsCMElementFunction
                                Select Case FormatCommand.Options.Entries(1).Alignment
                                    Case FormatCommand.PageAlignment.Left
                                        orderKind = FormatCommand.SortOrder.Import
                                    Case Else
                                End Select
                            Else
                                ' A pending kind set by a marker is consumed by exactly one
                                ' following plain line: after a marker, line A gets the marker's
                                ' kind and line B gets Other.
                                If specialKindBefore = EnvDTE.vsCMElement.vsCMElementNamespace Or specialKindBefore = EnvDTE.vsCMElement.vsCMElementClass Or specialKindBefore = EnvDTE.vsCMElement.vsCMElementFunction Then
                                    specialKind = specialKindBefore
                                    specialKindBefore = EnvDTE.vsCMElement.vsCMElementOther
                                Else
                                    specialKind = EnvDTE.vsCMElement.vsCMElementOther

                                End If
                            End If

                        ' The buffered views render nothing inside this loop; for them, each pass
                        ' only updates the counters and sets this flag.
                        Case Else
                            oRenderSourceCode.ProcessingMarkupLanguage = True
                    End Select


                    ' The cancel flag is cleared before each line is handed to a renderer.
                    FormatCommand.CancelRequested = False

                    If selectedView = Defaults.MarkupKind.Pretty Then
                        ' Pretty uses the basic renderer with an empty third argument. Its indent
                        ' is reapplied after the line is drawn.
                        oBasicRenderer.RenderLine(rawSourceLine, specialKind, "", findIncludeKind, True, False, False, False, False, orderKind, FormatCommand.Options.CollapseSettings.IsEnabled, oRtfParser)
                        oRenderSourceCode.IndentSize = FormatCommand.Options.cboPrettyIndentSize
                        ' Clearing the flag after each render confines the include state to the
                        ' marker line itself.
                        findIncludeKind = False

                    ElseIf selectedView = Defaults.MarkupKind.Classy Then
                        oRenderSourceCode.IndentSize = FormatCommand.Options.cboClassyIndentSize
                        ' Classy and CB_ColorsBar share the source renderer and differ only in the
                        ' view passed. The line index and the raw line go to both positions.
                        oSourceRenderer.RenderLine(Defaults.MarkupKind.Classy, index, rawSourceLine, specialKind, rawSourceLine, findIncludeKind, markupLanguage, False, False, True, orderKind, FormatCommand.Options.CollapseSettings.IsEnabled, oRtfParser)
                        findIncludeKind = False

                    ElseIf selectedView = Defaults.MarkupKind.CB_ColorsBar Then
                        oRenderSourceCode.IndentSize = FormatCommand.Options.cb_ColorsBarIndentSize
                        oSourceRenderer.RenderLine(Defaults.MarkupKind.CB_ColorsBar, index, rawSourceLine, specialKind, rawSourceLine, findIncludeKind, markupLanguage, False, False, True, orderKind, FormatCommand.Options.CollapseSettings.IsEnabled, oRtfParser)
                        findIncludeKind = False

                    ElseIf selectedView = Defaults.MarkupKind.cbTraditional Then
                        oRenderSourceCode.IndentSize = FormatCommand.Options.cbTraditionalIndentSize
                        ' cbTraditional goes through the preview renderer's EmitLine with the same
                        ' argument layout as the source renderer.
                        oPreviewRenderer.EmitLine(Defaults.MarkupKind.cbTraditional, index, rawSourceLine, specialKind, rawSourceLine, findIncludeKind, markupLanguage, False, False, True, orderKind, FormatCommand.Options.CollapseSettings.IsEnabled, oRtfParser)
                        findIncludeKind = False

                    End If
                    pageNumberToShow += 1

                Next

                ' RB_BlackBar renders once over the whole text after the per-line loop, not line
                ' by line.
                If selectedView = Defaults.MarkupKind.RB_BlackBar Then
                    Dim bufferIndex As Integer = 0
                    ' The token list starts as Nothing and the same variable is passed to every
                    ' RenderTokens call.
                    Dim buffer As List(Of IniScanner.Token) = Nothing
                    Dim bufferString = New System.Text.StringBuilder
                    Dim s As Char()
                    For index As Integer = 1 To toPrint.Count
                        bufferString.Append(String.Format(StringTable.ReadString(1452), toPrint(index), ControlChars.Cr))
                    Next


                    ' An empty toPrint gives a zero-length array, so the loop below never runs.
                    s = bufferString.ToString.ToCharArray()

                    oRenderSourceCode.ProcessingMarkupLanguage = True
                    ' RenderTokens must move bufferIndex forward, because the loop stops only when
                    ' it reaches s.Length.
                    While bufferIndex < s.Length
                        oCssRenderer.RenderTokens(s, bufferIndex, buffer, FormatCommand.Options.CollapseSettings.IsEnabled)

                    End While
                ElseIf selectedView = Defaults.MarkupKind.Cb_End2EndBar Or selectedView = Defaults.MarkupKind.CB_Rectangular Or selectedView = Defaults.MarkupKind.CB_Compact Then
                    ' The print-item list starts as Nothing and is shared across all RenderLine
                    ' calls for these three views.
                    Dim m_buffer As List(Of Defaults.PrintItem) = Nothing
                    Dim bufferString = New System.Text.StringBuilder

                    For index As Integer = 1 To toPrint.Count
                        bufferString.Append(String.Format(StringTable.ReadString(1452), toPrint(index), ControlChars.Cr))
                    Next

                    Dim s = bufferString.ToString.ToCharArray()

                    oRenderSourceCode.ProcessingMarkupLanguage = True
                    Dim bufferIndex = 0

                    ' For these views the per-line loop never touches CurrentLineNumber, so the
                    ' renderer's line numbering starts at the 1 set before the loop. CurrentLineNumber
                    ' then becomes 2 while the buffer is processed.
                    oRenderSourceCode.CurrentLineNumber = FormatCommand.CurrentLineNumber
                    FormatCommand.CurrentLineNumber = 2
                    ' As with the token loop, RenderLine must advance bufferIndex for this
                    ' loop to end.
                    While bufferIndex < s.Length

                        ' sTextOfRegion starts empty and connectionMode at its default; both go to
                        ' every call, along with the selected view, so one renderer serves all
                        ' three layouts.
                        oRenderBasic.RenderLine(s, bufferIndex, sTextOfRegion, connectionMode, True, m_buffer, selectedView, True)

                    End While

                End If


                ' The lines are finalised after all views have rendered and before the document
                ' joins the multi-document.
                oRenderSourceCode.FinaliseSourceCodeLines()

                oMultiDocument.AddDocument(oPrintDocument, False)

                projectItemMembers = Nothing
                oPrintDocument.Dispose()
                oPrintDocument = Nothing
            Catch ex As System.Exception
                ' errorContext stays empty in this method, so the log entry carries only the
                ' exception.
                FormatCommand.LogError(ex, errorContext)
            End Try

            ' Returned on both paths, so callers must check for a document rather than rely on an
            ' exception.
            Return oMultiDocument
        End Function


    End Class
End Namespace
