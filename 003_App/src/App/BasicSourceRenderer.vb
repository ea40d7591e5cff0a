' Turns Visual Basic source lines into text and images in a C1 preview document, one RenderLine
' call per source line. RenderLine expands tabs, parks lines in pendingLines while a block comment
' is open, and replays that queue through FlushPendingLines before the next ordinary line. Each
' drawn line is tokenised by OutlineParser and checked by ConnectionAnalyser, which adjusts
' renderSource.CurrentIndentLevel before and after drawing. Text is then drawn either segment by
' segment from the editor colours of a CodeWindowRtfParser or token by token with one style per
' ItemKind, and some tokens are passed to IndexBuilder. State such as currentStyle,
' currentOutline, leadingSpaces, pendingLines and inBlockComment lasts between calls, so lines
' must arrive in source order; under Option Compare Text every = and <> on strings here ignores
' case.
Option Compare Text

Imports C1.C1Preview
Imports BelveNex.Outlines
Imports BelveNex.PrintPreview
Imports EnvDTE


Namespace App
''' <summary>
''' An instance keeps state from one line to the next, so a single renderer should be fed all lines
''' of one listing in order, with any queued lines flushed by a later RenderLine call.
''' </summary>
Friend Class BasicSourceRenderer
    Inherits OutlineRenderer
    Implements IDisposable

    #Region " Declarations "

    ''' <summary>
    ''' Each entry is one string made of lineNumber, element, kind and lineText, joined by the
    ''' ReadString(3272) separator. FlushPendingLines splits it on the same separator and reads
    ''' fields 0 to 3, so field 3 holds only the line text that comes before any separator inside
    ''' it.
    ''' </summary>
    Dim pendingLines As ArrayList = New ArrayList
    Dim extraLines As ArrayList = New ArrayList
    ''' <summary>
    ''' Copied from the block-comment parser after each queued line, so it decides whether the next
    ''' line is queued too; cleared as soon as a line is actually drawn.
    ''' </summary>
    Dim inBlockComment As Boolean
    Dim lineFlag As Boolean
    ''' <summary>
    ''' Keys are compared with FormatCommand.CurrentSourceLine, the current line number. A line
    ''' whose number is a key is analysed with isExpanded forced to True.
    ''' </summary>
    Dim labelEntries As New SortedList
    ''' <summary>
    ''' The number of leading ReadString(465) characters in the tab-expanded line, counted again for
    ''' every drawn line. Used to indent banners and to size the padding in plain-style drawing.
    ''' </summary>
    Dim leadingSpaces As Integer
    ''' <summary>
    ''' The outline whose key equals the current line number, or Nothing when there is none or no
    ''' outline list was given.
    ''' </summary>
    Dim currentOutline As BelveNex.Outlines.Outline
    ''' <summary>
    ''' The style of the last text drawn. It carries over to EndOfItems tokens and to the text after
    ''' a Comment token, and is reset to font 3 at the start of each line.
    ''' </summary>
    Dim currentStyle As C1.C1Preview.Style
    Dim progressForm As ProgressForm
    ''' <summary>
    ''' Text collected by ProcessCommentLine; an empty value means no comment is being collected.
    ''' </summary>
    Dim commentBuffer As String
    ''' <summary>
    ''' Receives AddEntry calls for Link2 tokens and for unmatched Operator tokens, each paired with
    ''' the render object just drawn.
    ''' </summary>
    Dim indexBuilder As IndexBuilder
    ''' <summary>
    ''' Shared by all ordinary lines; queued block-comment text is parsed by a fresh OutlineParser
    ''' instead, so its block state never leaks into this one.
    ''' </summary>
    Dim parser As OutlineParser
    ''' <summary>
    ''' Holds the indent level, the connection type of the current line and the IndentLeft flag, all
    ''' of which RenderLine changes as it draws.
    ''' </summary>
    Dim renderSource As S1RenderSourceCode
    ''' <summary>
    ''' The same list passed to the base class as expandIncludes, looked up with the integer line
    ''' number as key.
    ''' </summary>
    Dim outlines As SortedList 'HashTable<outlineName, Outline>
    ''' <summary>
    ''' Replaced by a new PrintNode before each line is drawn; the Operator branch checks its Title.
    ''' </summary>
    Dim previousNode As FormatCommand.PrintNode
    Dim connectionAnalyser As ConnectionAnalyser

    Private Const ClassName As String = "clsRenderBasic"

    #End Region

    #Region " Constructor "

    ''' <summary>
    ''' labels is stored by reference, not copied, so the LabelMap setter later clears and refills
    ''' the caller's own SortedList as well.
    ''' </summary>
    Friend Sub New( _
    ByVal form As ProgressForm, _
    ByRef source As S1RenderSourceCode, _
    ByRef labels As SortedList, _
    ByRef builder As IndexBuilder, _
    ByRef expandIncludes As SortedList)
        MyBase.New(source, form, expandIncludes)
        progressForm = form
        renderSource = source
        labelEntries = labels
        indexBuilder = builder
        outlines = expandIncludes
        lineFlag = False
        inBlockComment = False
        ' The analyser is created once and reused for every line, so it only sees each line's
        ' tokens through ParseTokensFromCursor.
        parser = New OutlineParser
        connectionAnalyser = New ConnectionAnalyser
    End Sub

    #End Region

    #Region " Process "

    '---------------------------------------------------------------------
    Private Function TryGetCommentTail( _
    ByVal text As String, _
    ByRef tail As String) As Boolean
        ' Returns True when text starts with ReadString(72826) and its ReadString(462) and
        ' ReadString(33077) characters are equal in number. Only the final count is checked, so a
        ' closer that comes before its opener still balances, e.g. one of each in either order
        ' gives depth 0.
        Dim result As Boolean
        Dim compact As String
        Dim chars As Char()
        ' compact is text without four string-table entries. It is used only to find the last
        ' closer, while the balance count runs over the full text.
        compact = text.Replace(StringTable.ReadString(465), "").Replace(StringTable.ReadString(3822), "").Replace(StringTable.ReadString(3272), "").Replace(StringTable.ReadString(10511), "")
        '
        chars = text.ToCharArray
        Dim index, depth As Integer
        Dim closePos As Integer
        depth = 0
        result = True
        ' A text without the leading marker returns False at once and leaves tail as the caller
        ' passed it.
        If text.StartsWith(StringTable.ReadString(72826)) Then
            For index = 0 To chars.Length - 1
                If chars(index) = StringTable.ReadString(462) Then
                    depth = depth + 1
                ElseIf chars(index) = StringTable.ReadString(33077) Then
                    depth = depth - 1
                End If
            Next
            If depth = 0 Then
                closePos = compact.LastIndexOf(StringTable.ReadString(33077))
                ' A closer at position 0, or none in compact, still returns True but leaves tail
                ' unchanged. ProcessCommentLine then sees its own initial empty tail.
                If closePos > 0 Then
                    If closePos + 1 < compact.Length Then
                        ' Example: for a compact value whose last closer is at index 5 of 9
                        ' characters, tail gets the 3 characters at indexes 6 to 8; a closer at
                        ' the very end gives an empty tail.
                        tail = compact.Substring(closePos + 1)
                    Else
                        tail = ""
                    End If
                End If
            Else
                result = False
            End If
        Else
            result = False
        End If
        Return result
    End Function
    '---------------------------------------------------------------------
    Private Sub FlushPendingLines( _
    ByVal includeOutlines As Boolean, _
    ByRef lines As ArrayList, _
    ByRef lineState As FormatCommand.SortOrder, _
    ByVal collapseEnabled As Boolean, _
    ByVal rtfParser As CodeWindowRtfParser)
        ' Replays the queued lines through RenderLine only when collapseEnabled is True. Otherwise
        ' they are dropped without being drawn, and in both cases the list is emptied. isExpanded
        ' and isEnabled are locals passed ByRef, so a change made while replaying one line carries
        ' into the next replayed line.
        Dim logText As String = ""
        Dim handled As Boolean
        Dim isReplay As Boolean
        Dim savedSourceLine, lineIndex As Integer
        Dim isEnabled As Boolean
        Dim isExpanded As Boolean
        Dim kind As Defaults.MarkupKind
        Dim element As EnvDTE.vsCMElement
        Dim suppressLineNumber As Boolean
        Dim lineText As String
        Dim parts() As String
        Dim index As Integer
        Try
            FormatCommand.Logger.BeginAction(StringTable.ReadString(72553), StringTable.ReadString(74526), "")
            '
            isReplay = True
            suppressLineNumber = False
            isEnabled = False
            isExpanded = False
            lineText = ""
            '
            savedSourceLine = FormatCommand.CurrentSourceLine
            handled = False
            '
            If collapseEnabled Then
                '
                If lines.Count > 0 Then
                    For index = 0 To lines.Count - 1
                        ' Fields follow the order written by RenderLine's queue step: 0 line
                        ' number, 1 element, 2 kind, 3 text.
                        parts = Split(lines.Item(index).ToString, StringTable.ReadString(3272))
                        '
                        element = parts(1)
                        kind = parts(2)
                        '
                        lineText = parts(3) & StringTable.ReadString(3272)
                        '
                        lineIndex = CInt(parts(0))
                        ' RenderLine treats CurrentSourceLine as the current line number, both for
                        ' the label lookup and for rtfParser.TryGetLineInfo. It must therefore point
                        ' at the replayed line until the loop ends, and it is restored afterwards.
                        FormatCommand.CurrentSourceLine = lineIndex
                        ' CurrentLineNumber follows the replayed line as well, and is restored
                        ' together with CurrentSourceLine after the loop.
                        FormatCommand.CurrentLineNumber = lineIndex
                        '
                        RenderLine(kind, lineIndex, lineText, element, _
                            "", isExpanded, isEnabled, suppressLineNumber, isReplay, includeOutlines, lineState, collapseEnabled, rtfParser)
                        '
                    Next
                    '
                    FormatCommand.CurrentSourceLine = savedSourceLine
                    FormatCommand.CurrentLineNumber = savedSourceLine
                    '
                End If
                '
            End If
            '
            If lines.Count > 0 Then
                ' lineState is cleared whenever the queue held anything, even when collapse is off
                ' and nothing was replayed, so a pending divider or page break is dropped in that
                ' case.
                lineState = FormatCommand.SortOrder.None2
            End If
            lines.Clear()
            '
        Catch ex As Exception
            ' An exception inside the loop skips both the restore of CurrentSourceLine and the
            ' Clear, so the line numbers stay at the failed line and the queue keeps its entries
            ' until the next flush.
            FormatCommand.LogError(ex, logText)
        End Try
    End Sub

    '---------------------------------------------------------------------
    Private Sub ProcessCommentLine( _
    ByVal text As String)
        ' tail starts empty on every call, so a TryGetCommentTail call that returns True without
        ' setting it counts as an empty tail below.
        Dim tail As String = ""
        Dim renderObj As C1.C1Preview.RenderObject
        ' The text is trimmed of FormatCommand.Separators, three string-table entries are removed
        ' and the result is lower-cased before any test, so all markers below are compared against
        ' that normalised form.
        text = _
            text.Trim(FormatCommand.Separators) _
                .Replace(StringTable.ReadString(465), "").Replace(StringTable.ReadString(10785), "") _
                .Replace(StringTable.ReadString(3822), "").ToLower
        '
        If commentBuffer = "" Then
            '
            If text.StartsWith(StringTable.ReadString(304)) Then
                ' Collecting starts only on a line that begins with ReadString(304); any other
                ' line is ignored while the buffer is empty.
                commentBuffer = text
            End If
        Else
            If ( _
            TryGetCommentTail(commentBuffer, tail) _
            And text.StartsWith(StringTable.ReadString(413)) _
            ) Then
                ' A balanced buffer followed by a line starting with ReadString(413) ends
                ' collecting and draws nothing.
                commentBuffer = ""
            ElseIf text = "" Then
            Else
                If TryGetCommentTail(commentBuffer, tail) Then
                    ' Only a balanced buffer with an empty tail draws padding of
                    ' Options.CommentIndent copies of ReadString(465). The buffer is cleared
                    ' either way once it balances.
                    If tail = "" Then
                        'output comment
                        renderObj = RenderText( _
                            StrDup(FormatCommand.Options.CommentIndent, StringTable.ReadString(465)), currentStyle)
                    End If
                    commentBuffer = ""
                Else
                    ' While the buffer does not balance, each non-empty line is appended to it
                    ' with no separator between them.
                    commentBuffer += text
                End If

            End If
            '
            If text.EndsWith(StringTable.ReadString(12872)) Then
                ' This test runs after the branches above, so a line ending with ReadString(12872)
                ' clears the buffer even right after its text was appended.
                commentBuffer = ""
            End If
        End If
    End Sub
    '---------------------------------------------------------------------
    Private Sub RenderIndentPadding( _
    ByVal text As String, _
    ByVal column As Integer, _
    ByVal level As Integer, _
    ByVal tabSize As Integer)
        ' Draws the part of column that goes beyond the indent already given by level tab stops.
        ' Example: column 10, level 2, tabSize 4 draws 10 - 8 = 2 copies of ReadString(465); a
        ' column of 8 or less draws nothing.
        Dim renderObj As C1.C1Preview.RenderObject
        If column > _
           (level * tabSize) Then
            renderObj = RenderText( _
                StrDup(column - _
                       (level * tabSize), StringTable.ReadString(465)), currentStyle)
        End If
    End Sub

    #End Region

    #Region " Setter only "

    '---------------------------------------------------------------------
    Friend WriteOnly Property LabelMap() As System.Collections.SortedList
        Set(ByVal Value As System.Collections.SortedList)
            ' If Value is the same SortedList instance as labelEntries, as it is when the
            ' constructor's labels list is passed back in, the Clear empties it and the loop
            ' copies nothing.
            labelEntries.Clear()
            For index As Integer = 0 To Value.Count - 1
                labelEntries.Add(Value.GetKey(index), Value.GetByIndex(index))
            Next
        End Set
    End Property

    #End Region

    #Region " RenderLine "

    ''' <summary>
    ''' Renders one source line, or queues it when it belongs to a block comment. Nothing at all
    ''' happens while FormatCommand.CancelRequested is True. lineState is reset to None2 once it has
    ''' been applied, and the caller sees that reset because the parameter is ByRef.
    ''' </summary>
    Friend Sub RenderLine( _
    ByVal kind As Defaults.MarkupKind, _
    ByVal lineNumber As Integer, _
    ByVal sourceText As String, _
    ByVal element As vsCMElement, _
    ByVal prefix As String, _
    ByRef isExpanded As Boolean, _
    ByRef isEnabled As Boolean, _
    ByVal suppressLineNumber As Boolean, _
    ByVal isReplay As Boolean, _
    ByVal includeOutlines As Boolean, _
    ByRef lineState As FormatCommand.SortOrder, _
    ByVal collapseEnabled As Boolean, _
    ByVal rtfParser As CodeWindowRtfParser)
        Dim tokenIndex As Integer
        Dim isBold As Boolean
        Dim imageAlign As C1.C1Preview.FlowAlignEnum
        Dim logText As String = ""
        Dim connectionChecked As Boolean
        Dim bannerText As String
        Dim isMatched As Boolean
        Dim chars As Char()
        Dim cursorPos As Double
        Dim charIndex As Integer
        Dim lineDone As Boolean
        Dim skipLine As Boolean
        Dim commentsDone As Boolean
        Dim lineOptions As RenderOptions
        Dim renderObj As C1.C1Preview.RenderObject
        Dim lineText As String
        Dim trimmedText As String
        Dim node As FormatCommand.PrintNode
        Dim tokens As ArrayList
        Dim compactText As String
        Dim commentParser As OutlineParser
        Dim commentChars As Char()
        Dim commentPos As Integer
        Dim parts() As String
        Dim pendingIndex As Integer
        Dim closerChars As Char()
        Dim closerPos As Integer
        Dim lineChars As Char()
        Dim linePos As Integer
        Dim background As String
        Dim segmentText As String
        Dim foreground As String
        Dim startColumn As Integer
        Dim segmentIndex As Integer
        Dim rtfFont As clsFontItem
        Dim segmentTokens As ArrayList
        Dim segmentChars As Char()
        Dim segmentPos As Integer
        Dim indentText As String
        Dim padding As String
        Dim printText As String
        Dim imagePath As String
        Dim imageText As String
        Dim firstToken As String
        Try
            FormatCommand.Logger.BeginAction(StringTable.ReadString(72553), StringTable.ReadString(3836), "")
            '
            tokens = New ArrayList
            bannerText = ""
            lineOptions = Nothing
            renderObj = Nothing
            lineText = ""
            trimmedText = ""
            ProcessMessages()
            skipLine = False
            lineDone = False
            ' A cancelled run returns without queueing, flushing or changing lineState.
            If Not (FormatCommand.CancelRequested) Then
                '
                Select Case kind
                    Case 1
                        lineText = FormatCommand.ExpandTabs(sourceText, FormatCommand.Options.TabSize, Defaults.MarkupKind.Text2)
                    Case 5
                        lineText = FormatCommand.ExpandTabs(sourceText, FormatCommand.Options.SecondTabSize, Defaults.MarkupKind.Text2)
                    Case 8
                        lineText = FormatCommand.ExpandTabs(sourceText, FormatCommand.Options.ThirdTabSize, Defaults.MarkupKind.Text2)
                End Select
                '
                currentStyle = GetStyle3(CType(3, enFonts))
                If Not (isReplay) Then
                    trimmedText = lineText.Trim
                    ' While a block comment is open, every line is queued no matter what it starts
                    ' with; a line starting with ReadString(38835) is queued even when no block is
                    ' open.
                    If inBlockComment OrElse trimmedText.StartsWith(StringTable.ReadString(38835)) Then
                        pendingLines.Add( _
                            lineNumber & StringTable.ReadString(3272) & _
                            element & StringTable.ReadString(3272) & _
                            kind & StringTable.ReadString(3272) & _
                            lineText)
                        '
                        trimmedText = ""
                        For pendingIndex = 0 To pendingLines.Count - 1
                            parts = Split(pendingLines.Item(pendingIndex).ToString, StringTable.ReadString(3272))
                            trimmedText &= parts(3) & StringTable.ReadString(3272)
                        Next
                        '
                        commentChars = trimmedText.ToCharArray
                        commentPos = 0
                        commentParser = New OutlineParser
                        commentParser.Parse( _
                            kind, commentChars, _
                            commentPos, tokens, _
                            isExpanded, isEnabled, _
                            element, includeOutlines, _
                            currentOutline, renderSource.CurrentIndentLevel, renderSource.IndentSize)
                        inBlockComment = commentParser.InBlockComment
                        '
                        Exit Sub
                        '
                    ElseIf trimmedText.StartsWith(StringTable.ReadString(38830)) Then
                        pendingLines.Add( _
                            lineNumber & StringTable.ReadString(3272) & _
                            element & StringTable.ReadString(3272) & _
                            kind & StringTable.ReadString(3272) & _
                            lineText)
                        Exit Sub
                    End If
                End If
                ' Queued lines are drawn before the current one so the output keeps source order;
                ' a replayed line skips this to avoid flushing inside a flush.
                If Not (isReplay) Then _
                    FlushPendingLines( _
                        includeOutlines, pendingLines, _
                        lineState, collapseEnabled, rtfParser)
                '
                inBlockComment = False
                leadingSpaces = 0
                ' Mid past the end of the string returns an empty string, so the loop stops at the
                ' first other character or at the end. Example: two leading ReadString(465)
                ' characters give 2.
                While Mid(lineText, leadingSpaces + 1, 1) = StringTable.ReadString(465) And lineText.Length > 0
                    leadingSpaces += 1
                End While
                If outlines Is Nothing Then
                    currentOutline = Nothing
                ElseIf outlines.ContainsKey(lineNumber) Then
                    currentOutline = outlines.Item(lineNumber)
                Else
                    currentOutline = Nothing
                End If
                ' The line number is left out when the line, without its ReadString(465)
                ' characters, contains any of three string-table entries. The EndOfInput branch
                ' checks the same three entries before starting a new page.
                compactText = lineText.Replace(StringTable.ReadString(465), "")
                If FormatCommand.ContainsText(compactText, StringTable.ReadString(72705)) Or _
                   FormatCommand.ContainsText(compactText, StringTable.ReadString(72728)) Or _
                   FormatCommand.ContainsText(compactText, StringTable.ReadString(72749)) _
                Then
                ElseIf Not suppressLineNumber Then
                    RenderLineNumber(True)
                End If
                ' The pending state is applied once: an entry Alignment of 2 draws a divider and 3
                ' starts a new page. The reset below keeps it from repeating on the next line.
                Select Case FormatCommand.Options.Entries(lineState).Alignment
                    Case 2
                        DrawOutlineDivider(lineState, leadingSpaces, currentOutline)
                    Case 3
                        With renderSource
                            BeginNewPage()
                        End With
                End Select
                'Finally set current line state information
                lineState = FormatCommand.SortOrder.None2
                '
                If ShouldHideOutline(currentOutline) Then
                    bannerText = currentOutline.BannerText
                    ' In that special case ReadString(72696) is appended to the real line, which
                    ' is then parsed normally rather than replaced.
                    If bannerText.Equals(StringTable.ReadString(72689)) Then
                        bannerText = StringTable.ReadString(72696)
                        lineText &= StringTable.ReadString(72696)
                        '
                        closerChars = lineText.ToCharArray
                        closerPos = 0
                        parser.Parse( _
                           kind, closerChars, _
                           closerPos, tokens, _
                           isExpanded, isEnabled, _
                           element, includeOutlines, _
                           currentOutline, renderSource.CurrentIndentLevel, renderSource.IndentSize)
                        '
                    Else

                        ' The banner is indented one column less than the source line. Example:
                        ' leadingSpaces 4 gives 3 spaces from Space(), while 0 or 1 gives none.
                        If leadingSpaces > 1 Then
                            lineText = System.String.Concat(Space(leadingSpaces - 1), bannerText)
                        Else
                            lineText = bannerText
                        End If
                        ' Two tokens are built by hand: an Assignment that carries the banner,
                        ' drawn in style 57, then an EndBlock that ends the line and restores the
                        ' indent.
                        node = New FormatCommand.PrintNode
                        node.Title = lineText
                        node.ItemKind = FormatCommand.ItemKind.Assignment
                        node.IsExpanded = False
                        node.IsEnabled = False
                        tokens.Add(node)
                        node = New FormatCommand.PrintNode
                        node.Title = ""
                        node.ItemKind = FormatCommand.ItemKind.EndBlock
                        node.IsExpanded = False
                        node.IsEnabled = False
                        tokens.Add(node)
                        tokens.TrimToSize()
                        '
                    End If
                Else
                    ' TrimStart with an empty array removes leading white space. A blank line is
                    ' parsed as the ReadString(72858) characters instead, and the parser never
                    ' sees the indentation, which is drawn separately.
                    If String.IsNullOrEmpty(lineText.TrimStart(New Char() {})) Then
                        lineChars = StringTable.ReadString(72858).ToCharArray
                    Else
                        lineChars = lineText.TrimStart(New Char() {}).ToCharArray
                    End If
                    linePos = 0
                    parser.Parse( _
                        kind, lineChars, _
                        linePos, tokens, _
                        isExpanded, isEnabled, _
                        element, includeOutlines, _
                        currentOutline, renderSource.CurrentIndentLevel, renderSource.IndentSize)
                    '
                End If
                '
                If Not FormatCommand.Options.CollapseSettings.Enabled Then
                    ' With collapsing turned off, leading EndOfItems tokens are skipped. If the
                    ' first other token is EndOfInput, the line is not drawn at all and no line
                    ' end is written.
                    tokenIndex = -1
                    While True
                        node = FetchNextItem(tokens, tokenIndex)
                        If Not (node.ItemKind = FormatCommand.ItemKind.EndOfItems) Then
                            If node.ItemKind = FormatCommand.ItemKind.EndOfInput Then
                                Exit Sub
                            End If
                            Exit While
                        End If
                    End While
                End If
                connectionChecked = False
                commentsDone = False
                ' -1 is passed to the analyser as the starting cursor position.
                cursorPos = -1.0
                '
                If Len(lineText) = 0 Then
                    lineText = StringTable.ReadString(3272)
                End If
                If Not (skipLine) Then
                    If Not (connectionAnalyser Is Nothing) Then
                        If Not (connectionChecked) Then
                            If Not (ShouldHideOutline(currentOutline)) Then
                                connectionChecked = True
                                ' The default is None, which is used when no options come back.
                                ' OpensBlock gives Open, ClosesAndOpensBlock OpenClose and
                                ' ClosesBlock Close. ClosesAndOpensBlock and ClosesBlock also lower
                                ' the indent level for this line. After drawing, OpensBlock and
                                ' ClosesAndOpensBlock raise it again, so across the line the net
                                ' change is +1 for OpensBlock, 0 for ClosesAndOpensBlock and -1 for
                                ' ClosesBlock.
                                renderSource.CurrentLineConnectionType = BasPrintPreviewMain.LineConnectionType.None
                                ' The label lookup uses CurrentSourceLine rather than the
                                ' lineNumber parameter. Because isExpanded is ByRef, forcing it to
                                ' True is also seen by the caller and by later replayed lines.
                                If labelEntries.ContainsKey(FormatCommand.CurrentSourceLine) Then
                                    isExpanded = True
                                End If
                                ' The analyser reads from tokenIndex, which is either -1 or the
                                ' position reached by the skip loop above.
                                lineOptions = connectionAnalyser.ParseTokensFromCursor(kind, tokens, tokenIndex, cursorPos, isExpanded)
                                If Not (lineOptions Is Nothing) Then
                                    If lineOptions.OpensBlock Then
                                        renderSource.CurrentLineConnectionType = BasPrintPreviewMain.LineConnectionType.Open
                                    ElseIf lineOptions.ClosesAndOpensBlock Then
                                        renderSource.CurrentLineConnectionType = BasPrintPreviewMain.LineConnectionType.OpenClose
                                        renderSource.CurrentIndentLevel -= 1
                                    ElseIf lineOptions.ClosesBlock Then
                                        renderSource.CurrentLineConnectionType = BasPrintPreviewMain.LineConnectionType.Close
                                        renderSource.CurrentIndentLevel -= 1
                                    End If
                                End If
                            End If
                        End If
                    End If
                    ' Drawing restarts from the first token, however far the analyser or the skip
                    ' loop went.
                    tokenIndex = -1
                    previousNode = New FormatCommand.PrintNode
                    renderSource.IndentLeft = False
                    logText = StringTable.ReadString(72768)
                    ' The first token is fetched here; the plain-style loop below starts with this
                    ' node and does not fetch it again.
                    node = FetchNextItem(tokens, tokenIndex)
                    firstToken = node.Title
                    ' IndentLeft is set only when the first token's Title equals one of two
                    ' string-table entries, and is cleared for every other line.
                    If firstToken = StringTable.ReadString(356) _
                    OrElse firstToken = StringTable.ReadString(583) Then
                        renderSource.IndentLeft = True
                    End If
                    If (FormatCommand.UseEditorColors) Then
                        segmentIndex = 0
                        foreground = ""
                        background = ""
                        startColumn = 0
                        segmentText = ""
                        ' One font item is reused and changed for each segment, so its colours and
                        ' bold flag stay set from the previous segment or line until they are
                        ' overwritten.
                        rtfFont = FormatCommand.Options.Fonts.CurrentFontItems.Font(CType(61, enFonts))
                        If ShouldHideOutline(currentOutline) Then
                            ' A hidden outline in editor-colour mode is drawn in style 4 as one
                            ' piece, with separators removed and the ends trimmed, and its colour
                            ' segments are not read.
                            segmentText = lineText.Replace(StringTable.ReadString(3272), "").Trim
                            currentStyle = GetStyle3(CType(4, enFonts))
                            renderObj = RenderText(segmentText, currentStyle)
                        Else
                            ' Keyed by CurrentSourceLine, so replayed lines depend on
                            ' FlushPendingLines setting it to their own line number.
                            While rtfParser.TryGetLineInfo(FormatCommand.CurrentSourceLine, segmentIndex, startColumn, segmentText, foreground, background, isBold)
                                With rtfFont
                                    .Foreground = foreground
                                    .Background = background
                                    .Bold = isBold
                                End With
                                Me.currentStyle = Me.GetStyle4(rtfFont, _
                                    FormatCommand.Options.Fonts.ColorMode)
                                ' GetStyle4 can return Nothing, and font 3 is then used for that
                                ' segment.
                                If Me.currentStyle Is Nothing Then
                                    Me.currentStyle = _
                                        Me.GetStyle3(CType(3, enFonts))
                                End If
                                'Pad with proper white spaces if necessary
                                If segmentIndex = 0 Then
                                    indentText = ""
                                    If renderSource.CurrentIndentLevel > 0 Then
                                        ' The indent width per level is the larger of the editor's
                                        ' dominant indent and Options.TabSize. Example: level 2
                                        ' with TabSize 4 and dominant indent 2 gives 8 columns.
                                        If rtfParser.FindDominantIndent() > _
                                        FormatCommand.Options.TabSize Then
                                            indentText = StringTable.ReadString(465).PadLeft( _
                                                renderSource.CurrentIndentLevel * rtfParser.FindDominantIndent())
                                        Else
                                            indentText = StringTable.ReadString(465).PadLeft( _
                                                renderSource.CurrentIndentLevel * FormatCommand.Options.TabSize)
                                        End If
                                    End If

                                    ' The first segment loses its leading columns, either
                                    ' indentText.Length characters when it starts at or beyond the
                                    ' indent, or startColumn characters otherwise. Example:
                                    ' startColumn 8 with an 8-column indent cuts 8 characters.
                                    If startColumn >= indentText.Length _
                                    And indentText.Length > 0 _
                                    And indentText.Length <= segmentText.Length Then
                                        segmentText = segmentText.Substring(indentText.Length)
                                    ElseIf startColumn > 0 _
                                    And startColumn <= segmentText.Length Then
                                        segmentText = segmentText.Substring( _
                                                startColumn)
                                    End If
                                End If
                                '
                                rtfParser.Column = 0
                                segmentChars = segmentText.ToCharArray
                                segmentPos = 0
                                segmentTokens = _
                                   New ArrayList
                                ' Each segment is parsed again with the three-argument overload,
                                ' apart from the whole-line tokens.
                                parser.Parse( _
                                       segmentChars, segmentPos, segmentTokens)
                                '
                                tokenIndex = -1
                                node = _
                                   FetchNextItem(segmentTokens, tokenIndex)
                                ' The segment's tokens are drawn in the chosen style until a
                                ' Directive token, which is drawn too and ends the segment.
                                While True
                                    Select Case node.ItemKind
                                        Case FormatCommand.ItemKind.Directive
                                            renderObj = RenderText( _
                                              node.Title, _
                                              currentStyle)
                                            Exit While
                                        Case Else
                                            renderObj = RenderText( _
                                               node.Title, _
                                               currentStyle)
                                            node = _
                                                FetchNextItem(segmentTokens, tokenIndex)
                                    End Select
                                End While
                                ' Only for the first segment of a non-replayed line, the
                                ' whole-line tokens are walked. Each Link2 is indexed against the
                                ' object drawn last, not against its own text, and the first
                                ' Directive, EndBlock or Tab token's Title is drawn.
                                If Not isReplay And segmentIndex = 0 Then
                                    tokenIndex = -1
                                    node = FetchNextItem(tokens, tokenIndex)
                                    While True
                                        Select Case node.ItemKind
                                            Case FormatCommand.ItemKind.Directive, _
                                                 FormatCommand.ItemKind.EndBlock, _
                                                 FormatCommand.ItemKind.Tab
                                                renderObj = RenderText(node.Title, currentStyle)
                                                Exit While
                                            Case FormatCommand.ItemKind.Link2
                                                indexBuilder.AddEntry(node.Title, renderObj)
                                        End Select
                                        node = FetchNextItem(tokens, tokenIndex)
                                    End While
                                End If
                                segmentIndex += 1
                            End While
                        End If
                        ' In editor-colour mode the line end is written once, after all segments,
                        ' and the indent lowered before drawing is restored here.
                        WriteHeaderLine(True)
                        If Not (lineOptions Is Nothing) Then
                            If lineOptions.OpensBlock Then
                                renderSource.CurrentIndentLevel += 1
                            ElseIf lineOptions.ClosesAndOpensBlock Then
                                renderSource.CurrentIndentLevel += 1
                            End If
                        End If
                    Else
                        currentStyle = GetStyle3(CType(3, enFonts))
                        ' Only indentation beyond the block level is drawn. Example: leadingSpaces
                        ' 10, level 2, TabSize 4 pads 10 - 8 = 2 characters, while leadingSpaces 6
                        ' pads nothing.
                        If (leadingSpaces > 0) Then
                            padding = ""
                            If renderSource.CurrentIndentLevel > 0 Then
                                padding = StringTable.ReadString(465).PadLeft( _
                                    renderSource.CurrentIndentLevel * FormatCommand.Options.TabSize)
                            End If

                            If leadingSpaces - padding.Length > 0 Then
                                padding = StringTable.ReadString(465).PadLeft(leadingSpaces - padding.Length)
                            Else
                                padding = ""
                            End If
                            renderObj = RenderText(padding, currentStyle)
                        End If
                        ' The loop ends only on a Directive, EndBlock or Tab token; every other
                        ' kind is drawn and the next token is fetched.
                        While True
                            trimmedText = node.Title
                            If node.IsEnabled Then isExpanded = True
                            ' isExpanded ends up as the IsExpanded of the last token handled, and
                            ' that value reaches the caller through the ByRef parameter.
                            isExpanded = node.IsExpanded
                            Select Case node.ItemKind
                                ' A Directive item stops the line without writing a line end or
                                ' restoring the indent.
                                Case FormatCommand.ItemKind.Directive
                                    Exit While
                                Case FormatCommand.ItemKind.EndBlock, FormatCommand.ItemKind.Tab
                                    ' Of EndBlock and Tab, only EndBlock writes the line end. Both
                                    ' restore the indent level lowered for OpensBlock or
                                    ' ClosesAndOpensBlock.
                                    If node.ItemKind = FormatCommand.ItemKind.EndBlock Then
                                        WriteHeaderLine(True)
                                    End If
                                    If Not (lineOptions Is Nothing) Then
                                        If lineOptions.OpensBlock Then
                                            renderSource.CurrentIndentLevel += 1
                                        ElseIf lineOptions.ClosesAndOpensBlock Then
                                            renderSource.CurrentIndentLevel += 1
                                        End If
                                    End If
                                    Exit While
                                ' Assignment tokens, including the banner token built above, use
                                ' font 57.
                                Case FormatCommand.ItemKind.Assignment
                                    currentStyle = GetStyle3(CType(57, enFonts))
                                    renderObj = RenderText( _
                                      node.Title, _
                                      currentStyle)
                                Case FormatCommand.ItemKind.Comment
                                    currentStyle = GetStyle3(CType(26, enFonts))
                                    renderObj = RenderText( _
                                       node.Title, _
                                       currentStyle)
                                    currentStyle = GetStyle3(CType(1, enFonts))
                                    ' The rest of the line is drawn in style 1 up to an EndBlock,
                                    ' Tab or Directive token. That token is consumed here, so the
                                    ' outer loop continues after it and never takes the EndBlock/Tab
                                    ' branch for it; for EndBlock and Tab the indent level is
                                    ' restored here instead.
                                    While True
                                        node = FetchNextItem(tokens, tokenIndex)
                                        If node.ItemKind = FormatCommand.ItemKind.EndBlock Or _
                                           node.ItemKind = FormatCommand.ItemKind.Tab Or _
                                           node.ItemKind = FormatCommand.ItemKind.Directive Then
                                            ' WriteHeaderLine gets True only for EndBlock; a Tab
                                            ' or Directive that closes the comment run passes
                                            ' False.
                                            Me.WriteHeaderLine(node.ItemKind = FormatCommand.ItemKind.EndBlock)
                                            If Not (lineOptions Is Nothing) And node.ItemKind <> FormatCommand.ItemKind.Directive Then
                                                If lineOptions.OpensBlock Then
                                                    renderSource.CurrentIndentLevel += 1
                                                ElseIf lineOptions.ClosesAndOpensBlock Then
                                                    renderSource.CurrentIndentLevel += 1
                                                End If
                                            End If
                                            Exit While
                                        End If
                                        renderObj = RenderText( _
                                           node.Title, _
                                           currentStyle)
                                    End While
                                ' An EndOfItems item keeps whatever style the previous token set.
                                Case FormatCommand.ItemKind.EndOfItems
                                    renderObj = RenderText( _
                                      node.Title, _
                                      currentStyle)
                                ' Token9 uses the same font 26 as Comment but, unlike Comment,
                                ' does not switch the rest of the line to style 1.
                                Case FormatCommand.ItemKind.Token9
                                    currentStyle = GetStyle3(CType(26, enFonts))
                                    renderObj = RenderText( _
                                      node.Title, _
                                      currentStyle)
                                ' EndOfInput does not stop the loop; drawing carries on with the
                                ' next token after this branch.
                                Case FormatCommand.ItemKind.EndOfInput
                                    printText = ""
                                    ' With collapsing on, the token's text starts a new page and a
                                    ' new line number when it contains one of the three page-break
                                    ' entries, and is then drawn one character at a time in style
                                    ' 5.
                                    If collapseEnabled Then
                                        printText = node.Title
                                        printText = _
                                           Replace(printText, StringTable.ReadString(465), "", 1, -1, CompareMethod.Text)
                                        If FormatCommand.ContainsText(printText, StringTable.ReadString(72705)) Or _
                                           FormatCommand.ContainsText(printText, StringTable.ReadString(72728)) Or _
                                           FormatCommand.ContainsText(printText, StringTable.ReadString(72749)) Then
                                            BeginNewPage()
                                            RenderLineNumber(True)
                                        End If
                                        currentStyle = GetStyle3(CType(5, enFonts))
                                        If Not (node.Title = "") Then
                                            chars = node.Title.ToCharArray
                                            For charIndex = 0 To chars.Length - 1
                                                renderObj = RenderText(chars(charIndex), currentStyle)
                                            Next
                                        End If
                                    End If
                                    ' The image path is the text after ReadString(72806), then
                                    ' after ReadString(72817), then before ReadString(110), with
                                    ' ReadString(67715) trimmed from both ends. This part runs
                                    ' whether or not collapsing is on.
                                    If FormatCommand.ContainsText(node.Title, StringTable.ReadString(72797)) Then
                                        imagePath = ""
                                        imageText = ""
                                        imageText = node.Title
                                        imageText = imageText.Replace(StringTable.ReadString(465), "")
                                        imagePath = FormatCommand.GetTextBefore( _
                                            FormatCommand.GetTextAfter( _
                                                FormatCommand.GetTextAfter(node.Title, StringTable.ReadString(72806)), _
                                                StringTable.ReadString(72817)), _
                                            StringTable.ReadString(110))
                                        If FormatCommand.StartsWithIgnoreCase(imagePath, StringTable.ReadString(67715)) Then
                                            imagePath = FormatCommand.GetTextAfter(imagePath, StringTable.ReadString(67715))
                                        End If
                                        If FormatCommand.EndsWithText(imagePath, StringTable.ReadString(67715)) Then
                                            imagePath = FormatCommand.GetTextBefore(imagePath, StringTable.ReadString(67715))
                                        End If
                                        ' The ReadString(1236) entry is placed between folder and
                                        ' name only when the folder does not already end with it,
                                        ' so it never appears twice.
                                        If FormatCommand.Options.PrintOptions.ImageFolder.EndsWith(StringTable.ReadString(1236)) Then
                                            imagePath = _
                                                FormatCommand.Options.PrintOptions.ImageFolder & imagePath
                                        Else
                                            imagePath = _
                                                FormatCommand.Options.PrintOptions.ImageFolder & StringTable.ReadString(1236) & imagePath
                                        End If
                                        ' A missing file is skipped without drawing anything;
                                        ' otherwise the source lines drawn so far are finalised
                                        ' before the image.
                                        If System.IO.File.Exists(imagePath) Then
                                            renderSource.FinaliseSourceCodeLines()
                                            ' Alignment values 1, 2 and 3 are cast to the
                                            ' FlowAlignEnum value with the same number; any other
                                            ' value leaves imageAlign at its default.
                                            Select Case FormatCommand.Options.PrintOptions.Alignment
                                                Case 2
                                                    imageAlign = CType(2, C1.C1Preview.FlowAlignEnum)
                                                Case 1
                                                    imageAlign = CType(1, C1.C1Preview.FlowAlignEnum)
                                                Case 3
                                                    imageAlign = CType(3, C1.C1Preview.FlowAlignEnum)
                                            End Select
                                            renderSource.RenderImage(imagePath, imageAlign)
                                        End If
                                    End If
                                Case FormatCommand.ItemKind.Label2
                                    currentStyle = GetStyle3(CType(28, enFonts))
                                    renderObj = RenderText( _
                                       node.Title, _
                                       currentStyle)
                                Case FormatCommand.ItemKind.Other
                                    currentStyle = GetStyle3(CType(24, enFonts))
                                    renderObj = RenderText( _
                                       node.Title, _
                                       currentStyle)
                                Case FormatCommand.ItemKind.[Operator]
                                    isMatched = False
                                    ' An operator found in Settings for this kind draws in font 23
                                    ' and is not indexed, unless the previous node's Title is one
                                    ' of two entries. Every other operator draws in font 22 and is
                                    ' indexed.
                                    If FormatCommand.Settings.Find(node.Title, kind) _
                                       And previousNode.Title <> StringTable.ReadString(1239) _
                                       And previousNode.Title <> StringTable.ReadString(71017) Then
                                        currentStyle = GetStyle3(CType(23, enFonts))
                                        renderObj = RenderText( _
                                          node.Title, _
                                          currentStyle)
                                    Else
                                        currentStyle = GetStyle3(CType(22, enFonts))
                                        renderObj = RenderText( _
                                           node.Title, _
                                           currentStyle)
                                        indexBuilder.AddEntry( _
                                           node.Title, _
                                           renderObj)
                                    End If
                                Case FormatCommand.ItemKind.Link2
                                    currentStyle = GetStyle3(CType(22, enFonts))
                                    renderObj = RenderText( _
                                       node.Title, _
                                       currentStyle)
                                    ' A Link2 item is always indexed.
                                    indexBuilder.AddEntry( _
                                       node.Title, _
                                       renderObj)
                                Case FormatCommand.ItemKind.Keyword
                                    currentStyle = GetStyle3(CType(25, enFonts))
                                    renderObj = RenderText( _
                                       node.Title, _
                                       currentStyle)
                                Case FormatCommand.ItemKind.Whitespace
                                    currentStyle = GetStyle3(CType(1, enFonts))
                                    renderObj = RenderText( _
                                      node.Title, _
                                      currentStyle)
                                Case Else
                                    ' Any unlisted token kind draws in font 22, and empty titles
                                    ' draw nothing.
                                    currentStyle = GetStyle3(CType(22, enFonts))
                                    If Not (node.Title = "") Then
                                        renderObj = RenderText(node.Title, currentStyle)
                                    End If
                            End Select
                            '
                            logText = StringTable.ReadString(72768)
                            node = FetchNextItem(tokens, tokenIndex)
                        End While
                    End If
                End If
            End If
        Catch ex As Exception
            ' An exception ends the line where it happened: what was drawn stays, and no line end
            ' or indent restore follows.
            FormatCommand.LogError(ex, logText)
        End Try
    End Sub

    #End Region

    #Region " Deterministic Finalization "

    '---------------------------------------------------------------------
    Private disposedValue As Boolean
    '---------------------------------------------------------------------
    Protected Overridable Sub DisposeResources( _
    ByVal disposing As Boolean)
        '
        If Not disposedValue Then
            '
            If disposing Then
                '
                ' Deterministic Finalization section
                '
                connectionAnalyser = Nothing
                ' After Dispose, a RenderLine call that reaches parser.Parse throws a
                ' NullReferenceException, which its catch only logs.
                parser = Nothing
                '
            End If
            '
        End If
        ' The flag is set even when disposing is False, so a second call does nothing in either
        ' case.
        disposedValue = True
        '
    End Sub
    '---------------------------------------------------------------------
    Friend Sub Dispose() Implements IDisposable.Dispose
        '
        DisposeResources(True)
        ' Tells the garbage collector not to run a finalizer for this object once it has been
        ' disposed.
        GC.SuppressFinalize(Me)
        '
    End Sub

    #End Region

End Class
End Namespace
