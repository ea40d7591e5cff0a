' Turns source lines into styled print-preview content, drawing line numbers, outline dividers,
' collapsed outline banners, block-connection markers, index entries and embedded images. EmitLine
' is the entry point, called once per line. When bGenerateHyperlink is False, lines that open a
' comment block are held in mHTMLBlocks and later replayed through EmitLine by FlushBufferedLines.
' Each drawn line is parsed by CppOutlineParser into PrintNode items. ConnectionAnalyser
' classifies the line, which moves moCurrentRenderer.CurrentIndentLevel. The nodes are then drawn
' either from the code window's own colour segments (oRtfParser) or from fixed syntax styles.
' Option Compare Text makes the = and <> operators and string Select Case in this file
' case-insensitive.
Option Compare Text

Imports System.IO
Imports EnvDTE
Imports EnvDTE80
Imports BelveNex.Outlines
Imports BelveNex.PrintPreview
Imports C1.C1Preview

Namespace App
Friend Class PreviewRenderer
    Inherits OutlineRenderer
    Implements IDisposable
    Private Const sModuleName As String = "clsRenderCPP"
    ''' <summary>
    ''' Buffer of held lines. Each entry joins four fields with the separator string 3272: line
    ''' number, vsCMElement value, MarkupKind value and the tab-expanded line text.
    ''' FlushBufferedLines splits entries back apart in that order.
    ''' </summary>
    Private mHTMLBlocks As New ArrayList
    Private mVisualBasicBlocks As New ArrayList
    ''' <summary>
    ''' Set from the parser's InsideBlock after each held line. While it is True, the next EmitLine
    ''' call also holds its line instead of drawing it.
    ''' </summary>
    Private mbInCPPComment As Boolean
    Private mbInHTMLBlock As Boolean

    ''' <summary>
    ''' The constructor stores the caller's SortedList itself, so the Clear and Add calls in
    ''' FontTable also change the list the caller passed in. EmitLine looks keys up by
    ''' FormatCommand.CurrentSourceLine.
    ''' </summary>
    Private mColAttributes As New SortedList

    ''' <summary>
    ''' Count of leading characters of the current line equal to string 465. It sets the divider
    ''' indent and the banner indent for collapsed outlines.
    ''' </summary>
    Private miIndentCount As Integer
    ''' <summary>
    ''' Outline found for the current line number in mcolOutlines, or Nothing. It is handed to every
    ''' ParseLines call and to ShouldHideOutline.
    ''' </summary>
    Private moOutline As Outline
    ''' <summary>
    ''' Current drawing style. It persists between nodes and between calls, so a node kind that does
    ''' not pick a style is drawn in whatever style the previous node left.
    ''' </summary>
    Private moSyntaxStyle As Style
    Private moProgressForm As ProgressForm
    ''' <summary>
    ''' Lower-cased text that ProcessBlockCPPCommentLine gathers across successive lines. An empty
    ''' string means no block is being gathered.
    ''' </summary>
    Private mstrCurrentCodeBlock As String
    Private moIndexBuilder As IndexBuilder
    ''' <summary>
    ''' Parser shared by all drawn lines. Held lines are parsed by a separate new instance, so their
    ''' state does not touch this one.
    ''' </summary>
    Private moParser As CppOutlineParser
    Private moCurrentRenderer As S1RenderSourceCode

    ''' <summary>
    ''' Outlines keyed by line number. It may be Nothing, in which case no line has an outline.
    ''' </summary>
    Private mcolOutlines As SortedList
    Private moPreviousNode As FormatCommand.PrintNode
    Private moConnectionAnalyser As ConnectionAnalyser
    Private mbDisposed As Boolean

    ''' <summary>
    ''' Passes the renderer, progress form and outline list to the base class and keeps its own
    ''' references to them and to the attribute and index lists. It also creates the parser and
    ''' connection analyser that ReleaseResources later sets to Nothing. The ByRef parameters are
    ''' only read, so the caller's variables are not reassigned.
    ''' </summary>
    Friend Sub New(ByVal oProgressForm As ProgressForm, ByRef oMain As S1RenderSourceCode, ByRef colAttributes As SortedList, ByRef oIndexBuilder As IndexBuilder, ByRef colOutlines As SortedList)
        MyBase.New(oMain, oProgressForm, colOutlines)

        moProgressForm = oProgressForm
        moCurrentRenderer = oMain
        mColAttributes = colAttributes
        moIndexBuilder = oIndexBuilder
        mcolOutlines = colOutlines
        mbInHTMLBlock = False
        mbInCPPComment = False
        moParser = New CppOutlineParser
        moConnectionAnalyser = New ConnectionAnalyser
    End Sub

    ''' <summary>
    ''' Returns True when strData starts with string 72826 and holds equal numbers of the characters
    ''' from strings 462 and 33077. For example, two of each balances to 0 and returns True, while
    ''' one extra 462 leaves 1 and returns False. On success it may set strLeftOverData to the text
    ''' after the last 33077 character. If it does not, the caller's value is left unchanged.
    ''' </summary>
    Private Function bCheckIfShouldStartHTMLBlock(strData As String, ByRef strLeftOverData As String) As Boolean
        Dim strTemp As String

        ' The four removals apply only to strTemp, which is used to find the leftover text. The
        ' balance count below scans strData unchanged.
        strTemp = strData.Replace(StringTable.ReadString(465), "").Replace(StringTable.ReadString(3822), "").Replace(StringTable.ReadString(3272), "").Replace(StringTable.ReadString(10511), "")

        Dim CharC() As Char
        CharC = strData.ToCharArray()
        Dim Current As Integer
        Dim C As Integer
        Dim iCountOfBracketsCorrect As Integer = 0
        Dim bCanStartBlock As Boolean

        bCanStartBlock = True
        If strData.StartsWith(StringTable.ReadString(72826)) = True Then
            For C = 0 To CharC.Length - 1
                ' A Char is compared to a String here, so the comparison only matches a
                ' one-character table string, and under Option Compare Text it ignores case.
                If CharC(C) = StringTable.ReadString(462) Then
                    iCountOfBracketsCorrect += 1
                Else
                    If CharC(C) = StringTable.ReadString(33077) Then
                        iCountOfBracketsCorrect -= 1
                    End If
                End If
            Next

            If iCountOfBracketsCorrect = 0 Then
                Current = strTemp.LastIndexOf(StringTable.ReadString(33077))
                ' A result of -1 (not found) or 0 (found at the very start) leaves strLeftOverData
                ' as the caller passed it. For a 10-character strTemp with its last match at index
                ' 6, the leftover is the three characters at 7 to 9. A match at index 9 gives an
                ' empty leftover.
                If Current > 0 Then
                    If Current + 1 < strTemp.Length Then
                        strLeftOverData = strTemp.Substring(Current + 1)
                    Else
                        strLeftOverData = ""
                    End If
                End If
            Else
                bCanStartBlock = False
            End If
        Else
            bCanStartBlock = False
        End If

        Return bCanStartBlock

    End Function

    ''' <summary>
    ''' When bRenderCommentsInBlackFont is True, replays every held record through EmitLine in the
    ''' order it was stored. Otherwise the records are dropped by the Clear without being drawn. The
    ''' local bInCPPComment and bInHTMLBlock are passed ByRef, so the comment state one replayed
    ''' line leaves carries into the next.
    ''' </summary>
    Private Sub FlushBufferedLines(ByVal bGenerateSimpleHyperlink As Boolean, _
                                   ByRef colLines As ArrayList, _
                                   ByRef eSortOrder As FormatCommand.SortOrder, _
                                   ByVal bRenderCommentsInBlackFont As Boolean, _
                                   ByVal oRtfParser As CodeWindowRtfParser)
        Dim strSection As String = ""
        Dim bGenerateHyperlink As Boolean
        Dim iSavedSourceLine As Integer
        Dim iLineNumber As Integer
        Dim bInHTMLBlock As Boolean
        Dim bInCPPComment As Boolean
        Dim oItemType As Defaults.MarkupKind
        Dim iFunctionType As vsCMElement
        Dim bCleanUpCode As Boolean
        Dim strText As String
        Dim aParts() As String
        Dim I As Integer

        Try
            FormatCommand.Logger.BeginAction(StringTable.ReadString(72833), StringTable.ReadString(72582), "")
            bGenerateHyperlink = True
            bCleanUpCode = False
            bInHTMLBlock = False
            bInCPPComment = False
            strText = ""
            ' The loop below points CurrentSourceLine and CurrentLineNumber at each buffered line's
            ' number. It does this because the colour lookup and the mColAttributes lookup in
            ' EmitLine key on CurrentSourceLine.
            iSavedSourceLine = FormatCommand.CurrentSourceLine

            If bRenderCommentsInBlackFont Then
                If colLines.Count > 0 Then
                    For I = 0 To colLines.Count - 1
                        ' A record splits into number, element kind, markup kind and text. Only
                        ' the fourth part is taken as text, and the separator is appended to it
                        ' again before the replay.
                        aParts = Split(colLines(I).ToString(), StringTable.ReadString(3272))
                        iFunctionType = CType(CInt(aParts(1)), vsCMElement)
                        oItemType = CType(CInt(aParts(2)), Defaults.MarkupKind)
                        strText = aParts(3) & StringTable.ReadString(3272)
                        iLineNumber = CInt(aParts(0))
                        FormatCommand.CurrentLineNumber = iLineNumber
                        FormatCommand.CurrentSourceLine = iLineNumber
                        ' bGenerateHyperlink is passed as True, so the replayed line skips the
                        ' holding and flushing steps in EmitLine and cannot re-buffer or recurse
                        ' into this method. eSortOrder goes ByRef, so only the first replayed line
                        ' draws a pending divider.
                        EmitLine(oItemType, iLineNumber, strText, iFunctionType, "", bInCPPComment, bInHTMLBlock, bCleanUpCode, bGenerateHyperlink, True, eSortOrder, bRenderCommentsInBlackFont, oRtfParser)
                    Next I
                    FormatCommand.CurrentSourceLine = iSavedSourceLine
                    FormatCommand.CurrentLineNumber = iSavedSourceLine
                End If
            End If

            ' Once anything has been replayed, the caller's pending divider is cancelled, so the
            ' line that triggered the flush draws none.
            If colLines.Count > 0 Then
                eSortOrder = FormatCommand.SortOrder.None2
            End If
            ' Emptying the caller's list ends the held block, so the next held line starts a new
            ' buffer.
            colLines.Clear()
        Catch ex As Exception
            ' An exception inside the loop is only logged. It also skips the restore of
            ' CurrentSourceLine and CurrentLineNumber and the Clear of colLines.
            FormatCommand.LogError(ex, strSection)
        End Try
    End Sub

    ''' <summary>
    ''' Tracks a block spread over several lines using mstrCurrentCodeBlock. Each line is trimmed of
    ''' FormatCommand.Separators, stripped of three table strings and lower-cased first. With no
    ''' block open, a line starting with string 304 opens one. With a block open, lines are appended
    ''' until bCheckIfShouldStartHTMLBlock accepts the gathered text, or until a line ends with
    ''' string 12872.
    ''' </summary>
    Private Sub ProcessBlockCPPCommentLine(ByVal strData As String)
        Dim strLeftOverData As String = ""

        strData = strData.Trim(FormatCommand.Separators).Replace(StringTable.ReadString(465), "").Replace(StringTable.ReadString(10785), "").Replace(StringTable.ReadString(3822), "").ToLower()
        Dim oRendered As RenderObject

        If mstrCurrentCodeBlock = "" Then

            If strData.StartsWith(StringTable.ReadString(304)) Then
                mstrCurrentCodeBlock = strData
            End If
        Else
            ' Both checks look at the gathered text, not the new line. A balanced block followed
            ' by a line starting with string 413 ends the block without drawing anything.
            If bCheckIfShouldStartHTMLBlock(mstrCurrentCodeBlock, strLeftOverData) And strData.StartsWith(StringTable.ReadString(413)) Then
                mstrCurrentCodeBlock = ""
            Else
                ' Empty lines are neither appended nor allowed to end the block.
                If strData = "" Then
                ElseIf bCheckIfShouldStartHTMLBlock(mstrCurrentCodeBlock, strLeftOverData) Then
                    If strLeftOverData = "" Then
                        ' When nothing follows the last closing character, TabSize copies of
                        ' string 465 are drawn in the current style. With TabSize 4 that is four
                        ' copies.
                        oRendered = RenderText(StrDup(FormatCommand.Options.TabSize, StringTable.ReadString(465)), moSyntaxStyle)
                    End If
                    mstrCurrentCodeBlock = ""
                Else
                    mstrCurrentCodeBlock &= strData
                End If
            End If

            ' This end check runs only when a block was already open at entry, so the line that
            ' opens a block cannot also close it this way.
            If strData.EndsWith(StringTable.ReadString(12872)) Then
                mstrCurrentCodeBlock = ""
            End If

        End If

    End Sub

    ''' <summary>
    ''' Draws padding for the part of iCurrentTickCount that exceeds iLastActiveCodeBlockLength
    ''' times iCodeBlockCutOff. For example, with length 2, cutoff 4 and tick 11 the excess is 11 -
    ''' 8 = 3, giving three copies of string 465. A tick of 8 or less draws nothing.
    ''' </summary>
    Private Sub ConsiderChildCodeblock(ByVal strData As String, _
                                       ByVal iCurrentTickCount As Integer, _
                                       ByVal iLastActiveCodeBlockLength As Integer, _
                                       ByVal iCodeBlockCutOff As Integer)

        If iCurrentTickCount > iLastActiveCodeBlockLength * iCodeBlockCutOff Then
            Dim oRendered As RenderObject = RenderText(StrDup(iCurrentTickCount - (iLastActiveCodeBlockLength * iCodeBlockCutOff), StringTable.ReadString(465)), moSyntaxStyle)
        End If

    End Sub

    ''' <summary>
    ''' Replaces the contents of mColAttributes with the entries of value, in value's sorted order.
    ''' The keys come from a SortedList, so they are already unique and Add cannot meet a duplicate.
    ''' If value is the same list the constructor received, the Clear runs first and leaves it
    ''' empty.
    ''' </summary>
    Friend WriteOnly Property FontTable() As SortedList
        Set(ByVal value As SortedList)
            mColAttributes.Clear()
            Dim I As Integer
            For I = 0 To value.Count - 1
                mColAttributes.Add(value.GetKey(I), value.GetByIndex(I))
            Next I
        End Set
    End Property

    ''' <summary>
    ''' Renders one line. It wraps the text, buffers or flushes comment-block lines, finds the
    ''' line's outline, draws the line number and divider, parses the text into nodes, and then
    ''' draws them either in the code window's colours or in syntax styles. Nothing is rendered
    ''' while FormatCommand.CancelRequested is True.
    ''' </summary>
    Friend Sub EmitLine(ByVal oItemType As Defaults.MarkupKind, _
                        ByVal iLineNumber As Integer, _
                        ByVal strText As String, _
                        ByVal iFunctionType As vsCMElement, _
                        ByVal strData As String, _
                        ByRef bInCPPComment As Boolean, _
                        ByRef bInHTMLBlock As Boolean, _
                        ByVal bCleanUpCode As Boolean, _
                        ByVal bGenerateHyperlink As Boolean, _
                        ByVal bGenerateSimpleHyperlink As Boolean, _
                        ByRef eSortOrder As FormatCommand.SortOrder, _
                        ByVal bRenderCommentsInBlackFont As Boolean, _
                        ByVal oRtfParser As CodeWindowRtfParser)

        Dim iItemIndex As Integer
        Dim bBold As Boolean
        Dim eAlign As FlowAlignEnum
        Dim strSection As String = ""
        Dim bLineConnected As Boolean
        Dim strBannerText As String
        Dim bIsKeyword As Boolean
        Dim aChars() As Char
        Dim dIndent As Double
        Dim iChar As Integer
        Dim bUnused As Boolean
        Dim bSkipRender As Boolean
        Dim bLineDone As Boolean
        Dim oRenderOptions As RenderOptions
        Dim oRendered As RenderObject
        Dim strLine As String
        Dim strTemp As String
        Dim oNode As FormatCommand.PrintNode
        Dim colNodes As ArrayList
        Dim strCompact As String
        Dim oParser As CppOutlineParser
        Dim aLineChars() As Char
        Dim iLineIndex As Integer
        Dim aParts() As String
        Dim I As Integer
        Dim aBannerChars() As Char
        Dim iBannerIndex As Integer
        Dim aTextChars() As Char
        Dim iTextIndex As Integer
        Dim strBackground As String
        Dim strSegment As String
        Dim strForeground As String
        Dim iColumn As Integer
        Dim iSegment As Integer
        Dim oFontItem As clsFontItem
        Dim colSegmentNodes As ArrayList
        Dim aSegmentChars() As Char
        Dim iSegmentIndex As Integer
        Dim strIndent As String
        Dim strRest As String
        Dim strRestFromColumn As String
        Dim strCommentText As String
        Dim strImagePath As String
        Dim strCompactComment As String

        Try
            FormatCommand.Logger.BeginAction(StringTable.ReadString(72833), StringTable.ReadString(3836), "")
            ' A fresh node list per call, so nodes parsed for one line never reach the next.
            colNodes = New ArrayList
            strBannerText = ""
            oRenderOptions = Nothing
            oRendered = Nothing
            strLine = ""
            strTemp = ""
            ProcessMessages()
            bSkipRender = False
            bUnused = False

            If Not FormatCommand.CancelRequested Then
                ' Tabs are expanded against the wrap column before any test, so all later checks
                ' and the held text see the expanded form.
                strLine = FormatCommand.ExpandTabs(strText, FormatCommand.Options.WrapColumn, Defaults.MarkupKind.Text2)
                ' Resets the field-held style to font 3, so a style left by the previous line does
                ' not leak into this one.
                moSyntaxStyle = GetStyle3(CType(3, enFonts))

                ' Holding and flushing happen only for first-time calls. Replays from
                ' FlushBufferedLines pass bGenerateHyperlink as True and skip this step.
                If Not bGenerateHyperlink Then
                    strTemp = strLine.Trim()
                    If mbInCPPComment OrElse strTemp.StartsWith(StringTable.ReadString(38835)) Then
                        mHTMLBlocks.Add(CStr(iLineNumber) & StringTable.ReadString(3272) & CStr(iFunctionType) & StringTable.ReadString(3272) & CStr(oItemType) & StringTable.ReadString(3272) & strLine)

                        strTemp = ""
                        ' The whole held block is rebuilt and parsed from its first line on every
                        ' call, so the parser sees the block as one text. With three held lines,
                        ' all three are joined, each followed by the separator. The nodes are
                        ' parsed only to update the block state and are never drawn.
                        For I = 0 To mHTMLBlocks.Count - 1
                            aParts = Split(mHTMLBlocks(I).ToString(), StringTable.ReadString(3272))
                            strTemp = strTemp & aParts(3) & StringTable.ReadString(3272)
                        Next I

                        aLineChars = strTemp.ToCharArray()
                        iLineIndex = 0
                        oParser = New CppOutlineParser
                        oParser.ParseLines(oItemType, aLineChars, iLineIndex, colNodes, bInCPPComment, bInHTMLBlock, iFunctionType, bGenerateSimpleHyperlink, moOutline, moCurrentRenderer.CurrentIndentLevel, moCurrentRenderer.IndentSize)
                        ' Keeps holding lines while the parser reports it is still inside the
                        ' block. Once it reports False, the next line that matches neither marker
                        ' flushes the buffer.
                        mbInCPPComment = oParser.InsideBlock
                        Exit Sub
                    End If

                    ' A line starting with string 38830 is held but does not set mbInCPPComment.
                    ' The following line is held only if it matches a marker itself; otherwise it
                    ' flushes the buffer.
                    If strTemp.StartsWith(StringTable.ReadString(38830)) Then
                        mHTMLBlocks.Add(CStr(iLineNumber) & StringTable.ReadString(3272) & CStr(iFunctionType) & StringTable.ReadString(3272) & CStr(oItemType) & StringTable.ReadString(3272) & strLine)
                        Exit Sub
                    End If
                End If

                If Not bGenerateHyperlink Then
                    ' Flushing before drawing the current line places the held lines above it in
                    ' the output.
                    FlushBufferedLines(bGenerateSimpleHyperlink, mHTMLBlocks, eSortOrder, bRenderCommentsInBlackFont, oRtfParser)
                End If
                mbInCPPComment = False

                miIndentCount = 0
                ' Mid is 1-based and returns an empty string past the end, so the count stops at
                ' the first other character or at the end of the line.
                Do While Mid(strLine, miIndentCount + 1, 1) = StringTable.ReadString(465) And strLine.Length > 0
                    miIndentCount += 1
                Loop

                If mcolOutlines Is Nothing Then
                    moOutline = Nothing
                Else
                    If mcolOutlines.ContainsKey(iLineNumber) Then
                        moOutline = CType(mcolOutlines(iLineNumber), Outline)
                    Else
                        moOutline = Nothing
                    End If
                End If

                strCompact = strLine.Replace(StringTable.ReadString(465), "")
                ' Lines containing any of the strings 72705, 72728 or 72749, after string 465 is
                ' removed, get no line number. Other lines get one unless bCleanUpCode is set.
                If FormatCommand.ContainsText(strCompact, StringTable.ReadString(72705)) Or FormatCommand.ContainsText(strCompact, StringTable.ReadString(72728)) Or FormatCommand.ContainsText(strCompact, StringTable.ReadString(72749)) Then
                Else
                    If Not bCleanUpCode Then
                        RenderLineNumber(True)
                    End If
                End If

                ' A pending divider is drawn once and then cleared through the ByRef parameter, so
                ' the caller will not draw it again.
                If eSortOrder <> FormatCommand.SortOrder.None2 Then
                    DrawOutlineDivider(eSortOrder, miIndentCount, moOutline)
                    eSortOrder = FormatCommand.SortOrder.None2
                End If

                ' A collapsed outline is shown by its banner instead of its lines. String.Equals
                ' is ordinal, so this comparison is case-sensitive despite Option Compare Text.
                If ShouldHideOutline(moOutline) Then
                    strBannerText = moOutline.BannerText
                    If strBannerText.Equals(StringTable.ReadString(72689)) Then
                        strBannerText = StringTable.ReadString(72696)
                        strLine &= StringTable.ReadString(72696)
                        aBannerChars = strLine.ToCharArray()
                        iBannerIndex = 0
                        moParser.ParseLines(oItemType, aBannerChars, iBannerIndex, colNodes, bInCPPComment, bInHTMLBlock, iFunctionType, bGenerateSimpleHyperlink, moOutline, moCurrentRenderer.CurrentIndentLevel, moCurrentRenderer.IndentSize)
                    Else
                        ' The banner is indented one less than the line. For example, four leading
                        ' characters give three spaces, while one or none give no indent.
                        If miIndentCount > 1 Then
                            strLine = Space(miIndentCount - 1) & strBannerText
                        Else
                            strLine = strBannerText
                        End If
                        ' The banner is drawn through two hand-built nodes: an Assignment node
                        ' carrying the text, and an EndBlock node that ends the line in the style
                        ' loop.
                        oNode = New FormatCommand.PrintNode
                        oNode.Title = strLine
                        oNode.ItemKind = FormatCommand.ItemKind.Assignment
                        oNode.IsExpanded = False
                        oNode.IsEnabled = False
                        colNodes.Add(oNode)
                        oNode = New FormatCommand.PrintNode
                        oNode.Title = ""
                        oNode.ItemKind = FormatCommand.ItemKind.EndBlock
                        oNode.IsExpanded = False
                        oNode.IsEnabled = False
                        colNodes.Add(oNode)
                        colNodes.TrimToSize()
                    End If
                Else
                    ' A blank line is replaced by string 72858 so the parser always receives
                    ' characters to work on.
                    If String.IsNullOrEmpty(strLine.TrimStart()) Then
                        aTextChars = StringTable.ReadString(72858).ToCharArray()
                    Else
                        aTextChars = strLine.TrimStart().ToCharArray()
                    End If
                    iTextIndex = 0
                    moParser.ParseLines(oItemType, aTextChars, iTextIndex, colNodes, bInCPPComment, bInHTMLBlock, iFunctionType, bGenerateSimpleHyperlink, moOutline, moCurrentRenderer.CurrentIndentLevel, moCurrentRenderer.IndentSize)
                End If

                ' When ProcessComments is off, iItemIndex is moved to the first node that is not
                ' EndOfItems. If that node is EndOfInput, the call ends after the line number and
                ' divider with nothing else drawn. When ProcessComments is on, ParseTokens gets
                ' iItemIndex at its initial value of 0.
                If Not FormatCommand.Options.CollapseSettings.ProcessComments Then
                    iItemIndex = -1
                    Do While True
                        oNode = FetchNextItem(colNodes, iItemIndex)
                        If oNode.ItemKind <> FormatCommand.ItemKind.EndOfItems Then
                            If oNode.ItemKind = FormatCommand.ItemKind.EndOfInput Then
                                Exit Sub
                            End If
                            Exit Do
                        End If
                    Loop
                End If

                bLineConnected = False
                bLineDone = False
                dIndent = -1
                ' An empty line is turned into the separator string. This only affects later uses
                ' of strLine, such as the banner text and ProcessBlockCPPCommentLine.
                If Len(strLine) = 0 Then
                    strLine = StringTable.ReadString(3272)
                End If

                If Not bSkipRender Then
                    ' Connection analysis runs only while the analyser exists and the outline is
                    ' not collapsed. After ReleaseResources, or for a banner line, oRenderOptions
                    ' stays Nothing and the indent level does not change.
                    If moConnectionAnalyser IsNot Nothing Then
                        If Not bLineConnected Then
                            If Not ShouldHideOutline(moOutline) Then
                                bLineConnected = True
                                ' None is the default for a shown line, and the ParseTokens result
                                ' raises it to Open, Close or OpenClose. For ClosesAndOpensBlock and
                                ' ClosesBlock the line is drawn one level further out. After
                                ' drawing, OpensBlock and ClosesAndOpensBlock add one level back.
                                ' The net change for the next line is +1 for OpensBlock, 0 for
                                ' ClosesAndOpensBlock and -1 for ClosesBlock.
                                moCurrentRenderer.CurrentLineConnectionType = BasPrintPreviewMain.LineConnectionType.None
                                ' An attribute stored under CurrentSourceLine makes
                                ' ParseTokens treat the line as inside a comment.
                                If mColAttributes.ContainsKey(FormatCommand.CurrentSourceLine) Then
                                    bInCPPComment = True
                                End If
                                oRenderOptions = moConnectionAnalyser.ParseTokens(oItemType, colNodes, iItemIndex, dIndent, bInCPPComment)
                                If oRenderOptions Is Nothing Then
                                Else
                                    If oRenderOptions.OpensBlock Then
                                        moCurrentRenderer.CurrentLineConnectionType = BasPrintPreviewMain.LineConnectionType.Open
                                    Else
                                        If oRenderOptions.ClosesAndOpensBlock Then
                                            moCurrentRenderer.CurrentLineConnectionType = BasPrintPreviewMain.LineConnectionType.OpenClose
                                            moCurrentRenderer.CurrentIndentLevel -= 1
                                        Else
                                            If oRenderOptions.ClosesBlock Then
                                                moCurrentRenderer.CurrentLineConnectionType = BasPrintPreviewMain.LineConnectionType.Close
                                                moCurrentRenderer.CurrentIndentLevel -= 1
                                            End If
                                        End If
                                    End If
                                End If
                            End If
                        End If
                    End If

                    ' First of two drawing paths: colour segments taken from the code window's
                    ' formatting, with no per-kind syntax styles.
                    If FormatCommand.UseCodeWindowColors Then
                        iSegment = 0
                        strForeground = ""
                        strBackground = ""
                        iColumn = 0
                        strSegment = ""
                        ' One font item is reused for every segment. Its colours and weight are
                        ' overwritten each time before a style is built from it.
                        oFontItem = FormatCommand.Options.Fonts.CurrentFontItems.Font(CType(61, enFonts))

                        ' A collapsed outline is drawn as one trimmed banner string in font 4,
                        ' with the separator removed.
                        If ShouldHideOutline(moOutline) Then
                            strSegment = strLine.Replace(StringTable.ReadString(3272), "").Trim()
                            moSyntaxStyle = GetStyle3(CType(4, enFonts))
                            oRendered = RenderText(strSegment, moSyntaxStyle)
                        Else
                            ' Segments come from the code window's own formatting for the line
                            ' numbered CurrentSourceLine. During a replay that is the buffered
                            ' line's number.
                            Do While oRtfParser.TryGetLineInfo(FormatCommand.CurrentSourceLine, iSegment, iColumn, strSegment, strForeground, strBackground, bBold)
                                With oFontItem
                                    .Foreground = strForeground
                                    .Background = strBackground
                                    .Bold = bBold
                                End With
                                ' If no style can be built from the segment's colours, the default
                                ' font 3 style is used.
                                moSyntaxStyle = GetStyle4(oFontItem, FormatCommand.Options.Fonts.ColorMode)
                                If moSyntaxStyle Is Nothing Then
                                    moSyntaxStyle = GetStyle3(CType(3, enFonts))
                                End If

                                ' Only the first segment has its indentation stripped. The
                                ' renderer draws indentation from CurrentIndentLevel itself, so
                                ' keeping it here would indent the line twice.
                                If iSegment = 0 Then
                                    strIndent = ""
                                    If moCurrentRenderer.CurrentIndentLevel > 0 Then
                                        ' The indent width is the code window's dominant indent
                                        ' when that exceeds TabSize, and TabSize otherwise. At
                                        ' level 2 with TabSize 4, a dominant indent of 2 gives 8
                                        ' and a dominant indent of 8 gives 16. PadLeft makes
                                        ' strIndent at least that many characters long.
                                        If oRtfParser.FindDominantIndent() > FormatCommand.Options.TabSize Then
                                            strIndent = StringTable.ReadString(465).PadLeft(moCurrentRenderer.CurrentIndentLevel * oRtfParser.FindDominantIndent())
                                        Else
                                            strIndent = StringTable.ReadString(465).PadLeft(moCurrentRenderer.CurrentIndentLevel * FormatCommand.Options.TabSize)
                                        End If
                                    End If

                                    ' For example, with an 8-character indent, column 10 and a
                                    ' 20-character segment, the first 8 characters are removed.
                                    ' With column 3 and an 8-character indent, the first 3 are
                                    ' removed instead. At level 0 the indent is empty, so nothing
                                    ' is removed.
                                    If iColumn >= strIndent.Length And strIndent.Length <= strSegment.Length Then
                                        strRest = strSegment.Substring(strIndent.Length)
                                        strSegment = strRest
                                    Else
                                        If iColumn > 0 And iColumn <= strSegment.Length Then
                                            strRestFromColumn = strSegment.Substring(iColumn)
                                            strSegment = strRestFromColumn
                                        End If
                                    End If
                                End If

                                ' The parser's column is reset after each segment, before the next
                                ' TryGetLineInfo call.
                                oRtfParser.Column = 0
                                aSegmentChars = strSegment.ToCharArray()
                                iSegmentIndex = 0
                                colSegmentNodes = New ArrayList
                                ' Every node of the segment is drawn in the segment's style, up to
                                ' and including the first Directive node, which ends the segment.
                                moParser.ParseLines(aSegmentChars, iSegmentIndex, colSegmentNodes)

                                iItemIndex = -1
                                oNode = FetchNextItem(colSegmentNodes, iItemIndex)
                                Do While True
                                    Select Case oNode.ItemKind
                                        Case FormatCommand.ItemKind.Directive
                                            oRendered = RenderText(oNode.Title, moSyntaxStyle)
                                            Exit Do
                                    End Select
                                    oRendered = RenderText(oNode.Title, moSyntaxStyle)
                                    oNode = FetchNextItem(colSegmentNodes, iItemIndex)
                                Loop

                                ' For the first segment of a first-time call, each Link2 node of
                                ' the whole line is added to the index against the last object
                                ' drawn. The scan stops at the first Directive, EndBlock or Tab
                                ' node.
                                If Not bGenerateHyperlink And iSegment = 0 Then
                                    iItemIndex = -1
                                    oNode = FetchNextItem(colNodes, iItemIndex)
                                    Do While True
                                        Select Case oNode.ItemKind
                                            Case FormatCommand.ItemKind.Directive, FormatCommand.ItemKind.EndBlock, FormatCommand.ItemKind.Tab
                                                Exit Do
                                            Case FormatCommand.ItemKind.Link2
                                                moIndexBuilder.AddEntry(oNode.Title, oRendered)
                                        End Select
                                        oNode = FetchNextItem(colNodes, iItemIndex)
                                    Loop
                                End If

                                iSegment += 1
                            Loop
                        End If

                        ' Ends the drawn line and then restores the level that was taken away
                        ' before drawing, for lines that open a block.
                        WriteHeaderLine(True)
                        If oRenderOptions IsNot Nothing Then
                            If oRenderOptions.OpensBlock Then
                                moCurrentRenderer.CurrentIndentLevel += 1
                            Else
                                If oRenderOptions.ClosesAndOpensBlock Then
                                    moCurrentRenderer.CurrentIndentLevel += 1
                                End If
                            End If
                        End If
                    Else
                        ' Second drawing path: each node is drawn in a style chosen by its kind,
                        ' and the line ends at an EndBlock, Tab or Directive node.
                        iItemIndex = -1
                        moPreviousNode = New FormatCommand.PrintNode
                        moCurrentRenderer.IndentLeft = False
                        ' Runs on every line drawn in this path, so mstrCurrentCodeBlock gathers
                        ' text across successive lines.
                        ProcessBlockCPPCommentLine(strLine)
                        strSection = StringTable.ReadString(72768)
                        oNode = FetchNextItem(colNodes, iItemIndex)
                        ' A first node whose title matches string 356 or 583, ignoring case, marks
                        ' the line to be drawn toward the left.
                        Select Case oNode.Title
                            Case StringTable.ReadString(356), StringTable.ReadString(583)
                                moCurrentRenderer.IndentLeft = True
                        End Select
                        moSyntaxStyle = GetStyle3(CType(3, enFonts))

                        Do While True
                            strTemp = oNode.Title
                            If oNode.IsEnabled Then
                                bInCPPComment = True
                            End If
                            ' After this line bInCPPComment holds the node's IsExpanded value.
                            ' Because the parameter is ByRef, the caller sees the value left by
                            ' the last node processed.
                            bInCPPComment = oNode.IsExpanded

                            Select Case oNode.ItemKind
                                ' A Directive node ends the line without WriteHeaderLine and
                                ' without adding back the indent level.
                                Case FormatCommand.ItemKind.Directive
                                    Exit Do

                                ' Only EndBlock writes a line end. Both EndBlock and Tab restore
                                ' the level taken away before drawing, for lines that open a
                                ' block.
                                Case FormatCommand.ItemKind.EndBlock, FormatCommand.ItemKind.Tab
                                    If oNode.ItemKind = FormatCommand.ItemKind.EndBlock Then
                                        WriteHeaderLine(True)
                                    End If
                                    If oRenderOptions IsNot Nothing Then
                                        If oRenderOptions.OpensBlock Then
                                            moCurrentRenderer.CurrentIndentLevel += 1
                                        Else
                                            If oRenderOptions.ClosesAndOpensBlock Then
                                                moCurrentRenderer.CurrentIndentLevel += 1
                                            End If
                                        End If
                                    End If
                                    Exit Do

                                Case FormatCommand.ItemKind.Keyword
                                    moSyntaxStyle = GetStyle3(CType(57, enFonts))
                                    oRendered = RenderText(oNode.Title, moSyntaxStyle)

                                ' The comment marker is drawn in font 26 and everything after it
                                ' in font 1, until an EndBlock, Tab or Directive node. That node
                                ' is consumed here, so the outer loop continues with the node
                                ' after it and skips the indent handling for it.
                                Case FormatCommand.ItemKind.LineComment
                                    moSyntaxStyle = GetStyle3(CType(26, enFonts))
                                    oRendered = RenderText(oNode.Title, moSyntaxStyle)
                                    moSyntaxStyle = GetStyle3(CType(1, enFonts))
                                    Do While True
                                        oNode = FetchNextItem(colNodes, iItemIndex)
                                        If oNode.ItemKind = FormatCommand.ItemKind.EndBlock Or oNode.ItemKind = FormatCommand.ItemKind.Tab Or oNode.ItemKind = FormatCommand.ItemKind.Directive Then
                                            WriteHeaderLine(oNode.ItemKind = FormatCommand.ItemKind.EndBlock)
                                            Exit Do
                                        End If
                                        oRendered = RenderText(oNode.Title, moSyntaxStyle)
                                    Loop

                                ' Assignment nodes pick no style of their own. For example, a
                                ' collapsed banner node is drawn in the font 3 style set just
                                ' before the loop.
                                Case FormatCommand.ItemKind.Assignment
                                    oRendered = RenderText(oNode.Title, moSyntaxStyle)

                                Case FormatCommand.ItemKind.CommentMarker
                                    moSyntaxStyle = GetStyle3(CType(26, enFonts))
                                    oRendered = RenderText(oNode.Title, moSyntaxStyle)

                                ' The comment text is drawn, one character at a time in font 5,
                                ' only when bRenderCommentsInBlackFont is True. The image check
                                ' below runs in either case.
                                Case FormatCommand.ItemKind.Comment
                                    strCommentText = ""
                                    If bRenderCommentsInBlackFont Then
                                        strCommentText = oNode.Title
                                        strCommentText = Replace(strCommentText, StringTable.ReadString(465), "")
                                        ' With string 465 removed, a comment containing any of the
                                        ' three page markers starts a new page and redraws the
                                        ' line number before its text.
                                        If FormatCommand.ContainsText(strCommentText, StringTable.ReadString(72705)) Or FormatCommand.ContainsText(strCommentText, StringTable.ReadString(72728)) Or FormatCommand.ContainsText(strCommentText, StringTable.ReadString(72749)) Then
                                            BeginNewPage()
                                            RenderLineNumber(True)
                                        End If
                                        moSyntaxStyle = GetStyle3(CType(5, enFonts))
                                        If oNode.Title <> "" Then
                                            aChars = oNode.Title.ToCharArray()
                                            For iChar = 0 To aChars.Length - 1
                                                oRendered = RenderText(CStr(aChars(iChar)), moSyntaxStyle)
                                            Next iChar
                                        End If
                                    End If

                                    If FormatCommand.ContainsText(oNode.Title, StringTable.ReadString(72797)) Then
                                        strImagePath = ""
                                        strCompactComment = ""
                                        strCompactComment = oNode.Title
                                        strCompactComment = strCompactComment.Replace(StringTable.ReadString(465), "")
                                        ' The image path is the text after string 72806, then
                                        ' after string 72817, and then before string 110. A
                                        ' leading or trailing string 67715 is then removed.
                                        strImagePath = FormatCommand.GetTextBefore(FormatCommand.GetTextAfter(FormatCommand.GetTextAfter(oNode.Title, StringTable.ReadString(72806)), StringTable.ReadString(72817)), StringTable.ReadString(110))
                                        If FormatCommand.StartsWithIgnoreCase(strImagePath, StringTable.ReadString(67715)) Then
                                            strImagePath = FormatCommand.GetTextAfter(strImagePath, StringTable.ReadString(67715))
                                        End If
                                        If FormatCommand.EndsWithText(strImagePath, StringTable.ReadString(67715)) Then
                                            strImagePath = FormatCommand.GetTextBefore(strImagePath, StringTable.ReadString(67715))
                                        End If

                                        ' Joins the configured image folder and the path with
                                        ' string 1236, unless the folder already ends with it.
                                        If FormatCommand.Options.PrintOptions.ImageFolder.EndsWith(StringTable.ReadString(1236)) Then
                                            strImagePath = FormatCommand.Options.PrintOptions.ImageFolder & strImagePath
                                        Else
                                            strImagePath = FormatCommand.Options.PrintOptions.ImageFolder & StringTable.ReadString(1236) & strImagePath
                                        End If

                                        ' Nothing is drawn when the file does not exist. When it
                                        ' does, the pending source lines are finished before the
                                        ' image is placed, so the image appears after them.
                                        If File.Exists(strImagePath) Then
                                            moCurrentRenderer.FinaliseSourceCodeLines()
                                            ' An alignment other than Left, Center or Right leaves
                                            ' eAlign as already set in this call, or at its zero
                                            ' default.
                                            Select Case FormatCommand.Options.PrintOptions.Alignment
                                                Case FormatCommand.ReferenceKind.Center
                                                    eAlign = FlowAlignEnum.Center
                                                Case FormatCommand.ReferenceKind.Left
                                                    eAlign = FlowAlignEnum.Near
                                                Case FormatCommand.ReferenceKind.Right
                                                    eAlign = FlowAlignEnum.Far
                                            End Select
                                            moCurrentRenderer.RenderImage(strImagePath, eAlign)
                                        End If
                                    End If

                                Case FormatCommand.ItemKind.StringLiteral
                                    moSyntaxStyle = GetStyle3(CType(28, enFonts))
                                    oRendered = RenderText(oNode.Title, moSyntaxStyle)

                                Case FormatCommand.ItemKind.NumberLiteral
                                    moSyntaxStyle = GetStyle3(CType(24, enFonts))
                                    oRendered = RenderText(oNode.Title, moSyntaxStyle)

                                Case FormatCommand.ItemKind.Identifier
                                    bIsKeyword = False
                                    ' A title found by Settings.Find is drawn in font 23, unless
                                    ' the previous node's title matches string 1239 or 71017. Any
                                    ' other identifier is drawn in font 22 and added to the index
                                    ' with the object just drawn, so the index can point at it.
                                    If FormatCommand.Settings.Find(oNode.Title, oItemType) And moPreviousNode.Title <> StringTable.ReadString(1239) And moPreviousNode.Title <> StringTable.ReadString(71017) Then
                                        moSyntaxStyle = GetStyle3(CType(23, enFonts))
                                        oRendered = RenderText(oNode.Title, moSyntaxStyle)
                                    Else
                                        moSyntaxStyle = GetStyle3(CType(22, enFonts))
                                        oRendered = RenderText(oNode.Title, moSyntaxStyle)
                                        moIndexBuilder.AddEntry(oNode.Title, oRendered)
                                    End If

                                ' Link nodes are always drawn in font 22 and added to the index.
                                Case FormatCommand.ItemKind.Link2
                                    moSyntaxStyle = GetStyle3(CType(22, enFonts))
                                    oRendered = RenderText(oNode.Title, moSyntaxStyle)
                                    moIndexBuilder.AddEntry(oNode.Title, oRendered)

                                Case FormatCommand.ItemKind.Symbol
                                    moSyntaxStyle = GetStyle3(CType(25, enFonts))
                                    oRendered = RenderText(oNode.Title, moSyntaxStyle)

                                Case FormatCommand.ItemKind.CommentText
                                    moSyntaxStyle = GetStyle3(CType(1, enFonts))
                                    oRendered = RenderText(oNode.Title, moSyntaxStyle)

                                ' Unlisted kinds use font 22, and nodes with empty titles draw
                                ' nothing.
                                Case Else
                                    moSyntaxStyle = GetStyle3(CType(22, enFonts))
                                    If oNode.Title <> "" Then
                                        oRendered = RenderText(oNode.Title, moSyntaxStyle)
                                    End If
                            End Select

                            strSection = StringTable.ReadString(72768)
                            oNode = FetchNextItem(colNodes, iItemIndex)
                        Loop
                    End If
                End If
            End If
        Catch ex As Exception
            ' Any failure during the line is logged with the last section name set, and the rest
            ' of the line is dropped. CurrentIndentLevel keeps any decrease already made for it.
            FormatCommand.LogError(ex, strSection)
        End Try
    End Sub

    ''' <summary>
    ''' Sets the parser and analyser to Nothing when disposing and marks the object disposed in
    ''' every case, so a second call does nothing. Afterwards EmitLine skips connection analysis.
    ''' Its ParseLines calls on moParser then fail and are logged by its Catch.
    ''' </summary>
    Protected Overridable Sub ReleaseResources(ByVal disposing As Boolean)
        If Not Me.mbDisposed Then
            If disposing Then
                moConnectionAnalyser = Nothing
                moParser = Nothing
            End If
        End If
        Me.mbDisposed = True
    End Sub

#Region "IDisposable Support"
    ''' <summary>
    ''' Releases resources through ReleaseResources(True) and then tells the garbage collector not
    ''' to run a finalizer for this object.
    ''' </summary>
    Friend Sub Dispose() Implements IDisposable.Dispose
        ReleaseResources(True)
        GC.SuppressFinalize(Me)
    End Sub
#End Region

End Class
End Namespace
