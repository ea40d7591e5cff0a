' Turns source lines into styled print-preview output one line at a time, and Option Compare Text
' makes the = and <> string comparisons here case-insensitive. EmitLine is the entry point for
' each line. Lines that open or sit inside a comment block are held in mcolComment, and the next
' line that is not held first has them replayed through BufferOutLineCommand, which calls EmitLine
' again in replay mode. A rendered line looks up its Outline, may get a line number and a pending
' divider, and is either replaced by its outline banner or tokenised by the shared OutlineParser.
' Tokens are drawn in code-window colours from a CodeWindowRtfParser or in a style chosen per
' token kind, and name tokens go to the IndexBuilder.
Option Compare Text

Imports EnvDTE
Imports C1.C1Preview
Imports BelveNex.Outlines
Imports BelveNex.PrintPreview

Namespace App

    ''' <summary>
    ''' The renderer, progress form and outline list given to the constructor are passed to the
    ''' OutlineRenderer base as well as kept in fields here, so both layers work on the same
    ''' objects.
    ''' </summary>
    Friend Class SourceCodeRenderer
        Inherits OutlineRenderer
        Implements IDisposable

        ''' <summary>
        ''' Holds the lines that EmitLine has not rendered yet. Each entry is the line number,
        ''' element kind, markup kind and expanded text joined with StringTable string 3272.
        ''' BufferOutLineCommand and EmitLine both split entries on that string and read fields 0 to
        ''' 3 by position.
        ''' </summary>
        Dim mcolComment As New ArrayList
        ''' <summary>
        ''' Comes from a fresh parser's InBlockComment after each held line. While it is True, every
        ''' fresh line is held regardless of its text. EmitLine clears it once a line reaches the
        ''' rendering steps.
        ''' </summary>
        Dim mblnCurrentAreaIsComment As Boolean
        Dim mblnCurrentAreaIsCode As Boolean
        Dim mFontMap As New SortedList

        ''' <summary>
        ''' One-based column of the first character of the current line that is not StringTable
        ''' string 465. It is used to indent hidden-outline banners and to place the outline
        ''' divider.
        ''' </summary>
        Dim mintFirstTextColumn As Integer

        ''' <summary>
        ''' Outline of the line being rendered, taken from mOutlinesByLine. It is Nothing when there
        ''' is no list or no entry for that line number.
        ''' </summary>
        Dim mOutLine As Outline
        ''' <summary>
        ''' Current style handed to RenderText. EmitLine resets it on every line and changes it per
        ''' token kind or per coloured part.
        ''' </summary>
        Dim m_fnt As Style
        Dim mProgress As ProgressForm
        ''' <summary>
        ''' Documentation text that RenderDocumentationLine collects across calls. An empty value
        ''' means no block is being collected.
        ''' </summary>
        Dim m_strTextLine As String

        Dim mIndexBuilder As IndexBuilder
        Dim mParser As OutlineParser

        Dim mLocalRenderSourceCode As S1RenderSourceCode
        Dim mOutlinesByLine As SortedList

        ''' <summary>
        ''' EmitLine replaces this with a new node on every non-colour line. Its Title is only
        ''' compared in the Operator case.
        ''' </summary>
        Private mclsCurrentMethodReturnValue As FormatCommand.PrintNode

        Dim mConnectionAnalyser As ConnectionAnalyser

        Private Const FormName As String = "clsRenderBasic"

        ''' <summary>
        ''' Set by DisposeResources so that a second Dispose call skips the release step.
        ''' </summary>
        Private disposedValue As Boolean

        ''' <summary>
        ''' Only references are kept. mFontMap becomes colFonts itself, replacing the list created at
        ''' its declaration, and the index, renderer and outline list are the caller's objects.
        ''' </summary>
        Friend Sub New(ByVal frmProgress As ProgressForm, _
            ByRef renderSource As S1RenderSourceCode, _
            ByRef colFonts As SortedList, _
            ByRef clsIndex As IndexBuilder, _
            ByRef outlinesByLine As SortedList)

            MyBase.New(renderSource, frmProgress, outlinesByLine)

            mProgress = frmProgress

            mLocalRenderSourceCode = renderSource

            mFontMap = colFonts

            mIndexBuilder = clsIndex

            mOutlinesByLine = outlinesByLine

            mblnCurrentAreaIsCode = False
            mblnCurrentAreaIsComment = False

            ' This one parser lives as long as the renderer and is used for every rendered line,
            ' so any state it keeps carries from line to line. EmitLine creates a separate parser
            ' only for held comment lines.
            mParser = New OutlineParser

            mConnectionAnalyser = New ConnectionAnalyser

        End Sub

        ''' <summary>
        ''' Returns True only when the line starts with StringTable string 72826 and its counts of
        ''' the characters 462 and 33077 are equal. It then puts into strPartialTextLine the text
        ''' after the last 33077 in a copy of the line that has four strings removed. When it
        ''' returns False, or the last 33077 is at position 0 or is absent, strPartialTextLine keeps
        ''' whatever the caller passed in.
        ''' </summary>
        Private Function IsFunctionBlockLine(ByVal strTextLine As String, _
                ByRef strPartialTextLine As String) As Boolean

            Dim isBlock As Boolean

            ' strWork is used only to find the last closer and the text after it. The balance
            ' count below runs over the unaltered line.
            Dim strWork As String = strTextLine.Replace(StringTable.ReadString(465), "").Replace(StringTable.ReadString(3822), "").Replace(StringTable.ReadString(3272), "").Replace(StringTable.ReadString(10511), "")

            Dim chars As Char() = strTextLine.ToCharArray()

            Dim p As Integer

            Dim balance As Integer
            balance = 0
            isBlock = True
            Dim lastCloserPos As Integer

            If strTextLine.StartsWith(StringTable.ReadString(72826)) Then

                ' Counts openers up and closers down across the whole line. For example, two of
                ' each give a balance of 0, and so does a closer that comes before its opener,
                ' because order is not checked.
                For p = 0 To chars.Length - 1
                    If CStr(chars(p)) = StringTable.ReadString(462) Then
                        balance = balance + 1
                    Else
                        If CStr(chars(p)) = StringTable.ReadString(33077) Then
                            balance = balance - 1
                        End If
                    End If
                Next
                If balance = 0 Then
                    lastCloserPos = strWork.LastIndexOf(StringTable.ReadString(33077))
                    ' lastCloserPos is -1 when strWork has no closer and 0 when strWork starts
                    ' with one. In both cases the out parameter is left alone.
                    If (lastCloserPos > 0) Then
                        ' A closer in the last position leaves nothing after it, so the out
                        ' parameter becomes empty. This avoids calling Substring with a start
                        ' index equal to the length.
                        If (lastCloserPos + 1) < strWork.Length Then
                            strPartialTextLine = strWork.Substring(lastCloserPos + 1)
                        Else
                            strPartialTextLine = ""
                        End If
                    End If
                Else
                    isBlock = False
                End If
            Else
                isBlock = False
            End If

            Return isBlock

        End Function

        ''' <summary>
        ''' Replays the held lines through EmitLine, then empties the list. Replay happens only when
        ''' bPrintCodeAfterLine is True, and EmitLine passes its blnCollapse there. When that flag
        ''' is False, the held lines are dropped without being rendered. bPrintCodeBeforeLine is
        ''' accepted but never read.
        ''' </summary>
        Private Sub BufferOutLineCommand(ByVal bPrintCodeBeforeLine As Boolean, _
            ByRef bufferedLines As ArrayList, _
            ByRef sortOrder As FormatCommand.SortOrder, _
            ByVal bPrintCodeAfterLine As Boolean, _
            ByVal rtfParser As CodeWindowRtfParser)

            Dim buf As String = ""

            Try

                Call FormatCommand.Logger.BeginAction(StringTable.ReadString(72553), StringTable.ReadString(72582), "")

                Dim savedSourceLine As Integer, blnFoundStaticFunction As Boolean
                Dim intLineNumber As Integer
                Dim blnPrintIntoOutline As Boolean, blnPrintAtStartOfLine As Boolean
                Dim blnIsConstant As Boolean

                Dim fields() As String
                Dim elementKind As vsCMElement
                Dim markup As Defaults.MarkupKind
                Dim strPartText As String

                ' These locals become EmitLine's ByRef isExpanded and isEnabled, its
                ' blnSkipLineNumber, which is False so replayed lines still get line numbers, and
                ' its blnReplaying, which is True. blnReplaying True makes EmitLine skip its
                ' holding branch, so a replay never holds the line again or calls back into this
                ' method.
                blnFoundStaticFunction = True
                blnIsConstant = False
                blnPrintAtStartOfLine = False
                blnPrintIntoOutline = False
                strPartText = ""

                ' CurrentSourceLine and CurrentLineNumber follow each replayed line number, and both are
                ' set back to this saved CurrentSourceLine value afterwards.
                savedSourceLine = FormatCommand.CurrentSourceLine

                If bPrintCodeAfterLine Then

                    If bufferedLines.Count > 0 Then

                        For i As Integer = 0 To bufferedLines.Count - 1
                            ' Fields are 0 line number, 1 element kind, 2 markup kind and 3 text.
                            ' The separator is added back to the text so that the replayed line
                            ' ends the way the joined comment text did.
                            fields = Split(bufferedLines.Item(i).ToString(), StringTable.ReadString(3272))
                            elementKind = CType(CInt(fields(1)), vsCMElement)
                            markup = CType(CInt(fields(2)), Defaults.MarkupKind)
                            strPartText = fields(3) & StringTable.ReadString(3272)

                            intLineNumber = CInt(fields(0))

                            ' Both counters point at the held line. EmitLine's colour path asks
                            ' the RTF parser for the line at CurrentSourceLine, so without this a
                            ' replayed line would be coloured as the current one.
                            FormatCommand.CurrentLineNumber = intLineNumber

                            FormatCommand.CurrentSourceLine = intLineNumber

                            ' sortOrder is passed ByRef, so the first replayed line that reaches
                            ' the divider step draws the pending divider and sets sortOrder to
                            ' None2 for the rest.
                            Call EmitLine(markup, intLineNumber, strPartText, elementKind, "", blnPrintIntoOutline, blnPrintAtStartOfLine, blnIsConstant, blnFoundStaticFunction, True, sortOrder, bPrintCodeAfterLine, rtfParser)
                        Next
                        ' Both counters go back to the saved CurrentSourceLine, so
                        ' CurrentLineNumber ends up equal to that value and not to whatever it
                        ' held before the replay.
                        FormatCommand.CurrentSourceLine = savedSourceLine
                        FormatCommand.CurrentLineNumber = savedSourceLine
                    End If
                End If

                ' sortOrder is the caller's own. When lines were replayed, the first replayed
                ' line has already drawn any pending divider. When they were not, the divider is
                ' dropped, so the current line never draws it.
                If (bufferedLines.Count > 0) Then
                    sortOrder = FormatCommand.SortOrder.None2
                End If
                ' This clears mcolComment itself, because EmitLine passes that list.
                bufferedLines.Clear()

            Catch ex As Exception

                ' Failures are logged and swallowed. An exception raised before the Clear leaves
                ' the held lines in the list for the next fresh line.
                Call FormatCommand.LogError(ex, buf)

            End Try

        End Sub

        ''' <summary>
        ''' Tracks a documentation block across lines in m_strTextLine. Each line is first trimmed
        ''' of FormatCommand.Separators, has three strings removed and is lower-cased. Collecting
        ''' starts on a line beginning with string 304. It stops when the collected text passes
        ''' IsFunctionBlockLine and the new line starts with 413, or when it balances. In the
        ''' balanced case, CommentSpacing blanks are rendered first if nothing follows the last
        ''' closer. A line ending in 12872 always resets the block.
        ''' </summary>
        Private Sub RenderDocumentationLine(ByVal strTextLine As String)

            Dim buf As String = ""

            strTextLine = strTextLine.Trim(FormatCommand.Separators).Replace(StringTable.ReadString(465), "").Replace(StringTable.ReadString(10785), "").Replace(StringTable.ReadString(3822), "").ToLower()

            Dim objRender As RenderObject

            ' When not collecting, lines that do not start the block are ignored.
            If m_strTextLine = "" Then
                If strTextLine.StartsWith(StringTable.ReadString(304)) Then
                    m_strTextLine = strTextLine
                End If
            Else
                ' And evaluates both sides, so IsFunctionBlockLine has already run here. It may
                ' have filled buf before the test below, and buf is never reset between the two
                ' calls.
                If IsFunctionBlockLine(m_strTextLine, buf) And strTextLine.StartsWith(StringTable.ReadString(413)) Then
                    m_strTextLine = ""
                Else
                    ' Blank lines are skipped while collecting and do not end the block.
                    If strTextLine = "" Then
                    Else
                        If IsFunctionBlockLine(m_strTextLine, buf) Then
                            If buf = "" Then
                                ' StrDup repeats only the first character of string 465,
                                ' CommentSpacing times, in whatever style m_fnt holds at this
                                ' point. The returned object is not used.
                                objRender = RenderText(StrDup(FormatCommand.Options.CommentSpacing, StringTable.ReadString(465)), m_fnt)
                            End If
                            m_strTextLine = ""
                        Else
                            m_strTextLine = m_strTextLine & strTextLine
                        End If
                    End If
                End If
                ' This end test runs after every branch above, so a line ending in 12872 clears
                ' the text even if it was just appended.
                If strTextLine.EndsWith(StringTable.ReadString(12872)) Then
                    m_strTextLine = ""
                End If
            End If

        End Sub

        Friend WriteOnly Property FontMap() As SortedList
            Set(ByVal Value As SortedList)
                Dim p As Integer

                ' After construction mFontMap is the very list passed in as colFonts, so this clears
                ' and refills the caller's list. Passing that same list leaves it empty, since it is
                ' cleared before the copy.
                mFontMap.Clear()
                ' The keys of a SortedList are unique, so Add cannot meet a duplicate after the
                ' Clear. A Nothing Value fails at Value.Count after mFontMap has already been
                ' emptied.
                For p = 0 To Value.Count - 1
                    mFontMap.Add(Value.GetKey(p), Value.GetByIndex(p))
                Next

            End Set
        End Property

        ''' <summary>
        ''' Renders one source line, or holds it for later. A fresh line (blnReplaying False) that
        ''' opens or continues a comment block, or starts with string 38830, is stored in
        ''' mcolComment and the method returns. Otherwise any held lines are replayed first, then
        ''' this line gets its outline, its line number, the pending divider and its tokens. The
        ''' tokens are drawn either in code-window colours or in per-kind styles. isExpanded is
        ''' ByRef, and sortOrder becomes None2 once a divider is drawn.
        ''' </summary>
        Friend Sub EmitLine(ByVal kind As Defaults.MarkupKind, _
            ByVal lineNumber As Integer, _
            ByVal text As String, _
            ByVal element As vsCMElement, _
            ByVal strComment As String, _
            ByRef isExpanded As Boolean, _
            ByRef isEnabled As Boolean, _
            ByVal blnSkipLineNumber As Boolean, _
            ByVal blnReplaying As Boolean, _
            ByVal blnInOutline As Boolean, _
            ByRef sortOrder As FormatCommand.SortOrder, _
            ByVal blnCollapse As Boolean, _
            ByVal rtfParser As CodeWindowRtfParser)

            Dim intIndex As Integer
            Dim blnBold As Boolean
            Dim alignment As FlowAlignEnum
            Dim buf As String = ""
            Dim strBanner As String
            Dim chrTitle() As Char
            Dim i As Integer
            Dim objOptions As RenderOptions
            Dim objRender As RenderObject
            Dim strLine As String, strWork As String
            Dim node As FormatCommand.PrintNode
            Dim colItems As ArrayList
            Dim strCheck As String
            Dim objParser As OutlineParser
            Dim chrWork() As Char
            Dim intWorkPos As Integer
            Dim strParts() As String
            Dim y As Integer
            Dim chrBanner() As Char
            Dim intBannerPos As Integer
            Dim chrLine() As Char
            Dim intLinePos As Integer
            Dim strBackground As String, strPart As String, strForeground As String
            Dim intStart As Integer, intPart As Integer
            Dim objFontItem As clsFontItem
            Dim colParts As ArrayList
            Dim chrPart() As Char
            Dim intPartPos As Integer
            Dim strIndent As String
            Dim strTitle As String, strImagePath As String

            Try

                Call FormatCommand.Logger.BeginAction(StringTable.ReadString(72553), StringTable.ReadString(3836), "")

                colItems = New ArrayList
                strBanner = ""
                objOptions = Nothing
                objRender = Nothing
                strLine = ""
                strWork = ""

                ProcessMessages()

                ' Nothing is rendered or buffered while FormatCommand.CancelRequested is set.
                If Not FormatCommand.CancelRequested Then

                    ' Tabs are expanded against WrapWidth before any test or parse, so held text,
                    ' column counts and banners all work on the expanded form.
                    strLine = FormatCommand.ExpandTabs(text, FormatCommand.Options.WrapWidth, Defaults.MarkupKind.Text2)

                    m_fnt = GetStyle3(CType(3, enFonts))

                    If Not blnReplaying Then
                        strWork = strLine.Trim()

                        ' Each held line rebuilds the whole joined block. For example, three held
                        ' lines a, b and c give "a" & sep & "b" & sep & "c" & sep, which is parsed
                        ' from position 0 to learn whether the block is still open after c.
                        If mblnCurrentAreaIsComment OrElse strWork.StartsWith(StringTable.ReadString(38835)) Then
                            mcolComment.Add(CStr(lineNumber) & StringTable.ReadString(3272) & CStr(CInt(element)) & StringTable.ReadString(3272) & CStr(CInt(kind)) & StringTable.ReadString(3272) & strLine)

                            strWork = ""
                            For y = 0 To mcolComment.Count - 1
                                strParts = Split(mcolComment.Item(y).ToString(), StringTable.ReadString(3272))
                                strWork = strWork & strParts(3) & StringTable.ReadString(3272)
                            Next

                            chrWork = strWork.ToCharArray()
                            intWorkPos = 0
                            objParser = New OutlineParser
                            ' mOutLine still holds the outline of the last line that reached the
                            ' lookup below, because buffered lines exit before it is refreshed. A
                            ' fresh parser reads the whole joined block from its start and leaves
                            ' mParser untouched; only InCommentBlock is kept and colItems is
                            ' thrown away.
                            objParser.Parse(kind, chrWork, intWorkPos, colItems, isExpanded, isEnabled, element, blnInOutline, mOutLine, mLocalRenderSourceCode.CurrentIndentLevel, mLocalRenderSourceCode.IndentSize)
                            mblnCurrentAreaIsComment = objParser.InBlockComment
                            Exit Sub
                        End If

                        ' A line starting with 38830 is held on its own and does not change
                        ' mblnCurrentAreaIsComment.
                        If strWork.StartsWith(StringTable.ReadString(38830)) Then
                            mcolComment.Add(CStr(lineNumber) & StringTable.ReadString(3272) & CStr(CInt(element)) & StringTable.ReadString(3272) & CStr(CInt(kind)) & StringTable.ReadString(3272) & strLine)
                            Exit Sub
                        End If
                    End If

                    ' Replay runs this method recursively and overwrites mOutLine and
                    ' mintFirstTextColumn. For that reason they are worked out below only after it
                    ' returns.
                    If Not blnReplaying Then
                        BufferOutLineCommand(blnInOutline, mcolComment, sortOrder, blnCollapse, rtfParser)
                    End If

                    mblnCurrentAreaIsComment = False

                    ' Mid is one-based and returns an empty string past the end, so the loop stops
                    ' there. An empty line leaves the column at 1. For example, two leading 465
                    ' strings give column 3.
                    mintFirstTextColumn = 1
                    Do While Mid(strLine, mintFirstTextColumn, 1) = StringTable.ReadString(465) And strLine.Length > 0
                        mintFirstTextColumn = mintFirstTextColumn + 1
                    Loop

                    If mOutlinesByLine Is Nothing Then
                        mOutLine = Nothing
                    Else
                        If mOutlinesByLine.ContainsKey(lineNumber) Then
                            mOutLine = CType(mOutlinesByLine.Item(lineNumber), Outline)
                        Else
                            mOutLine = Nothing
                        End If
                    End If

                    ' A line whose stripped text contains any of these three markers gets no line
                    ' number here. The EndOfInput case below starts a new page and draws the
                    ' number for such a line when blnCollapse is set.
                    strCheck = strLine.Replace(StringTable.ReadString(465), "")
                    If FormatCommand.ContainsText(strCheck, StringTable.ReadString(72705)) Or FormatCommand.ContainsText(strCheck, StringTable.ReadString(72728)) Or FormatCommand.ContainsText(strCheck, StringTable.ReadString(72749)) Then
                    Else
                        If Not blnSkipLineNumber Then
                            RenderLineNumber(True)
                        End If
                    End If

                    ' The pending divider is drawn once, at this line's first text column. It is
                    ' then reset through the ByRef parameter so the caller does not draw it again.
                    If sortOrder <> FormatCommand.SortOrder.None2 Then
                        DrawOutlineDivider(sortOrder, mintFirstTextColumn, mOutLine)
                        sortOrder = FormatCommand.SortOrder.None2
                    End If

                    ' A hidden outline replaces the line. When the banner equals 72689, the line
                    ' keeps its own text with 72696 appended and is parsed as usual. Any other
                    ' banner becomes the whole line, indented to the first text column.
                    If ShouldHideOutline(mOutLine) Then
                        strBanner = mOutLine.BannerText
                        If strBanner.Equals(StringTable.ReadString(72689)) Then
                            strBanner = StringTable.ReadString(72696)
                            strLine = strLine & StringTable.ReadString(72696)
                            chrBanner = strLine.ToCharArray()
                            intBannerPos = 0
                            mParser.Parse(kind, chrBanner, intBannerPos, colItems, isExpanded, isEnabled, element, blnInOutline, mOutLine, mLocalRenderSourceCode.CurrentIndentLevel, mLocalRenderSourceCode.IndentSize)
                        Else
                            If mintFirstTextColumn > 1 Then
                                ' For example, a first text column of 5 gives four spaces followed
                                ' by the banner.
                                strLine = Space(mintFirstTextColumn - 1) & strBanner
                            Else
                                strLine = strBanner
                            End If

                            ' Two hand-made nodes stand in for the parser output. The Assignment
                            ' node draws the banner text, and the EndBlock node ends the output
                            ' line, in the per-kind path below.
                            node = New FormatCommand.PrintNode
                            node.Title = strLine
                            node.ItemKind = FormatCommand.ItemKind.Assignment
                            node.IsExpanded = False
                            node.IsEnabled = False
                            colItems.Add(node)

                            node = New FormatCommand.PrintNode
                            node.Title = ""
                            node.ItemKind = FormatCommand.ItemKind.EndBlock
                            node.IsExpanded = False
                            node.IsEnabled = False
                            colItems.Add(node)

                            colItems.TrimToSize()
                        End If
                    Else
                        chrLine = strLine.ToCharArray()
                        intLinePos = 0
                        mParser.Parse(kind, chrLine, intLinePos, colItems, isExpanded, isEnabled, element, blnInOutline, mOutLine, mLocalRenderSourceCode.CurrentIndentLevel, mLocalRenderSourceCode.IndentSize)
                    End If

                    ' With collapsing off, leading EndOfItems nodes are passed over. If the first
                    ' other node is EndOfInput, the line is not rendered at all. Any other node
                    ' lets rendering go on, and intIndex is reset before colItems is read again.
                    If Not FormatCommand.Options.CollapseSettings.Enabled Then
                        intIndex = -1
                        Do While True
                            node = FetchNextItem(colItems, intIndex)
                            If node.ItemKind <> FormatCommand.ItemKind.EndOfItems Then
                                If node.ItemKind = FormatCommand.ItemKind.EndOfInput Then
                                    Exit Sub
                                End If
                                Exit Do
                            End If
                        Loop
                    End If

                    ' An empty line becomes a lone separator string, so the rendering below still
                    ' has text to work on.
                    If Len(strLine) = 0 Then
                        strLine = StringTable.ReadString(3272)
                    End If

                    If FormatCommand.UseCodeWindowColors Then

                        intPart = 0
                        strForeground = ""
                        strBackground = ""
                        intStart = 0
                        strPart = ""

                        ' One font item is overwritten with each part's colours and weight before
                        ' GetStyle4 turns it into a style.
                        objFontItem = FormatCommand.Options.Fonts.CurrentFontItems.Font(CType(61, enFonts))

                        ' In colour mode a hidden outline is drawn as the banner line with
                        ' separators removed and trimmed, in style 4, instead of the RTF parts.
                        If ShouldHideOutline(mOutLine) Then
                            strPart = strLine.Replace(StringTable.ReadString(3272), "").Trim()
                            m_fnt = GetStyle3(CType(4, enFonts))
                            objRender = RenderText(strPart, m_fnt)
                        Else
                            ' TryGetLineInfo is keyed on FormatCommand.CurrentSourceLine, which is
                            ' why BufferOutLineCommand points CurrentSourceLine at each buffered
                            ' line number before replaying it. intPart counts the parts from 0.
                            Do While rtfParser.TryGetLineInfo(FormatCommand.CurrentSourceLine, intPart, intStart, strPart, strForeground, strBackground, blnBold)

                                With objFontItem
                                    .Foreground = strForeground
                                    .Background = strBackground
                                    .Bold = blnBold
                                End With

                                ' GetStyle4 may return Nothing, and the default style 3 is then
                                ' used so that RenderText always gets a style.
                                m_fnt = GetStyle4(objFontItem, FormatCommand.Options.Fonts.ColorMode)
                                If m_fnt Is Nothing Then
                                    m_fnt = GetStyle3(CType(3, enFonts))
                                End If

                                ' Only the first part carries the line's leading indent. Its width
                                ' is the indent level times FindDominantIndent when that exceeds
                                ' TabSize, or times TabSize otherwise. For example, level 2 with
                                ' TabSize 4 and a dominant indent of 3 gives width 8. PadLeft pads
                                ' to that total width.
                                If intPart = 0 Then
                                    strIndent = ""
                                    If mLocalRenderSourceCode.CurrentIndentLevel > 0 Then
                                        If rtfParser.FindDominantIndent() > FormatCommand.Options.TabSize Then
                                            strIndent = StringTable.ReadString(465).PadLeft(mLocalRenderSourceCode.CurrentIndentLevel * rtfParser.FindDominantIndent())
                                        Else
                                            strIndent = StringTable.ReadString(465).PadLeft(mLocalRenderSourceCode.CurrentIndentLevel * FormatCommand.Options.TabSize)
                                        End If
                                    End If

                                    ' For example, with intStart 10, an indent of width 8 and a
                                    ' part of 20 characters, 8 characters are dropped. If the part
                                    ' starts before the indent width, intStart characters are
                                    ' dropped instead, but only when intStart is between 1 and the
                                    ' part length.
                                    If intStart >= strIndent.Length And strIndent.Length <= strPart.Length Then
                                        strPart = strPart.Substring(strIndent.Length)
                                    Else
                                        If intStart > 0 And intStart <= strPart.Length Then
                                            strPart = strPart.Substring(intStart)
                                        End If
                                    End If
                                End If

                                rtfParser.Column = 0

                                chrPart = strPart.ToCharArray()
                                intPartPos = 0
                                colParts = New ArrayList
                                ' Each coloured part is split again by the shorter Parse overload.
                                ' Every node title is drawn in the part's style until the first
                                ' Directive node.
                                mParser.Parse(chrPart, intPartPos, colParts)

                                intIndex = -1
                                node = FetchNextItem(colParts, intIndex)
                                Do While True
                                    If node.ItemKind = FormatCommand.ItemKind.Directive Then
                                        Exit Do
                                    End If
                                    objRender = RenderText(node.Title, m_fnt)
                                    node = FetchNextItem(colParts, intIndex)
                                Loop

                                ' Index entries come from the line's own parse, only once per line
                                ' on the first part, and never for replayed lines. Each entry is
                                ' tied to objRender, the last object drawn for that part. The scan
                                ' stops at Directive, EndBlock or Tab.
                                If Not blnReplaying And intPart = 0 Then
                                    intIndex = -1
                                    node = FetchNextItem(colItems, intIndex)
                                    Do While True
                                        Select Case node.ItemKind
                                            Case FormatCommand.ItemKind.Directive, FormatCommand.ItemKind.EndBlock, FormatCommand.ItemKind.Tab
                                                Exit Do
                                            Case FormatCommand.ItemKind.Link2
                                                mIndexBuilder.AddEntry(node.Title, objRender)
                                        End Select
                                        node = FetchNextItem(colItems, intIndex)
                                    Loop
                                End If

                                intPart = intPart + 1
                            Loop
                        End If

                        ' The output line is closed once, after all parts have been drawn.
                        WriteHeaderLine(True)

                        If Not objOptions Is Nothing Then
                            If objOptions.OpensBlock Then
                                mLocalRenderSourceCode.CurrentIndentLevel = mLocalRenderSourceCode.CurrentIndentLevel + 1
                            Else
                                If objOptions.ClosesAndOpensBlock Then
                                    mLocalRenderSourceCode.CurrentIndentLevel = mLocalRenderSourceCode.CurrentIndentLevel + 1
                                End If
                            End If
                        End If

                    Else

                        ' Per-kind path: each node from the line's parse is drawn with a style
                        ' picked by its ItemKind until a Directive, EndBlock or Tab ends the line.
                        intIndex = -1
                        ' A new node on every line, so the Operator case never sees a title
                        ' from an earlier line.
                        mclsCurrentMethodReturnValue = New FormatCommand.PrintNode

                        ' Documentation tracking runs before the tokens are drawn. Any spacing it
                        ' renders therefore comes ahead of this line's text.
                        RenderDocumentationLine(strLine)

                        ' buf is only context for the error log, and it is refreshed after every
                        ' node.
                        buf = StringTable.ReadString(72768)

                        node = FetchNextItem(colItems, intIndex)

                        m_fnt = GetStyle3(CType(3, enFonts))

                        Do While True

                            strWork = node.Title

                            If node.IsEnabled Then
                                isExpanded = True
                            End If
                            ' isExpanded is ByRef, so the caller ends up with the IsExpanded of
                            ' the last node handled.
                            isExpanded = node.IsExpanded

                            Select Case node.ItemKind

                                ' Directive ends the line without WriteHeaderLine, and Tab ends it
                                ' the same way. EndBlock ends it with WriteHeaderLine(True).
                                Case FormatCommand.ItemKind.Directive
                                    Exit Do

                                Case FormatCommand.ItemKind.EndBlock, FormatCommand.ItemKind.Tab
                                    If node.ItemKind = FormatCommand.ItemKind.EndBlock Then
                                        WriteHeaderLine(True)
                                    End If
                                    If Not objOptions Is Nothing Then
                                        If objOptions.OpensBlock Then
                                            mLocalRenderSourceCode.CurrentIndentLevel = mLocalRenderSourceCode.CurrentIndentLevel + 1
                                        Else
                                            If objOptions.ClosesAndOpensBlock Then
                                                mLocalRenderSourceCode.CurrentIndentLevel = mLocalRenderSourceCode.CurrentIndentLevel + 1
                                            End If
                                        End If
                                    End If
                                    Exit Do

                                Case FormatCommand.ItemKind.Assignment
                                    m_fnt = GetStyle3(CType(57, enFonts))
                                    objRender = RenderText(node.Title, m_fnt)

                                ' The comment's first node is drawn in style 26 and the following
                                ' nodes in style 1 until an EndBlock, Tab or Directive. Only
                                ' EndBlock passes True to WriteHeaderLine. The outer loop then
                                ' fetches the node after that terminator and carries on.
                                Case FormatCommand.ItemKind.Comment
                                    m_fnt = GetStyle3(CType(26, enFonts))
                                    objRender = RenderText(node.Title, m_fnt)
                                    m_fnt = GetStyle3(CType(1, enFonts))
                                    Do While True
                                        node = FetchNextItem(colItems, intIndex)
                                        If node.ItemKind = FormatCommand.ItemKind.EndBlock Or node.ItemKind = FormatCommand.ItemKind.Tab Or node.ItemKind = FormatCommand.ItemKind.Directive Then
                                            WriteHeaderLine(node.ItemKind = FormatCommand.ItemKind.EndBlock)
                                            Exit Do
                                        End If
                                        objRender = RenderText(node.Title, m_fnt)
                                    Loop

                                Case FormatCommand.ItemKind.EndOfItems
                                    objRender = RenderText(node.Title, m_fnt)

                                Case FormatCommand.ItemKind.Token9
                                    m_fnt = GetStyle3(CType(26, enFonts))
                                    objRender = RenderText(node.Title, m_fnt)

                                ' With blnCollapse set, the title is drawn one character at a time
                                ' in style 5. Titles containing the three markers tested earlier
                                ' first start a new page and draw the line number there. The image
                                ' step below runs whether or not blnCollapse is set.
                                Case FormatCommand.ItemKind.EndOfInput
                                    strTitle = ""
                                    If blnCollapse Then
                                        strTitle = node.Title
                                        strTitle = Replace(strTitle, StringTable.ReadString(465), "")
                                        If FormatCommand.ContainsText(strTitle, StringTable.ReadString(72705)) Or FormatCommand.ContainsText(strTitle, StringTable.ReadString(72728)) Or FormatCommand.ContainsText(strTitle, StringTable.ReadString(72749)) Then
                                            mLocalRenderSourceCode.NewPage()
                                            RenderLineNumber(True)
                                        End If
                                        m_fnt = GetStyle3(CType(5, enFonts))
                                        If node.Title <> "" Then
                                            chrTitle = node.Title.ToCharArray()
                                            For i = 0 To chrTitle.Length - 1
                                                objRender = RenderText(CStr(chrTitle(i)), m_fnt)
                                            Next
                                        End If
                                    End If

                                    If FormatCommand.ContainsText(node.Title, StringTable.ReadString(72797)) Then
                                        ' The image path is the text after 72806, then after
                                        ' 72817, then before 110. One leading and one trailing
                                        ' 67715 are removed, and the result is joined to
                                        ' ImageFolder with a single 1236 between them.
                                        strImagePath = FormatCommand.GetTextBefore(FormatCommand.GetTextAfter(FormatCommand.GetTextAfter(node.Title, StringTable.ReadString(72806)), StringTable.ReadString(72817)), StringTable.ReadString(110))

                                        If FormatCommand.StartsWithIgnoreCase(strImagePath, StringTable.ReadString(67715)) Then
                                            strImagePath = FormatCommand.GetTextAfter(strImagePath, StringTable.ReadString(67715))
                                        End If
                                        If FormatCommand.EndsWithText(strImagePath, StringTable.ReadString(67715)) Then
                                            strImagePath = FormatCommand.GetTextBefore(strImagePath, StringTable.ReadString(67715))
                                        End If

                                        If FormatCommand.Options.PrintOptions.ImageFolder.EndsWith(StringTable.ReadString(1236)) Then
                                            strImagePath = FormatCommand.Options.PrintOptions.ImageFolder & strImagePath
                                        Else
                                            strImagePath = FormatCommand.Options.PrintOptions.ImageFolder & StringTable.ReadString(1236) & strImagePath
                                        End If

                                        ' A path that does not exist is skipped without rendering
                                        ' anything. An Alignment outside the three cases leaves
                                        ' alignment at the zero value of FlowAlignEnum.
                                        If System.IO.File.Exists(strImagePath) Then
                                            mLocalRenderSourceCode.FinaliseSourceCodeLines()
                                            Select Case FormatCommand.Options.PrintOptions.Alignment
                                                Case FormatCommand.ReferenceKind.Center
                                                    alignment = FlowAlignEnum.Center
                                                Case FormatCommand.ReferenceKind.Left
                                                    alignment = FlowAlignEnum.Near
                                                Case FormatCommand.ReferenceKind.Right
                                                    alignment = FlowAlignEnum.Far
                                            End Select
                                            mLocalRenderSourceCode.RenderImage(strImagePath, alignment)
                                        End If
                                    End If

                                Case FormatCommand.ItemKind.Label2
                                    m_fnt = GetStyle3(CType(28, enFonts))
                                    objRender = RenderText(node.Title, m_fnt)

                                Case FormatCommand.ItemKind.Other
                                    m_fnt = GetStyle3(CType(24, enFonts))
                                    objRender = RenderText(node.Title, m_fnt)

                                ' A token found by Settings.Find for this markup kind is drawn in
                                ' style 23, unless the current return-value node's Title is 1239
                                ' or 71017. Every other token is drawn in style 22 and added to
                                ' the index.
                                Case FormatCommand.ItemKind.Operator
                                    If FormatCommand.Settings.Find(node.Title, kind) And mclsCurrentMethodReturnValue.Title <> StringTable.ReadString(1239) And mclsCurrentMethodReturnValue.Title <> StringTable.ReadString(71017) Then
                                        m_fnt = GetStyle3(CType(23, enFonts))
                                        objRender = RenderText(node.Title, m_fnt)
                                    Else
                                        m_fnt = GetStyle3(CType(22, enFonts))
                                        objRender = RenderText(node.Title, m_fnt)
                                        mIndexBuilder.AddEntry(node.Title, objRender)
                                    End If

                                Case FormatCommand.ItemKind.Link2
                                    m_fnt = GetStyle3(CType(22, enFonts))
                                    objRender = RenderText(node.Title, m_fnt)
                                    mIndexBuilder.AddEntry(node.Title, objRender)

                                Case FormatCommand.ItemKind.Keyword
                                    m_fnt = GetStyle3(CType(25, enFonts))
                                    objRender = RenderText(node.Title, m_fnt)

                                Case FormatCommand.ItemKind.Whitespace
                                    m_fnt = GetStyle3(CType(1, enFonts))
                                    objRender = RenderText(node.Title, m_fnt)

                                ' Unlisted kinds use style 22 and draw nothing when the title is
                                ' empty.
                                Case Else
                                    m_fnt = GetStyle3(CType(22, enFonts))
                                    If node.Title <> "" Then
                                        objRender = RenderText(node.Title, m_fnt)
                                    End If

                            End Select

                            buf = StringTable.ReadString(72768)
                            node = FetchNextItem(colItems, intIndex)

                        Loop

                    End If

                End If

            Catch ex As Exception

                ' Errors are logged with buf and swallowed. A line that fails partway stays partly
                ' rendered.
                Call FormatCommand.LogError(ex, buf)

            End Try

        End Sub

        ''' <summary>
        ''' Drops the references to the analyser and the shared parser only when disposing is True.
        ''' disposedValue is set in either case, so later calls do nothing.
        ''' </summary>
        Protected Overridable Sub DisposeResources(ByVal disposing As Boolean)
            If Not disposedValue Then
                If disposing Then
                    mConnectionAnalyser = Nothing
                    mParser = Nothing
                End If
            End If
            disposedValue = True
        End Sub

        ''' <summary>
        ''' Calls the release step with disposing True and tells the garbage collector not to run a
        ''' finalizer for this object.
        ''' </summary>
        Friend Sub Dispose() Implements IDisposable.Dispose
            DisposeResources(True)
            GC.SuppressFinalize(Me)
        End Sub

    End Class

End Namespace
