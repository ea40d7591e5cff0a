' Prints the editor's current selection as a source-code document: the selection is widened to
' whole lines, its text is cleaned up, and a new print document is set up with printer settings,
' header and footer, fonts and outlines. The text is then rendered by a renderer chosen for the
' item's language, line by line or through a whole-item renderer when outlining is on. The class
' fields _printDocument, _renderSource, _rtfParser, _outlinesByLine and _outline are shared by all
' these steps, so the order of set-up calls matters. Option Compare Text makes string comparison
' operators in this file ignore case; it does not affect String.Replace.
Option Compare Text

Namespace App
Partial Friend Class CodeElementPrinter

    ''' <summary>
    ''' This processes the Selected Text as Source Code
    ''' </summary>
    Friend Function PrintSelection(ByVal oSelection As EnvDTE.TextSelection) As Boolean

        ' Declared once per call rather than per line, so the same two variables are handed to
        ' every per-line renderer call in the code-language loop.
        Dim bError As Boolean
        Dim bInitialisedPrintSourceCode As Boolean

        ' A single connection mode instance is shared by every markup RenderLine and
        ' RenderProjectItem call below.
        Dim oConnectionMode As New Defaults.ConnectionMode

        ' Passed to LogError in the Catch block so that an error can be reported with a procedure
        ' name.
        Dim sProcedureName As String = ""

        Try

            Dim sSourceCode As String

            Dim nStartingLineNumber As Integer
            Dim nEndingLineNumber As Integer

            ' Opens a logged action; the Finally block's Logger.Reset closes it on both success
            ' and error paths.
            FormatCommand.Logger.BeginAction(StringTable.ReadString(1242), StringTable.ReadString(10455), "")

            sSourceCode = ""
            PrintSelection = False
            nStartingLineNumber = 0

            WriteLog(StringTable.ReadString(10455), StringTable.ReadString(10500))

            ' When no project item is active, nothing is rendered or added to the multi-document,
            ' and the method falls through to Finally.
            If FormatCommand.ActiveProjectItem IsNot Nothing Then

                Dim nTopLine As Integer, nBottomLine As Integer

                ' TopLine and BottomLine are read before the cursor moves, because the moves below
                ' change the selection and would change these values.
                nTopLine = oSelection.TopLine
                nBottomLine = oSelection.BottomLine
                oSelection.MoveToDisplayColumn(nTopLine, 0, False)
                oSelection.StartOfLine(EnvDTE.vsStartOfLineOptions.vsStartOfLineOptionsFirstColumn, False)

                oSelection.MoveToDisplayColumn(nBottomLine, 0, True)
                oSelection.EndOfLine(True)

                ' These numbers come from the widened selection. They seed CurrentSourceLine and
                ' bound the outlined RenderProjectItem calls.
                nStartingLineNumber = oSelection.TopPoint.Line
                nEndingLineNumber = oSelection.BottomPoint.Line

                Dim sText As String = oSelection.Text
                Dim sLineNumbers As String = ""

                Dim nMinIndent As Integer = 0
                Dim bShowCreateDate As Boolean = True

                ' Tabs are expanded first, then two different sequences are both replaced with the
                ' same string, so the text split below has a single form to deal with.
                sSourceCode = FormatCommand.ExpandTabs(sText, 0, Defaults.MarkupKind.Text2) _
                                                                           .Replace(StringTable.ReadString(3822), StringTable.ReadString(3272)) _
                                                                           .Replace(StringTable.ReadString(10511), StringTable.ReadString(3272))

                ' A fresh print document is made on each call and kept in a field, because the
                ' helpers called below (printer settings, header and footer, watermark, notice)
                ' all work on _printDocument.
                _printDocument = New BelveNex.PrintPreview.S1PrintDocument(FormatCommand.Options.Fonts, False)


                ' Set the attributes of the Print Document, so that the Report will be printed, and various
                ' Colours and Notifications are retained and set.
                '

                ApplyPrinterSettings(_printDocument)

                ' The render source wraps the print document just set up. Every language branch
                ' writes its output through it and adjusts its IndentSize and
                ' ProcessingMarkupLanguage as needed.
                _renderSource = New BelveNex.PrintPreview.S1RenderSourceCode(_printDocument)

                ApplyHeaderFooter(FormatCommand.BuildFooter(), FormatCommand.BuildHeader(), 0, False, False)

                _renderSource.ProcessingMarkupLanguage = False
                ' Tracing in the renderer follows the diagnostics option.
                _renderSource.Trace = FormatCommand.Options.Diagnostics.HasEnd

                ' CurrentLanguage is shared state that drives the language branches below, except
                ' HTML, which is chosen by file type instead.
                FormatCommand.CurrentLanguage = FormatCommand.GetItemLanguage(FormatCommand.ActiveProjectItem)
                ' The first matching file type sets the indent size. If none match, IndentSize
                ' keeps whatever value the new render source starts with. Several branches below
                ' set it again.
                If FormatCommand.IsBasicFile(FormatCommand.ActiveProjectItem) Then
                    _renderSource.IndentSize = FormatCommand.Options.BasicIndentSize
                ElseIf FormatCommand.IsJavaScriptFile(FormatCommand.ActiveProjectItem) Then
                    _renderSource.IndentSize = FormatCommand.Options.JavaScriptIndentSize
                ElseIf FormatCommand.IsCppFile(FormatCommand.ActiveProjectItem) Then
                    _renderSource.IndentSize = FormatCommand.Options.CppIndentSize
                ElseIf FormatCommand.IsCssFile(FormatCommand.ActiveProjectItem) Then
                    _renderSource.IndentSize = FormatCommand.Options.CssIndentSize
                ElseIf FormatCommand.IsCSharpFile(FormatCommand.ActiveProjectItem) Then
                    _renderSource.IndentSize = FormatCommand.Options.CSharpIndentSize
                ElseIf FormatCommand.IsJSharpFile(FormatCommand.ActiveProjectItem) Then
                    _renderSource.IndentSize = FormatCommand.Options.JSharpIndentSize
                ElseIf FormatCommand.IsHtmlFile(FormatCommand.ActiveProjectItem) Then
                    _renderSource.IndentSize = FormatCommand.Options.HtmlIndentSize
                ElseIf FormatCommand.IsXamlFile(FormatCommand.ActiveProjectItem) Then
                    _renderSource.IndentSize = FormatCommand.Options.XamlIndentSize
                ElseIf FormatCommand.IsXmlFile(FormatCommand.ActiveProjectItem) Then
                    _renderSource.IndentSize = FormatCommand.Options.XmlIndentSize
                End If

                ' _outlinesByLine must be filled here, before the render loop looks up outlines in it.
                LoadOutlines(FormatCommand.ActiveProjectItem.Document, _outlinesByLine)

                ' Builds the document structure before any font style, anchor or source line is
                ' added to it.
                BuildDocument(_printDocument, _renderSource)

                ' Loads the source-code font style before any line is rendered.
                LoadFontStyle(BelveNex.PrintPreview.enFonts.SourceCode)


                ' Anchors the item under its key with an empty render object, so the printed item
                ' has a target node.
                AttachAnchorToNode(FormatCommand.ActiveProjectItem, FormatCommand.BuildItemKey(FormatCommand.ActiveProjectItem), CreateRenderObject(""))

                ' UseOutlining is a shared flag read by the branches and renderers below. It is
                ' cleared again once rendering finishes.
                FormatCommand.UseOutlining = FormatCommand.ShouldPrintItem(FormatCommand.ActiveProjectItem, _rtfParser, Logger)

                ' The text is split on carriage return only. Each piece is one line, and the array
                ' length drives both the progress bar and the code-language loop.
                Dim sLines() As String = sSourceCode.Split(ControlChars.Cr)
                Dim nMaxLines As Integer = sLines.Length
                Dim sThisLine As String
                Dim sTrimLine As String

                ' Starts the main progress bar with the line count. The code-language branch
                ' starts it again with the same values.
                Logger.StartProgress(FormatCommand.BorderSide.Main, nMaxLines, FormatCommand.ActiveProjectItem.Name)

                ' Integer.MaxValue marks "no non-empty line seen yet". For example, lines with 4,
                ' 2 and 0 leading spaces plus an empty line give a minimum of 0. Lines with only 4
                ' and 2 give 2.
                nMinIndent = Integer.MaxValue

                For s As Integer = 0 To nMaxLines - 1
                    sThisLine = sLines(s)
                    ' LTrim strips only leading spaces. Tabs were already expanded above, so the
                    ' length difference is the indent measured in spaces.
                    sTrimLine = LTrim(sThisLine)
                    ' Empty lines are skipped, so blank lines never pull the minimum down to zero.
                    If sThisLine.Length > 0 AndAlso sThisLine.Length - sTrimLine.Length < nMinIndent Then
                        nMinIndent = sThisLine.Length - sTrimLine.Length
                    End If
                Next

                ' If every line is empty the marker is still in place and the indent falls back to
                ' 0. The measured minimum is handed to _rtfParser only when outlining is on.
                If nMinIndent = Integer.MaxValue Then
                    nMinIndent = 0
                Else
                    If FormatCommand.UseOutlining = True Then
                        _rtfParser.OffsetX = nMinIndent
                    End If
                End If

                ' The markup and CSS branches walk this character array with chSource as their
                ' cursor. The code-language branch uses sLines instead.
                Dim pchSourceArray() As Char = sSourceCode.ToCharArray
                Dim nSourceLength As Integer = pchSourceArray.Length

                ' Rebuilds the cache of the item's members using the node locator before any
                ' renderer runs.
                _projectItemMembers.RebuildCache(FormatCommand.ActiveProjectItem, _nodeLocator, Logger)

                ' Starts as Nothing and is passed unchanged to every markup renderer call.
                Dim aSubNodes As List(Of Defaults.PrintItem) = Nothing

                ' The While loops below stop only when the renderer moves chSource to the array
                ' length or beyond, so RenderLine has to advance it on each call.
                Dim chSource As Integer = 0

                ' CurrentSourceLine is seeded with the first selected line's number and advanced as
                ' lines are printed. It is the document line number used as the key into
                ' _outlinesByLine. CurrentLineNumber is kept equal to it throughout.
                FormatCommand.CurrentSourceLine = nStartingLineNumber
                FormatCommand.CurrentLineNumber = FormatCommand.CurrentSourceLine

                ' HTML is chosen by the project item's file type; XAML, XML, CSS, text and code
                ' are chosen by CurrentLanguage.
                If FormatCommand.IsHtmlFile(FormatCommand.ActiveProjectItem) Then

                    ' Markup branches reset IndentSize and turn on ProcessingMarkupLanguage before
                    ' rendering.
                    _renderSource.IndentSize = FormatCommand.Options.HtmlIndentSize
                    _renderSource.ProcessingMarkupLanguage = True

                    If FormatCommand.UseOutlining = True Then

                        ' With outlining on, the whole-item renderer works from the project item
                        ' itself and is limited to the selected start and end lines, so
                        ' pchSourceArray is not read here.
                        _renderBasic.RenderProjectItem( _
                                        FormatCommand.ActiveProjectItem, _
                                        chSource, _
                                        sLineNumbers, oConnectionMode, True, aSubNodes, _
                                        Defaults.MarkupKind.Html, _
                                        FormatCommand.Options.CollapseSettings.CollapseEnabled,
                               _rtfParser, _
                               nStartingLineNumber, nEndingLineNumber)

                        ' Called after each outlined markup render, once the renderer has finished
                        ' with the outlines.
                        UpdateClosedOutline()

                    Else
                        ' Without outlining, RenderLine is called repeatedly on the character
                        ' array until the cursor reaches its end.
                        While chSource < pchSourceArray.Length

                            _renderBasic.RenderLine( _
                                pchSourceArray, _
                                chSource, _
                                sLineNumbers, oConnectionMode, True, aSubNodes, _
                                Defaults.MarkupKind.Html, _
                                FormatCommand.Options.CollapseSettings.CollapseEnabled)


                        End While


                    End If

                ElseIf FormatCommand.CurrentLanguage = FormatCommand.LanguageKind.XAML Then

                    ' The XAML branch mirrors the HTML one: markup mode on, then either outlined
                    ' whole-item rendering or a character loop.
                    _renderSource.IndentSize = FormatCommand.Options.XamlIndentSize
                    _renderSource.ProcessingMarkupLanguage = True

                    If FormatCommand.UseOutlining = True Then

                        _renderBasic.RenderProjectItem(FormatCommand.ActiveProjectItem, _
                               chSource, _
                               sLineNumbers, oConnectionMode, True, aSubNodes, _
                               Defaults.MarkupKind.Xaml, _
                               FormatCommand.Options.CollapseSettings.CollapseEnabled,
                               _rtfParser, _
                               nStartingLineNumber, nEndingLineNumber)

                        ' Same follow-up step as in the HTML branch after outlined rendering.
                        UpdateClosedOutline()

                    Else

                        ' The loop ends only when RenderLine has moved chSource past the last
                        ' character.
                        While chSource < pchSourceArray.Length

                            _renderBasic.RenderLine( _
                                pchSourceArray, _
                                chSource, _
                                sLineNumbers, oConnectionMode, True, aSubNodes, _
                                Defaults.MarkupKind.Xml, _
                                FormatCommand.Options.CollapseSettings.CollapseEnabled)


                        End While

                    End If

                ElseIf FormatCommand.CurrentLanguage = FormatCommand.LanguageKind.XML Then

                    ' The XML branch sets the XML indent size and markup mode before rendering.
                    _renderSource.IndentSize = FormatCommand.Options.XmlIndentSize
                    _renderSource.ProcessingMarkupLanguage = True

                    If FormatCommand.UseOutlining = True Then

                        ' Outlined XML rendering is limited to the selected line range, as in the
                        ' other markup branches.
                        _renderBasic.RenderProjectItem(FormatCommand.ActiveProjectItem, _
                                                                                        chSource, _
                                                                                        sLineNumbers, _
                                                                                        oConnectionMode, _
                                                                                        True, _
                                                                                        aSubNodes, _
                                                                                        Defaults.MarkupKind.Xml, _
                                                                                        FormatCommand.Options.CollapseSettings.CollapseEnabled, _
                                                                                        _rtfParser, _
                                                                                        nStartingLineNumber, _
                                                                                        nEndingLineNumber)

                        ' Runs after the outlined render, as in the HTML and XAML branches.
                        UpdateClosedOutline()

                    Else

                        ' The character loop again depends on RenderLine moving chSource forward.
                        While chSource < pchSourceArray.Length

                            _renderBasic.RenderLine(pchSourceArray, _
                                                                                                chSource, _
                                                                                                sLineNumbers, _
                                                                                                oConnectionMode, _
                                                                                                True, _
                                                                                                aSubNodes, _
                                                                                                Defaults.MarkupKind.Xml, _
                                                                                                FormatCommand.Options.CollapseSettings.CollapseEnabled)

                        End While

                    End If

                ElseIf FormatCommand.CurrentLanguage = FormatCommand.LanguageKind.CSS Then

                    ' CSS does not turn on ProcessingMarkupLanguage, so it keeps the False value
                    ' set earlier.
                    _renderSource.IndentSize = FormatCommand.Options.CssIndentSize

                    ' The outlined CSS path renders from the project item with the selected line
                    ' bounds, and no UpdateClosedOutline call follows it.
                    If FormatCommand.UseOutlining = True Then

                        _cssRenderer.RenderProjectItem(FormatCommand.ActiveProjectItem, _
                                                                                        FormatCommand.Options.CollapseSettings.CollapseEnabled, _
                                                                                        _rtfParser, _
                                                                                        nStartingLineNumber, _
                                                                                        nEndingLineNumber)
                    Else

                        ' Starts as Nothing, and the same variable is passed to every RenderTokens
                        ' call in the loop below.
                        Dim aCSSNodes As List(Of IniScanner.Token) = Nothing

                        Dim bIn As Boolean = True

                        ' chSource is both the For counter and an argument to RenderTokens, so any
                        ' move the renderer makes to it is added to the loop's own step of one.
                        For chSource = 0 To pchSourceArray.Length - 1

                            _cssRenderer.RenderTokens( _
                                pchSourceArray, _
                                chSource, _
                                aCSSNodes, _
                                FormatCommand.Options.CollapseSettings.CollapseEnabled)
                        Next

                    End If


                ElseIf FormatCommand.CurrentLanguage = FormatCommand.LanguageKind.TEXT Then

                    ' Plain text is written line by line with no collapsing. CurrentSourceLine still
                    ' advances once per line so numbering stays aligned.
                    For nTextIndex As Integer = 0 To sLines.Length - 1
                        ' Each line goes to the text builder as it is, without the per-line tab
                        ' expansion and character replacement that the code-language branch
                        ' applies.
                        _textBuilder.RenderPage(sLines(nTextIndex), False, _rtfParser)
                        FormatCommand.CurrentSourceLine += 1
                    Next

                Else

                    ' Code languages are rendered one line at a time, so that collapsed outlines
                    ' can skip a line range.
                    Logger.StartProgress(FormatCommand.BorderSide.Main, nMaxLines, FormatCommand.ActiveProjectItem.Name)

                    ' A manual index is used instead of For because a collapsed outline moves s
                    ' forward by more than one.
                    Dim s As Integer = 0
                    While s <= nMaxLines - 1

                        ' Updates the detail progress once every ten lines, at s = 0, 10, 20 and
                        ' so on.
                        If s Mod 10 = 0 Then
                            Logger.UpdateProgress(FormatCommand.BorderSide.Detail, 0, String.Format(StringTable.ReadString(10514), s, nMaxLines))
                        End If

                        ' sSourceCode now holds just the current line. The full text is no longer
                        ' needed here, because this branch reads only sLines.
                        sSourceCode = FormatCommand.ExpandTabs(sLines(s), 0, Defaults.MarkupKind.Text2) & StringTable.ReadString(3272)

                        ' Special characters are replaced before the line reaches any renderer.
                        sSourceCode = ReplaceSpecialCharacters(sSourceCode)

                        ' Each language branch sets its indent size again on every line, then
                        ' calls its own renderer with the shared bError,
                        ' bInitialisedPrintSourceCode, _sortOrder and _rtfParser.
                        If FormatCommand.CurrentLanguage = FormatCommand.LanguageKind.BASIC Then

                            _renderSource.IndentSize = FormatCommand.Options.BasicIndentSize

                            ' The Basic renderer is not given the line number. The other code
                            ' renderers below receive CurrentSourceLine.
                            _basicRenderer.RenderLine(sSourceCode, _
                                                                                        EnvDTE.vsCMElement.vsCMElementOther, _
                                                                                        "", _
                                                                                        False, _
                                                                                        bShowCreateDate, _
                                                                                        False, False, _
                                                                                        False, False, _
                                                                                        _sortOrder, _
                                                                                        FormatCommand.Options.CollapseSettings.CollapseEnabled, _
                                                                                        _rtfParser)

                        ElseIf FormatCommand.CurrentLanguage = FormatCommand.LanguageKind.CSHARP Then

                            _renderSource.IndentSize = FormatCommand.Options.CSharpIndentSize

                            ' CurrentSourceLine tells the renderer which document line it is
                            ' emitting, matching the key used for the outline lookup below.
                            _basicSourceRenderer.RenderLine(Defaults.MarkupKind.CSharp, _
                                                                    FormatCommand.CurrentSourceLine, _
                                                                                        sSourceCode, _
                                                                                        EnvDTE.vsCMElement.vsCMElementOther, _
                                                                                        "", _
                                                                                        bError, _
                                                                                        bInitialisedPrintSourceCode, _
                                                                                         False, _
                                                                                                False, _
                                                                                                bShowCreateDate, _
                                                                                                _sortOrder,
  FormatCommand.Options.CollapseSettings.CollapseEnabled, _
               _rtfParser)
                        ElseIf FormatCommand.CurrentLanguage = FormatCommand.LanguageKind.JSHARP Then

                            _renderSource.IndentSize = FormatCommand.Options.JSharpIndentSize

                            ' Same call shape as the C# branch, with the J# markup kind and indent
                            ' size.
                            _basicSourceRenderer.RenderLine(Defaults.MarkupKind.JSharp, _
                                                                    FormatCommand.CurrentSourceLine, _
                                                                                    sSourceCode, _
                                                                                        EnvDTE.vsCMElement.vsCMElementOther, _
                                                                                        "", _
                                                                                        bError, _
                                                                                        bInitialisedPrintSourceCode, _
                                                                                        False, _
                                                                                                        False, _
                                                                                                bShowCreateDate, _
                                                                                                _sortOrder, FormatCommand.Options.CollapseSettings.CollapseEnabled, _
               _rtfParser)

                        ElseIf FormatCommand.CurrentLanguage = FormatCommand.LanguageKind.CPP Then

                            _renderSource.IndentSize = FormatCommand.Options.CppIndentSize

                            ' C++ lines go through the preview renderer's EmitLine, with the same
                            ' argument order as the other code renderers.
                            _previewRenderer.EmitLine(Defaults.MarkupKind.Cpp, _
                                                                 FormatCommand.CurrentSourceLine, _
                                                                                        sSourceCode, _
                                                                                        EnvDTE.vsCMElement.vsCMElementOther, _
                             "", _
                             bError, _
                             bInitialisedPrintSourceCode, _
                                                                                         False, _
                                                                                                False, _
                                                                                                bShowCreateDate, _
                                                                                                _sortOrder, _
                                                                                                FormatCommand.Options.CollapseSettings.CollapseEnabled, _
               _rtfParser)
                        ElseIf FormatCommand.CurrentLanguage = FormatCommand.LanguageKind.JAVASCRIPT Then

                            _renderSource.IndentSize = FormatCommand.Options.JavaScriptIndentSize

                            ' JavaScript lines go through the source-code renderer's EmitLine.
                            _sourceCodeRenderer.EmitLine(Defaults.MarkupKind.Opening, _
                                                                 FormatCommand.CurrentSourceLine, _
                                                                                        sSourceCode, _
                                                                                        EnvDTE.vsCMElement.vsCMElementOther, _
                                                                                        "", _
                                                                                        bError, _
                                                                                        bInitialisedPrintSourceCode, _
                                                                                        False, _
                                                                                                False, _
                                                                                                bShowCreateDate, _
                                                                                                _sortOrder, FormatCommand.Options.CollapseSettings.CollapseEnabled, _
               _rtfParser)

                        Else
                            'Just write out the text.
                            _textBuilder.RenderPage(sSourceCode, False, _rtfParser)
                        End If

                        ' The outline is looked up by document line number, not by the index s.
                        ' _outline is Nothing when no outline map is loaded or no outline starts
                        ' on this line.
                        If _outlinesByLine Is Nothing Then
                            _outline = Nothing
                        Else
                            If _outlinesByLine.ContainsKey(FormatCommand.CurrentSourceLine) Then
                                _outline = DirectCast(_outlinesByLine(FormatCommand.CurrentSourceLine), BelveNex.Outlines.Outline)
                            Else
                                _outline = Nothing
                            End If
                        End If

                        ' And evaluates both sides. The skip below reads _outline, so
                        ' IsOutlineCollapsed must return False whenever _outline is Nothing. When
                        ' HeadersOnly is set, collapsed outlines are still printed line by line.
                        If IsOutlineCollapsed() And Not FormatCommand.Options.CollapseSettings.HeadersOnly Then
                            s = s + (_outline.EndLine - _outline.StartLine) + 1
                            FormatCommand.CurrentSourceLine = _outline.EndLine + 1
                            FormatCommand.CurrentLineNumber = FormatCommand.CurrentSourceLine
                        Else
                            ' Normal step: one line of the array and one document line, keeping
                            ' CurrentLineNumber equal to CurrentSourceLine.
                            s += 1
                            FormatCommand.CurrentSourceLine += 1
                            FormatCommand.CurrentLineNumber = FormatCommand.CurrentSourceLine
                        End If

                    End While

                End If

                ' Clears the shared outlining flag, so later printing does not inherit it.
                FormatCommand.UseOutlining = False

                ' Line finalisation runs after all branches have rendered, and before the
                ' watermark and notice are added.
                _renderSource.FinaliseSourceCodeLines()

                AddWatermark(_printDocument)

                AddReservedNotice(_printDocument)

                ' The finished document is added to the multi-document collection. This method
                ' does not show or print it.
                _multiDocument.AddDocument(_printDocument, False)

                ' Hides the progress bars once the document has been added.
                Logger.HideProgressBars(FormatCommand.BorderSide.Main)

            End If


        Catch ex As Exception

            ' Exceptions are logged and not rethrown, so the caller receives the function's
            ' current value.
            FormatCommand.LogError(ex, sProcedureName)

        Finally
            ' Always runs, closing the action opened by BeginAction.
            FormatCommand.Logger.Reset()

        End Try

    End Function

End Class
End Namespace
