' Turns lines of Basic source into a C1 print preview, one RenderLine call per editor line.
' RenderLine first decides whether to hold the line back. When a held group is complete,
' AddToS1SourceCode or AddToS1SourceCodePreColon feeds each held line back into RenderLine with
' buffering switched off, setting FormatCommand.CurrentSourceLine to that line's ID for the
' duration. A rendered line goes through the sort-order break, the outline lookup, parsing into
' items, connection analysis that moves mS1RenderSourceCode.CurrentIndentLevel, and the line
' number. It is then drawn either from the editor's colour runs or item by item with a font per
' item kind. Option Compare Text makes the string = and <> comparisons in this file
' case-insensitive.
Option Compare Text
Imports BelveNex.Outlines
Imports BelveNex.PrintPreview
Imports C1.C1Preview
Imports EnvDTE

Namespace App
''' <summary>
''' Renders one editor line at a time into the preview document through the inherited
''' OutlineRenderer. Two kinds of line group are held back and replayed later as a block: lines
''' matching the 10782 test, and directive lines with the line that follows them.
''' A 10782 line that follows a directive run replays the run first and does not join it.
''' </summary>
Friend Class BasicRenderer
    Inherits OutlineRenderer
    Implements IDisposable
    Private Const pstrModuleName As String = "clsRenderBasic"

    Private mfrmProgress As ProgressForm
    ''' <summary>
    ''' Each entry is one held line stored as four fields joined by the entry 3272 string: source
    ''' line ID, element kind, the markup kind (always written as 0) and the tab-expanded text.
    ''' </summary>
    Private mcolPostStyleConversionLines As ArrayList
    ''' <summary>
    ''' Each entry is a held directive line or the line that closed the run, stored as the source
    ''' line ID and the tab-expanded text joined by the entry 3272 string.
    ''' </summary>
    Private mcolPreColonLines As ArrayList
    ''' <summary>
    ''' True while a 10782 group is open. While it is set, a blank line joins the group instead of
    ''' flushing it.
    ''' </summary>
    Private mblnAddFromPostStyleConversion As Boolean
    ''' <summary>
    ''' True while a directive run is waiting for the line that ends it.
    ''' </summary>
    Private mblnAddFromPreColon As Boolean
    ''' <summary>
    ''' The same SortedList object the caller passed in. The HierarchyLevels setter refills it in
    ''' place, and ParseConnection reads it for every line.
    ''' </summary>
    Private mscolHierarchyLevels As SortedList
    Private mintIndentLevel As Integer
    ''' <summary>
    ''' The outline entry for the line being rendered, or Nothing. It is looked up again on every
    ''' rendered line.
    ''' </summary>
    Private mOutline As Outline
    Private mstlCurrentStyle As C1.C1Preview.Style
    Private mIndexBuilder As IndexBuilder
    Private mS1RenderSourceCode As S1RenderSourceCode
    Private mCodeParser As BasicCodeParser
    ''' <summary>
    ''' Keyed by FormatCommand.CurrentSourceLine, the line being rendered. The replay methods set
    ''' CurrentSourceLine to a buffered line's ID so this lookup finds that line's outline.
    ''' </summary>
    Private mcolLineOutlines As SortedList
    ''' <summary>
    ''' Replaced by a new node for each rendered line. The Operator case compares its Title.
    ''' </summary>
    Private mrecCurrentCID As FormatCommand.PrintNode
    Private mConnectionAnalyser As ConnectionAnalyser

    Private mblnDisposed As Boolean

    ''' <summary>
    ''' Keeps references to the caller's preview source, hierarchy list, index builder and outline
    ''' list, so changes made through those objects are seen here. Creates its own parser and
    ''' connection analyser, which ReleaseResources disposes.
    ''' </summary>
    Friend Sub New(ByVal frmProgress As ProgressForm,
                   ByRef rcrpS1Source As S1RenderSourceCode,
                   ByRef scolHierarchyLevels As SortedList,
                   ByRef objIndexBuilder As IndexBuilder,
                   ByRef scolLineOutlines As SortedList)

        ' The base renderer gets the same outline list that is stored in mcolLineOutlines, so both
        ' look up outlines in one SortedList.
        MyBase.New(rcrpS1Source, frmProgress, scolLineOutlines)

        'Set form variables to values received from calling method
        mcolPostStyleConversionLines = New ArrayList
        mcolPreColonLines = New ArrayList
        mfrmProgress = frmProgress
        mS1RenderSourceCode = rcrpS1Source
        mscolHierarchyLevels = scolHierarchyLevels
        mIndexBuilder = objIndexBuilder
        mcolLineOutlines = scolLineOutlines
        mblnAddFromPreColon = False
        mblnAddFromPostStyleConversion = False
        mCodeParser = New BasicCodeParser
        mConnectionAnalyser = New ConnectionAnalyser
    End Sub
    ''' <summary>
    ''' Replays the lines held for a 10782 group through RenderLine, with blnSkipBuffering True so
    ''' they cannot be held again. Each replayed line gets a line number and blnIsFirstLine False.
    ''' The held list and the caller's eSortOrder are reset afterwards.
    ''' </summary>
    Private Sub AddToS1SourceCode(ByVal blnTesting As Boolean,
                                  ByRef colAggregations As ArrayList,
                                  ByRef eSortOrder As FormatCommand.SortOrder,
                                  ByVal blnCollapseEnabled As Boolean,
                                  ByVal objParser As CodeWindowRtfParser)
        Dim strErrorText As String = ""
        Dim blnWriteBanner As Boolean
        Dim intSavedLineID As Integer
        Dim intTempLineID As Integer
        Dim blnDeleteLastLine As Boolean
        Dim eMarkupKind As Defaults.MarkupKind
        Dim enumElementType As vsCMElement
        Dim blnUseBanner As Boolean
        Dim strBannerText As String
        Dim arrAggregations() As String

        Try
            FormatCommand.Logger.BeginAction(StringTable.ReadString(72553), StringTable.ReadString(72582), "")

            blnWriteBanner = True
            blnUseBanner = False
            blnDeleteLastLine = False
            strBannerText = ""
            ' CurrentSourceLine is overwritten for each replayed line and put back after the loop,
            ' so the line that triggered the flush is rendered under its own ID.
            intSavedLineID = FormatCommand.CurrentSourceLine

            ' Lines are drawn only when collapsing is enabled. Otherwise the loop is skipped and
            ' the buffer is still cleared below.
            If blnCollapseEnabled Then

                If colAggregations.Count > 0 Then

                    For cnt = 0 To colAggregations.Count - 1

                        ' A record such as 42, 1, 0, then the text, splits into ID 42, element
                        ' kind 1, markup kind 0 and the text. If the text itself contains the
                        ' separator, only its first piece is kept as field 3.
                        arrAggregations = Split(colAggregations(cnt).ToString, StringTable.ReadString(3272))
                        ' A field that is not numeric makes CInt throw. The exception is logged,
                        ' the buffer is not cleared, and CurrentSourceLine keeps the replayed ID.
                        enumElementType = CType(CInt(arrAggregations(1)), vsCMElement)
                        eMarkupKind = CType(CInt(arrAggregations(2)), Defaults.MarkupKind)
                        ' The separator is appended again to the replayed text.
                        strBannerText = arrAggregations(3) & StringTable.ReadString(3272)
                        intTempLineID = CInt(arrAggregations(0))

                        ' CurrentSourceLine is the key RenderLine uses for the outline and
                        ' editor-colour lookups, so it must hold the buffered line's own ID.
                        FormatCommand.CurrentSourceLine = intTempLineID
                        FormatCommand.CurrentLineNumber = intTempLineID

                        ' Only records whose markup field converts to MarkupKind.Code are drawn.
                        ' Any other kind is dropped when the buffer is cleared.
                        Select Case eMarkupKind
                            Case Defaults.MarkupKind.Code
                                RenderLine(strBannerText, enumElementType, strBannerText, blnDeleteLastLine, blnTesting, blnUseBanner, blnWriteBanner, False, False, eSortOrder, blnCollapseEnabled, objParser)
                        End Select
                    Next

                    FormatCommand.CurrentSourceLine = intSavedLineID
                    FormatCommand.CurrentLineNumber = intSavedLineID

                End If

            End If

            ' Each drawn line already resets eSortOrder through the ByRef argument. This also
            ' resets it when no record was drawn, so the pending divider or page break does not
            ' fire on the line that caused the flush.
            If colAggregations.Count > 0 Then
                eSortOrder = FormatCommand.SortOrder.None2
            End If

            ' The buffer is cleared even when blnCollapseEnabled is False, so lines
            ' buffered in that case are dropped.
            colAggregations.Clear()

        Catch ex As Exception
            FormatCommand.LogError(ex, strErrorText)
        End Try

    End Sub
    ''' <summary>
    ''' Replays a directive run together with the line that ended it. It first builds one combined
    ''' banner from all the lines, then draws each line with that banner as the full text used for
    ''' connection analysis.
    ''' </summary>
    Private Sub AddToS1SourceCodePreColon(ByRef colPreColonLines As ArrayList,
                                          ByRef eSortOrder As FormatCommand.SortOrder,
                                          ByVal blnCollapseEnabled As Boolean,
                                          ByVal objParser As CodeWindowRtfParser)

        Dim intCIDLevel As Integer
        Dim enumElementType As vsCMElement
        Dim strErrorText As String = ""
        Dim intSavedLineID As Integer
        Dim strPrintText As String
        Dim arrAggregations() As String
        Dim strBanner As String
        Dim intIndentLevel As Integer
        Dim strBannerText As String

        Try
            FormatCommand.Logger.BeginAction(StringTable.ReadString(72553), StringTable.ReadString(72617), "")

            strPrintText = ""
            strBannerText = ""
            intIndentLevel = -1
            strBanner = ""
            intSavedLineID = FormatCommand.CurrentSourceLine

            If colPreColonLines.Count > 0 Then

                ' The field list is read here. Every caller in this file passes that same list as
                ' colPreColonLines.
                For cnt = 0 To colPreColonLines.Count - 1

                    arrAggregations = Split(mcolPreColonLines(cnt).ToString, StringTable.ReadString(3272))
                    strBanner = arrAggregations(1)
                    ' If the last occurrence of the entry 8464 string starts at index 5,
                    ' Substring(1, 5) keeps characters 1 through 5. This drops the first character
                    ' and cuts the text after the first character of that occurrence. A match at
                    ' index 0, or none (-1), leaves the text whole.
                    intIndentLevel = strBanner.LastIndexOf(StringTable.ReadString(8464))
                    If intIndentLevel > 0 Then
                        strBanner = strBanner.Substring(1, intIndentLevel)
                    End If
                    If cnt = 0 Then
                        strBannerText = strBanner
                    Else
                        ' Pieces after the first are joined with the entry 465 string between
                        ' them.
                        strBannerText = strBannerText & StringTable.ReadString(465) & strBanner
                    End If
                Next

                ' Any separator strings left inside the joined pieces are removed from the banner.
                strBannerText = strBannerText.Replace(StringTable.ReadString(3272), "")

                For cnt = 0 To colPreColonLines.Count - 1

                    arrAggregations = Split(mcolPreColonLines(cnt).ToString, StringTable.ReadString(3272))
                    FormatCommand.CurrentSourceLine = CInt(arrAggregations(0))
                    FormatCommand.CurrentLineNumber = FormatCommand.CurrentSourceLine
                    strPrintText = arrAggregations(1) & StringTable.ReadString(3272)

                    ' enumElementType and intCIDLevel are not assigned in this method. Each line
                    ' is therefore passed the default element kind and True for blnIsFirstLine.
                    ' blnTesting is True, buffering is skipped, and the line keeps its line
                    ' number.
                    RenderLine(strPrintText, enumElementType, strBannerText, False, True, False, True, True, intCIDLevel = 0, eSortOrder, blnCollapseEnabled, objParser)

                Next

            End If

            ' Only CurrentSourceLine is restored here. CurrentLineNumber keeps the ID of the last replayed
            ' line.
            colPreColonLines.Clear()
            FormatCommand.CurrentSourceLine = intSavedLineID

        Catch ex As Exception
            FormatCommand.LogError(ex, strErrorText)
        End Try

    End Sub
    ''' <summary>
    ''' Copies entries into the existing list rather than replacing it, so the reference given to
    ''' the constructor stays current. Clearing first means keys from the previous set cannot clash
    ''' with SortedList.Add.
    ''' </summary>
    Friend WriteOnly Property HierarchyLevels() As SortedList
        Set(ByVal scolHierarchyLevels As SortedList)
            Dim intCnt As Integer

            mscolHierarchyLevels.Clear()

            'Populate the Hierarchy Line array from the Line array received from the calling method
            For intCnt = 0 To scolHierarchyLevels.Count - 1
                mscolHierarchyLevels.Add(scolHierarchyLevels.GetKey(intCnt), scolHierarchyLevels.GetByIndex(intCnt))
            Next intCnt

        End Set
    End Property
    ''' <summary>
    ''' The caller passes trimmed, tab-expanded text. A True result starts or extends a held
    ''' directive run in RenderLine.
    ''' </summary>
    Friend Function IsDirectiveLine(ByVal strText As String) As Boolean
        Return mCodeParser.IsKeyword(strText)
    End Function
    ''' <summary>
    ''' Draws one source line, or holds it back for later. Replayed lines come in with
    ''' blnSkipBuffering True. blnEndParentheses is recomputed from strText, so the value passed in
    ''' is ignored. blnIsExpanded is ByRef and goes to the parser and connection analyser.
    ''' eSortOrder is ByRef and is set to None2 once its break has been applied.
    ''' </summary>
    Friend Sub RenderLine(ByVal strText As String,
                          ByVal eElementKind As vsCMElement,
                          ByVal strFullText As String,
                          ByRef blnIsExpanded As Boolean,
                          ByVal blnTesting As Boolean,
                          ByVal blnNoLineNumber As Boolean,
                          ByVal blnSkipBuffering As Boolean,
                          ByVal blnEndParentheses As Boolean,
                          ByVal blnIsFirstLine As Boolean,
                          ByRef eSortOrder As FormatCommand.SortOrder,
                          ByVal blnCollapseEnabled As Boolean,
                          ByVal objParser As CodeWindowRtfParser)

        Dim blnBold As Boolean
        Dim enumAlign As C1.C1Preview.FlowAlignEnum
        Dim strErrorText As String = ""
        Dim blnConnectionChecked As Boolean
        Dim strBannerText As String
        Dim intCnt As Integer
        Dim objRenderOptions As RenderOptions
        Dim rcrdRenderObject As C1.C1Preview.RenderObject
        Dim arrWords() As String
        Dim strLine As String
        Dim strCompactLine As String
        Dim strTest As String
        Dim recItem As FormatCommand.PrintNode
        Dim intItemIndex As Integer
        Dim colItems As ArrayList
        Dim Chars As Char()
        Dim intCharLoopStart As Integer
        Dim colCopy As ArrayList
        Dim strBackground As String
        Dim strLineText As String
        Dim strForeground As String
        Dim intIndentLen As Integer
        Dim intLineIndex As Integer
        Dim objFontStyle As clsFontItem
        Dim arrCharAgg As ArrayList
        Dim strIndent As String
        Dim strImageText As String
        Dim strImagePath As String

        Try
            FormatCommand.Logger.BeginAction(StringTable.ReadString(72553), StringTable.ReadString(3836), "")

            strBannerText = ""
            objRenderOptions = Nothing
            rcrdRenderObject = Nothing
            strLine = "" 'Instantiate a new line
            strTest = ""
            colItems = New ArrayList

            ProcessMessages()
            ' The connection type is reset before the preview check, so an early exit still leaves
            ' None.
            mS1RenderSourceCode.CurrentLineConnectionType = BasPrintPreviewMain.LineConnectionType.None

            ' A cancelled line is neither held nor drawn.
            If FormatCommand.CancelRequested Then
                Exit Sub
            End If

            ' Tabs are expanded before anything is held, so buffered and replayed text is already
            ' expanded.
            strLine = FormatCommand.ExpandTabs(strText, FormatCommand.Options.TabSize, Defaults.MarkupKind.Text2)
            blnEndParentheses = strText.EndsWith(StringTable.ReadString(72682))

            If Not blnSkipBuffering Then

                strTest = strLine.Trim

                ' And binds tighter than Or. The test reads as "starts with the 10782 entry, or is
                ' blank while a 10782 group is open". A blank line inside a group therefore stays
                ' in the group.
                If strTest.StartsWith(StringTable.ReadString(10782)) Or mblnAddFromPostStyleConversion And strTest = "" Then

                    ' A directive run still open is replayed before this group starts, so the run
                    ' prints ahead of the lines that follow it.
                    If mblnAddFromPreColon Then
                        mblnAddFromPreColon = False
                        Call AddToS1SourceCodePreColon(mcolPreColonLines, eSortOrder, blnCollapseEnabled, objParser)
                    End If

                    ' The markup field is written as 0. AddToS1SourceCode draws the record only if
                    ' 0 converts to MarkupKind.Code.
                    Call mcolPostStyleConversionLines.Add(FormatCommand.CurrentSourceLine & StringTable.ReadString(3272) & eElementKind & StringTable.ReadString(3272) & CStr(0) & StringTable.ReadString(3272) & strLine)
                    mblnAddFromPostStyleConversion = True

                    ' The line is drawn later, when the group is flushed.
                    Exit Sub

                End If

                If Not blnSkipBuffering Then
                    ' Any other line closes the 10782 group first, so the group prints before this
                    ' line. An empty buffer draws nothing.
                    Call AddToS1SourceCode(blnTesting, mcolPostStyleConversionLines, eSortOrder, blnCollapseEnabled, objParser)
                End If
                mblnAddFromPostStyleConversion = False

                ' Consecutive directive lines all pile up in the run. Nothing is drawn until a
                ' non-directive line arrives.
                If IsDirectiveLine(strTest) Then
                    Call mcolPreColonLines.Add(FormatCommand.CurrentSourceLine & StringTable.ReadString(3272) & strLine)
                    mblnAddFromPreColon = True
                    Exit Sub
                End If

                ' The line that ends a directive run is added to the run, and the whole run is
                ' replayed. The exit stops this line from being drawn a second time, since the
                ' replay already drew it.
                If mblnAddFromPreColon Then
                    Call mcolPreColonLines.Add(FormatCommand.CurrentSourceLine & StringTable.ReadString(3272) & strLine)
                    mblnAddFromPreColon = False
                    Call AddToS1SourceCodePreColon(mcolPreColonLines, eSortOrder, blnCollapseEnabled, objParser)
                    mblnAddFromPreColon = False

                    Exit Sub
                End If

            End If

            ' The sort-order entry's Alignment 2 draws an outline divider and 3 starts a new page.
            ' eSortOrder is reset just below, so only the first line rendered after a change
            ' triggers either.
            Select Case CInt(FormatCommand.Options.Entries(CInt(eSortOrder)).Alignment)
                Case 2
                    DrawOutlineDivider(eSortOrder, mintIndentLevel, mOutline)
                Case 3
                    With mS1RenderSourceCode
                        BeginNewPage()
                    End With
            End Select

            eSortOrder = FormatCommand.SortOrder.None2
            blnConnectionChecked = False

            ' With no outline list, or no entry for this ID, mOutline is Nothing. The
            ' ShouldHideOutline checks below are made with that value.
            If mcolLineOutlines Is Nothing Then
                mOutline = Nothing
            ElseIf mcolLineOutlines.ContainsKey(FormatCommand.CurrentSourceLine) Then
                mOutline = CType(mcolLineOutlines(FormatCommand.CurrentSourceLine), Outline)
            Else
                mOutline = Nothing
            End If

            ' And does not short-circuit, so ShouldHideOutline is always called. A hidden outline
            ' is shown only as its banner unless the options print collapsed outlines.
            If ShouldHideOutline(mOutline) And Not FormatCommand.Options.CollapseSettings.PrintCollapsed Then
                strBannerText = mOutline.BannerText

                ' A banner equal to the 72689 entry is swapped for the 72696 entry. That entry is
                ' also appended to the line, which is then parsed as usual.
                If strBannerText.Equals(StringTable.ReadString(72689)) Then
                    strBannerText = StringTable.ReadString(72696)
                    strLine &= StringTable.ReadString(72696)
                    Chars = strLine.ToCharArray
                    intCharLoopStart = 0
                    Call mCodeParser.ParseItems(Chars, intCharLoopStart, colItems, blnIsExpanded, eElementKind, blnTesting, mOutline, mS1RenderSourceCode.CurrentIndentLevel, mS1RenderSourceCode.IndentSize)

                Else

                    ' Any other banner takes the place of the line as two items: an Assignment
                    ' carrying the banner text, drawn in font 4, and an EndBlock that ends the
                    ' line in the item path.
                    strLine = strBannerText
                    recItem = New FormatCommand.PrintNode
                    recItem.Title = strLine
                    recItem.ItemKind = FormatCommand.ItemKind.Assignment
                    recItem.IsExpanded = False
                    recItem.IsEnabled = False
                    colItems.Add(recItem)
                    recItem = New FormatCommand.PrintNode
                    recItem.Title = ""
                    recItem.ItemKind = FormatCommand.ItemKind.EndBlock
                    recItem.IsExpanded = False
                    recItem.IsEnabled = False
                    colItems.Add(recItem)
                    colItems.TrimToSize()

                End If

            Else
                intCharLoopStart = 0
                Chars = strLine.ToCharArray
                Call mCodeParser.ParseItems(Chars, intCharLoopStart, colItems, blnIsExpanded, eElementKind, blnTesting, mOutline, mS1RenderSourceCode.CurrentIndentLevel, mS1RenderSourceCode.IndentSize)
            End If

            ' With collapsing disabled, leading EndOfItems entries are skipped. If the first other
            ' item is EndOfInput, the line is dropped without a number. For example, items
            ' EndOfItems, EndOfItems, EndOfInput draw nothing.
            If Not FormatCommand.Options.CollapseSettings.Enabled Then
                intItemIndex = -1
                Do While True
                    recItem = FetchNextItem(colItems, intItemIndex)
                    If Not (recItem.ItemKind = FormatCommand.ItemKind.EndOfItems) Then
                        If recItem.ItemKind = FormatCommand.ItemKind.EndOfInput Then
                            Exit Sub
                        End If
                        Exit Do
                    End If
                Loop
            End If

            If mConnectionAnalyser IsNot Nothing Then
                If Not blnConnectionChecked Then
                    ' Connection analysis runs only for lines whose outline is not hidden.
                    If Not ShouldHideOutline(mOutline) Then
                        blnConnectionChecked = True
                        mS1RenderSourceCode.CurrentLineConnectionType = BasPrintPreviewMain.LineConnectionType.None

                        If blnEndParentheses Then
                            ' Works on a shallow copy, so whatever SkipWhitespace does to the list
                            ' does not reach colItems.
                            colCopy = CType(colItems.Clone, ArrayList)
                            ConnectionAnalyser.SkipWhitespace(colCopy)

                            ' When the line ends with the 72682 entry and its first non-whitespace
                            ' item matches the 304 entry (ignoring case), the full text is also
                            ' parsed into colItems before analysis.
                            If colCopy.Count > 0 AndAlso CType(colCopy(0), FormatCommand.PrintNode).Title.Equals(StringTable.ReadString(304), StringComparison.CurrentCultureIgnoreCase) Then
                                Chars = strFullText.ToCharArray
                                intCharLoopStart = 0
                                Call mCodeParser.ParseItems(Chars, intCharLoopStart, colItems, blnIsExpanded, eElementKind, blnTesting, mOutline, mS1RenderSourceCode.CurrentIndentLevel, mS1RenderSourceCode.IndentSize)
                            End If
                        End If

                        ' A Nothing result leaves the indent unchanged and the connection type at
                        ' None.
                        objRenderOptions = mConnectionAnalyser.ParseConnection(mscolHierarchyLevels, FormatCommand.CurrentSourceLine, strFullText, colItems, blnIsExpanded, blnEndParentheses, blnIsFirstLine)

                        If objRenderOptions IsNot Nothing Then
                            ' IndentBefore shifts the indent before this line is drawn. IndentAfter,
                            ' applied after WriteHeaderLine, shifts it for the lines that follow.
                            mS1RenderSourceCode.CurrentIndentLevel = mS1RenderSourceCode.CurrentIndentLevel + objRenderOptions.IndentBefore
                            ' The checks run in order, so OpensBlock wins over ClosesAndOpensBlock,
                            ' and ClosesAndOpensBlock wins over ClosesBlock. With none set, the type
                            ' stays None.
                            If objRenderOptions.OpensBlock Then
                                mS1RenderSourceCode.CurrentLineConnectionType = BasPrintPreviewMain.LineConnectionType.Open
                            ElseIf objRenderOptions.ClosesAndOpensBlock Then
                                mS1RenderSourceCode.CurrentLineConnectionType = BasPrintPreviewMain.LineConnectionType.OpenClose
                            ElseIf objRenderOptions.ClosesBlock Then
                                mS1RenderSourceCode.CurrentLineConnectionType = BasPrintPreviewMain.LineConnectionType.Close
                            End If
                        End If
                    End If
                End If
            End If

            ' All entry 465 strings are removed before the three-entry check below.
            strCompactLine = strLine.Replace(StringTable.ReadString(465), "")

            ' Lines that contain 72705, 72728 or 72749 once every 465 string is removed get no
            ' line number here. In the item path (EndOfInput), the same test starts a new page and
            ' writes the number there instead.
            If FormatCommand.ContainsText(strCompactLine, StringTable.ReadString(72705)) Or FormatCommand.ContainsText(strCompactLine, StringTable.ReadString(72728)) Or FormatCommand.ContainsText(strCompactLine, StringTable.ReadString(72749)) Then
                'Do nothing
            ElseIf Not blnNoLineNumber Then
                RenderLineNumber(True)
            End If

            intItemIndex = -1
            ' Created fresh here, so the Operator case compares against a node built for this
            ' line.
            mrecCurrentCID = New FormatCommand.PrintNode

            ' Editor-colour path: the line is drawn from the colour runs that objParser reports
            ' for this source line, not from colItems. The parsed items are used only for index
            ' entries.
            If FormatCommand.UseEditorColors Then

                intLineIndex = 0
                strForeground = ""
                strBackground = ""
                intIndentLen = 0
                strLineText = ""
                ' One font item is reused. Its colours and bold flag are overwritten for each run
                ' before a style is made from it.
                objFontStyle = FormatCommand.Options.Fonts.CustomFontItems.Font(CType(61, enFonts))

                If ShouldHideOutline(mOutline) And Not FormatCommand.Options.CollapseSettings.PrintCollapsed Then
                    ' A hidden outline is drawn as one run in font 4, with separator strings
                    ' removed and the text trimmed.
                    strLineText = strLine.Replace(StringTable.ReadString(3272), "").Trim
                    mstlCurrentStyle = GetStyle3(CType(4, enFonts))
                    rcrdRenderObject = RenderText(strLineText, mstlCurrentStyle)
                Else

                    ' Each pass handles the next run of the source line. intLineIndex counts the
                    ' runs and is used as the run index for the lookup.
                    While objParser.TryGetLineInfo(FormatCommand.CurrentSourceLine, intLineIndex, intIndentLen, strLineText, strForeground, strBackground, blnBold)

                        With objFontStyle
                            .Foreground = strForeground
                            .Background = strBackground
                            .Bold = blnBold
                        End With

                        mstlCurrentStyle = GetStyle4(objFontStyle, FormatCommand.Options.Fonts.ColorMode)
                        ' When no style can be made from the run's colours, font 3 is used.
                        If mstlCurrentStyle Is Nothing Then
                            mstlCurrentStyle = GetStyle3(CType(3, enFonts))
                        End If

                        ' Only the first run carries the line's leading indentation. The amount
                        ' matching the current indent level is removed from it.
                        If intLineIndex = 0 Then
                            strIndent = ""
                            If mS1RenderSourceCode.CurrentIndentLevel > 0 Then
                                If objParser.FindDominantIndent() > FormatCommand.Options.TabSize Then
                                    ' The entry 465 string is padded with spaces to a total width
                                    ' of indent level times indent size. The dominant indent is
                                    ' used only when it is larger than TabSize. For example, level
                                    ' 2 with dominant indent 4 and TabSize 4 gives width 8.
                                    strIndent = StringTable.ReadString(465).PadLeft(mS1RenderSourceCode.CurrentIndentLevel * objParser.FindDominantIndent())
                                Else
                                    strIndent = StringTable.ReadString(465).PadLeft(mS1RenderSourceCode.CurrentIndentLevel * FormatCommand.Options.TabSize)
                                End If
                            End If

                            ' With a width of 8, a run indented 12 characters loses 8 and keeps 4.
                            ' A run indented 6 falls to the next branch and loses its own 6. A run
                            ' indented 0 is left as it is.
                            If intIndentLen >= strIndent.Length And strIndent.Length <= strLineText.Length Then
                                strLineText = strLineText.Substring(strIndent.Length)
                            ElseIf intIndentLen > 0 And intIndentLen <= strLineText.Length Then
                                strLineText = strLineText.Substring(intIndentLen)
                            End If
                        End If

                        objParser.Column = 0
                        Chars = strLineText.ToCharArray
                        intCharLoopStart = 0
                        arrCharAgg = New ArrayList

                        'Add all the characters in the line to the array
                        Call mCodeParser.ParseItems(Chars, intCharLoopStart, arrCharAgg)

                        intItemIndex = -1
                        recItem = FetchNextItem(arrCharAgg, intItemIndex)

                        ' Every item is drawn in the run's style. The loop ends only after a
                        ' Directive item has been drawn.
                        Do While True
                            Select Case recItem.ItemKind
                                Case FormatCommand.ItemKind.Directive
                                    rcrdRenderObject = RenderText(recItem.Title, mstlCurrentStyle)
                                    Exit Do
                                Case Else
                                    rcrdRenderObject = RenderText(recItem.Title, mstlCurrentStyle)
                            End Select
                            recItem = FetchNextItem(arrCharAgg, intItemIndex)
                        Loop

                        ' Index entries are added once per line, on the first run, and only for
                        ' lines that were not replayed. Each Link2 item before the first
                        ' Directive, EndBlock or Tab is pointed at the last object drawn for that
                        ' run.
                        If Not blnSkipBuffering And intLineIndex = 0 Then
                            intItemIndex = -1
                            recItem = FetchNextItem(colItems, intItemIndex)

                            Do While True
                                Select Case recItem.ItemKind
                                    Case FormatCommand.ItemKind.Directive, FormatCommand.ItemKind.EndBlock, FormatCommand.ItemKind.Tab
                                        Exit Do
                                    Case FormatCommand.ItemKind.Link2
                                        mIndexBuilder.AddEntry(recItem.Title, rcrdRenderObject)
                                End Select
                                recItem = FetchNextItem(colItems, intItemIndex)
                            Loop
                        End If

                        intLineIndex += 1

                    End While

                End If

                ' Ends the printed line. IndentAfter applies only to lines that open a block, so
                ' it moves the indent of the lines that follow. For example, level 3 with
                ' IndentBefore -1 and IndentAfter 1 is drawn at 2 and leaves 3.
                WriteHeaderLine(True)
                If objRenderOptions IsNot Nothing Then
                    If objRenderOptions.OpensBlock Or objRenderOptions.ClosesAndOpensBlock Then
                        mS1RenderSourceCode.CurrentIndentLevel = mS1RenderSourceCode.CurrentIndentLevel + objRenderOptions.IndentAfter
                    End If
                End If

            Else

                ' Item path: each item is drawn in a font picked by its kind until an item that
                ' ends the line. strErrorText is set so a failure is logged with it.
                strErrorText = StringTable.ReadString(72768)
                recItem = FetchNextItem(colItems, intItemIndex)
                mstlCurrentStyle = GetStyle3(CType(3, enFonts))

                Do While True

                    strTest = recItem.Title

                    ' A line whose first item, upper-cased and left-trimmed, starts with the 70164
                    ' entry is drawn word by word in font 5 and ends there. This exit applies no
                    ' IndentAfter.
                    If FormatCommand.StartsWithIgnoreCase(LTrim(UCase(strTest)), StringTable.ReadString(70164)) Then
                        mstlCurrentStyle = GetStyle3(CType(5, enFonts))
                        arrWords = recItem.Title.Split(" "c)
                        For intCnt = 0 To arrWords.Length - 1
                            rcrdRenderObject = RenderText(arrWords(intCnt) & StringTable.ReadString(465), mstlCurrentStyle)
                        Next
                        WriteHeaderLine(True)
                        Exit Do
                    End If

                    Select Case recItem.ItemKind

                        ' Directive, EndBlock and Tab items end the line. They apply the post-line
                        ' IndentAfter indent in the same way as the editor-colour path.
                        Case FormatCommand.ItemKind.Directive
                            WriteHeaderLine(True)
                            If objRenderOptions IsNot Nothing Then
                                If objRenderOptions.OpensBlock Or objRenderOptions.ClosesAndOpensBlock Then
                                    mS1RenderSourceCode.CurrentIndentLevel = mS1RenderSourceCode.CurrentIndentLevel + objRenderOptions.IndentAfter
                                End If
                            End If
                            Exit Do

                        Case FormatCommand.ItemKind.EndBlock
                            WriteHeaderLine(True)
                            If objRenderOptions IsNot Nothing Then
                                If objRenderOptions.OpensBlock Or objRenderOptions.ClosesAndOpensBlock Then
                                    mS1RenderSourceCode.CurrentIndentLevel = mS1RenderSourceCode.CurrentIndentLevel + objRenderOptions.IndentAfter
                                End If
                            End If
                            Exit Do

                        Case FormatCommand.ItemKind.Tab
                            WriteHeaderLine(True)
                            If objRenderOptions IsNot Nothing Then
                                If objRenderOptions.OpensBlock Or objRenderOptions.ClosesAndOpensBlock Then
                                    mS1RenderSourceCode.CurrentIndentLevel = mS1RenderSourceCode.CurrentIndentLevel + objRenderOptions.IndentAfter
                                End If
                            End If
                            Exit Do

                        Case FormatCommand.ItemKind.Assignment
                            mstlCurrentStyle = GetStyle3(CType(4, enFonts))
                            rcrdRenderObject = RenderText(recItem.Title, mstlCurrentStyle)

                        ' EndOfItems entries do not end the line. Their title is drawn in font 3
                        ' and the loop continues.
                        Case FormatCommand.ItemKind.EndOfItems
                            mstlCurrentStyle = GetStyle3(CType(3, enFonts))
                            rcrdRenderObject = RenderText(recItem.Title, mstlCurrentStyle)

                        Case FormatCommand.ItemKind.Continuation
                            mstlCurrentStyle = GetStyle3(CType(1, enFonts))
                            rcrdRenderObject = RenderText(recItem.Title, mstlCurrentStyle)

                        ' EndOfInput does not end the line. With collapsing enabled its title is
                        ' drawn word by word in font 5, with a page break and a line number first
                        ' when its compacted text contains any of the three entries that
                        ' suppressed the number earlier.
                        Case FormatCommand.ItemKind.EndOfInput
                            strImageText = ""
                            If blnCollapseEnabled Then
                                strImageText = recItem.Title
                                strImageText = Replace(strImageText, StringTable.ReadString(465), "")
                                If FormatCommand.ContainsText(strImageText, StringTable.ReadString(72705)) Or FormatCommand.ContainsText(strImageText, StringTable.ReadString(72728)) Or FormatCommand.ContainsText(strImageText, StringTable.ReadString(72749)) Then
                                    BeginNewPage()
                                    RenderLineNumber(True)
                                End If
                                mstlCurrentStyle = GetStyle3(CType(5, enFonts))
                                If recItem.Title <> "" Then
                                    arrWords = recItem.Title.Split(" "c)
                                    For intCnt = 0 To arrWords.Length - 1
                                        rcrdRenderObject = RenderText(arrWords(intCnt) & StringTable.ReadString(465), mstlCurrentStyle)
                                    Next
                                End If
                            End If

                            ' A title containing the 72797 entry names an image. The path is cut
                            ' out using the 72806, 72817 and 110 entries as markers. A leading or
                            ' trailing 67715 entry is then removed.
                            If FormatCommand.ContainsText(recItem.Title, StringTable.ReadString(72797)) Then
                                strImagePath = ""
                                strImagePath = FormatCommand.GetTextBefore(FormatCommand.GetTextAfter(FormatCommand.GetTextAfter(recItem.Title, StringTable.ReadString(72806)), StringTable.ReadString(72817)), StringTable.ReadString(110))
                                If FormatCommand.StartsWithIgnoreCase(strImagePath, StringTable.ReadString(67715)) Then
                                    strImagePath = FormatCommand.GetTextAfter(strImagePath, StringTable.ReadString(67715))
                                End If
                                If FormatCommand.EndsWithText(strImagePath, StringTable.ReadString(67715)) Then
                                    strImagePath = FormatCommand.GetTextBefore(strImagePath, StringTable.ReadString(67715))
                                End If

                                ' Joins the path to ImageFolder with the entry 1236 string, unless
                                ' the folder already ends with it. An empty folder leaves the path
                                ' as cut from the title.
                                If FormatCommand.Options.PrintOptions.ImageFolder.EndsWith(StringTable.ReadString(1236)) Then
                                    strImagePath = FormatCommand.Options.PrintOptions.ImageFolder & strImagePath
                                ElseIf FormatCommand.Options.PrintOptions.ImageFolder <> "" Then
                                    strImagePath = FormatCommand.Options.PrintOptions.ImageFolder & StringTable.ReadString(1236) & strImagePath
                                End If

                                ' With blnCollapseEnabled the title was already printed word by word above.
                                If Not blnCollapseEnabled Then rcrdRenderObject = RenderText(recItem.Title, mstlCurrentStyle)

                                ' A path that does not exist is skipped without an error. The
                                ' title text is still drawn.
                                If IO.File.Exists(strImagePath) Then
                                    mS1RenderSourceCode.FinaliseSourceCodeLines()

                                    ' PrintOptions.Alignment values 1, 2 and 3 map to the same numbers in
                                    ' FlowAlignEnum. Any other value leaves enumAlign at its
                                    ' default of 0.
                                    Select Case CInt(FormatCommand.Options.PrintOptions.Alignment)
                                        Case 2
                                            enumAlign = CType(2, C1.C1Preview.FlowAlignEnum)
                                        Case 1
                                            enumAlign = CType(1, C1.C1Preview.FlowAlignEnum)
                                        Case 3
                                            enumAlign = CType(3, C1.C1Preview.FlowAlignEnum)
                                    End Select

                                    mS1RenderSourceCode.RenderImage(strImagePath, enumAlign)
                                End If
                            End If

                        Case FormatCommand.ItemKind.Label2
                            mstlCurrentStyle = GetStyle3(CType(28, enFonts))
                            arrWords = recItem.Title.Split(" "c)
                            For intCnt = 0 To arrWords.Length - 1
                                rcrdRenderObject = RenderText(arrWords(intCnt) & StringTable.ReadString(465), mstlCurrentStyle)
                            Next

                        Case FormatCommand.ItemKind.Other
                            mstlCurrentStyle = GetStyle3(CType(24, enFonts))
                            rcrdRenderObject = RenderText(recItem.Title, mstlCurrentStyle)

                        Case FormatCommand.ItemKind.[Operator]
                            ' An operator listed in Settings as code is drawn in font 23, unless
                            ' the current node's title matches the 1239 or 71017 entry. Otherwise
                            ' it is drawn in font 22 and added to the index.
                            If FormatCommand.Settings.Find(recItem.Title, Defaults.MarkupKind.Code) And mrecCurrentCID.Title <> StringTable.ReadString(1239) And mrecCurrentCID.Title <> StringTable.ReadString(71017) Then
                                mstlCurrentStyle = GetStyle3(CType(23, enFonts))
                                rcrdRenderObject = RenderText(recItem.Title, mstlCurrentStyle)
                            Else
                                mstlCurrentStyle = GetStyle3(CType(22, enFonts))
                                rcrdRenderObject = RenderText(recItem.Title, mstlCurrentStyle)
                                mIndexBuilder.AddEntry(recItem.Title, rcrdRenderObject)
                            End If

                        Case FormatCommand.ItemKind.Link2
                            mstlCurrentStyle = GetStyle3(CType(22, enFonts))
                            rcrdRenderObject = RenderText(recItem.Title, mstlCurrentStyle)
                            mIndexBuilder.AddEntry(recItem.Title, rcrdRenderObject)

                        Case FormatCommand.ItemKind.Keyword
                            mstlCurrentStyle = GetStyle3(CType(1, enFonts))
                            rcrdRenderObject = RenderText(recItem.Title, mstlCurrentStyle)

                        Case FormatCommand.ItemKind.Whitespace
                            mstlCurrentStyle = GetStyle3(CType(1, enFonts))
                            rcrdRenderObject = RenderText(recItem.Title, mstlCurrentStyle)

                        ' Unlisted kinds are drawn in font 22. Items with empty titles draw
                        ' nothing.
                        Case Else
                            mstlCurrentStyle = GetStyle3(CType(22, enFonts))
                            If recItem.Title <> "" Then
                                rcrdRenderObject = RenderText(recItem.Title, mstlCurrentStyle)
                            End If

                    End Select

                    strErrorText = StringTable.ReadString(72768)
                    ' The next item is fetched only after the current one has been handled, so
                    ' each item is drawn once and in order.
                    recItem = FetchNextItem(colItems, intItemIndex)

                Loop

            End If

        Catch ex As Exception
            ' A failure part way through leaves whatever was already drawn for this line in the
            ' document.
            FormatCommand.LogError(ex, strErrorText)
        End Try

    End Sub

#Region "IDisposable Support"
    ''' <summary>
    ''' The first call disposes the analyser and parser when blnDisposing is True and clears both
    ''' references. mblnDisposed is set even when blnDisposing is False, so later calls do nothing.
    ''' </summary>
    Protected Overridable Sub ReleaseResources(ByVal blnDisposing As Boolean)
        If Not mblnDisposed Then
            If blnDisposing Then

                If mConnectionAnalyser IsNot Nothing Then
                    mConnectionAnalyser.Dispose()
                    mConnectionAnalyser = Nothing
                End If

                If mCodeParser IsNot Nothing Then
                    mCodeParser.Dispose()
                    mCodeParser = Nothing
                End If
            End If
        End If
        mblnDisposed = True
    End Sub

    ' This code added by Visual Basic to correctly implement the disposable pattern.
    Friend Sub Dispose() Implements IDisposable.Dispose
        ' Do not change this code.  Put cleanup code in ReleaseResources(blnDisposing As Boolean) above.
        ReleaseResources(True)
        ' Tells the runtime not to run a finalizer for this object once it has been disposed.
        GC.SuppressFinalize(Me)
    End Sub
#End Region
End Class
End Namespace
