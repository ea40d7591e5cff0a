' Splits a character buffer into a flat list of PrintNode tokens for C-style source. Each node's
' kind depends on the first character peeked through a TextScanner and on the characters allowed
' to follow it. Every character test compares against StringTable entries. The full ParseLines
' overload stops at entry 70161 or after one entry 3272, and keeps state between calls:
' mbIn_Comment marks a block comment still open at the end of a buffer, and pbIsEnabled comes back
' ByRef. The three-argument overload is a lighter pass without comments, operator merging or block
' ends. Option Compare Text makes every = and Select Case range here compare as case-insensitive
' text, not by character code.
Option Compare Text

Imports BelveNex.Outlines
Imports System.Text

Namespace App
''' <summary>
''' One instance should be reused across consecutive buffers, because the open-comment flag lives in
''' the instance and the next ParseLines call resumes from it.
''' </summary>
Friend Class CppOutlineParser

    Private Const FormName As String = "clsParseCPP"

#Region " Class level "

    Private miRowLevel As Integer = 0

    Private mbIsBeyondFunction As Boolean = False

    ''' <summary>
    ''' Passed as the enabled flag of every node the three-argument overload emits; that overload
    ''' never changes it.
    ''' </summary>
    Private mbAccolade_is_following As Boolean = False
    ''' <summary>
    ''' Set when a block comment opens and cleared when its closing pair is read, so it survives the
    ''' end of a buffer and routes the next call into the continuation loop.
    ''' </summary>
    Private mbIn_Comment As Boolean = False

    Private masKeywords() As String

    ''' <summary>
    ''' Rebuilt at the start of each ParseLines call from the buffer and position passed in, so no
    ''' scan position carries over from an earlier call.
    ''' </summary>
    Private mclsTokenScanner As TextScanner

    Private miSearchPos As Integer = 0

#End Region

#Region "Functions"

    ''' <summary>
    ''' Returns True only when the outline exists, is collapsed, and the CloneTaggedCommentCollapsed
    ''' option is off; a Nothing outline gives False. The 1239 branch uses it to decide whether to
    ''' take two extra characters into an Assignment node.
    ''' </summary>
    Friend Function IsCollapsedOutline(ByVal poOutline As Outline) As Boolean
        Dim bReturn As Boolean = False
        If poOutline IsNot Nothing Then
            If poOutline.IsCollapsed And Not FormatCommand.Options.CollapseSettings.CloneTaggedCommentCollapsed Then
                bReturn = True
            End If
        End If
        Return bReturn
    End Function

    ''' <summary>
    ''' True from the call that leaves a block comment open until the call that reads its closing
    ''' pair.
    ''' </summary>
    Friend ReadOnly Property InsideBlock() As Boolean
        Get
            Return mbIn_Comment
        End Get
    End Property

    ''' <summary>
    ''' pbIsExpanded is passed ByVal, so the places below that clear it affect only the rest of this
    ''' call. pbIsEnabled is ByRef, so when it is cleared or set here the caller sees the new value
    ''' and can hand it back for the next buffer. pacSource and plPosition are only read. Nodes are
    ''' appended and existing items are never cleared, except that the operator merge may remove the
    ''' last two.
    ''' </summary>
    Friend Sub ParseLines( _
        ByVal peKind As Defaults.MarkupKind, _
        ByRef pacSource() As Char, _
        ByRef plPosition As Integer, _
        ByRef colItems As ArrayList, _
        ByVal pbIsExpanded As Boolean, _
        ByRef pbIsEnabled As Boolean, _
        ByVal peElement As EnvDTE.vsCMElement, _
        ByVal pbMustExamineDeep As Boolean, _
        ByVal poOutline As Outline, _
        ByVal plDisplayLine As Integer, _
        ByVal plLine As Integer)

        ' Records which branch ran last so the catch block can log it. It is set only by the
        ' identifier branch and the entry 70259 branch, and never reset, so it names the most
        ' recent of those two, or is empty.
        Dim sProcedure As String = ""
        Dim bStart As Boolean
        Dim sbToken As StringBuilder
        Dim sChar As String
        Dim bWasInComment As Boolean
        Dim sVbToken As String
        Dim iCount As Integer
        Dim sPrevious As String, sLast As String
        Dim iLast As Integer
        Dim sCombined As String
        Dim oPrevious As FormatCommand.PrintNode, oCurrent As FormatCommand.PrintNode
        Dim bAllEndOfItems As Boolean
        Dim iIndex As Integer
        Dim oNode As FormatCommand.PrintNode
        Dim bIsLiteral As Boolean
        Dim sLastChar As String
        Dim bOnlyLetters As Boolean

        Try
            FormatCommand.Logger.BeginAction(StringTable.ReadString(70857), StringTable.ReadString(70150), "")
            sLast = ""
            sPrevious = ""
            bStart = True
            bWasInComment = False
            sVbToken = ""
            iCount = 0
            ' The scanner reads the buffer from plPosition onward. Peek looks at the next
            ' character without taking it, and Read takes it.
            mclsTokenScanner = New TextScanner(pacSource, plPosition)

            ' Resumes a block comment left open by an earlier call, before normal tokenizing
            ' starts. The text up to each line break or to the closing pair becomes one EndOfInput
            ' node.
            If mbIn_Comment Then
                sbToken = New StringBuilder
                Do While True
                    sChar = CStr(mclsTokenScanner.Peek())
                    Select Case sChar
                        ' A line end inside the comment flushes the text so far and adds an
                        ' EndBlock node. The loop goes on rather than exiting, so one comment can
                        ' span several lines of this buffer.
                        Case StringTable.ReadString(3272)
                            colItems.Add(New FormatCommand.PrintNode(FormatCommand.ItemKind.EndOfInput, sbToken.ToString(), pbIsExpanded, pbIsEnabled))
                            sChar = CStr(mclsTokenScanner.Read())
                            colItems.Add(New FormatCommand.PrintNode(FormatCommand.ItemKind.EndBlock, "", pbIsExpanded, pbIsEnabled))
                            sbToken = New StringBuilder
                        ' Stops without consuming the terminator and leaves mbIn_Comment True. The
                        ' main loop then peeks the same character, adds a Directive node and ends,
                        ' so an unfinished comment yields EndOfInput followed by Directive.
                        Case StringTable.ReadString(70161)
                            colItems.Add(New FormatCommand.PrintNode(FormatCommand.ItemKind.EndOfInput, sbToken.ToString(), pbIsExpanded, pbIsEnabled))
                            Exit Do
                        ' Only entry 70880 followed directly by entry 23060 closes the comment. A
                        ' lone 70880 stays in the text and scanning goes on with the next
                        ' character.
                        Case StringTable.ReadString(70880)
                            sChar = CStr(mclsTokenScanner.Read())
                            sbToken.Append(sChar)
                            If CStr(mclsTokenScanner.Peek()) = StringTable.ReadString(23060) Then
                                sChar = CStr(mclsTokenScanner.Read())
                                sbToken.Append(sChar)
                                colItems.Add(New FormatCommand.PrintNode(FormatCommand.ItemKind.EndOfInput, sbToken.ToString(), pbIsExpanded, pbIsEnabled))
                                mbIn_Comment = False
                                Exit Do
                            End If
                        Case Else
                            sChar = CStr(mclsTokenScanner.Read())
                            sbToken.Append(sChar)
                    End Select
                Loop
            End If

            ' Each pass peeks one character, consumes the whole token it starts, appends one node
            ' and remembers its text. The loop ends only at the terminator, at a line end, or
            ' through the comment branches that exit it directly.
            While True
                sChar = CStr(mclsTokenScanner.Peek())
                Select Case sChar
                    ' The terminator is not consumed. Its Directive node carries no text.
                    Case StringTable.ReadString(70161)
                        colItems.Add(New FormatCommand.PrintNode(FormatCommand.ItemKind.Directive, "", pbIsExpanded, pbIsEnabled))
                        Exit While
                    ' The line end is consumed, so the caller's next call starts after it. At most
                    ' one line end is handled outside comments per call.
                    Case StringTable.ReadString(3272)
                        sChar = CStr(mclsTokenScanner.Read())
                        colItems.Add(New FormatCommand.PrintNode(FormatCommand.ItemKind.EndBlock, "", pbIsExpanded, pbIsEnabled))
                        Exit While
                    ' A run of repeated entry-465 characters becomes one EndOfItems node. The
                    ' entry 21863 branch later checks for these nodes.
                    Case StringTable.ReadString(465)
                        sbToken = New StringBuilder
                        sChar = CStr(mclsTokenScanner.Read())
                        sbToken.Append(sChar)
                        Do While True
                            sChar = CStr(mclsTokenScanner.Peek())
                            Select Case sChar
                                Case StringTable.ReadString(465)
                                    sChar = CStr(mclsTokenScanner.Read())
                                    sbToken.Append(sChar)
                                Case Else
                                    Exit Do
                            End Select
                        Loop
                        colItems.Add(New FormatCommand.PrintNode(FormatCommand.ItemKind.EndOfItems, sbToken.ToString(), pbIsExpanded, pbIsEnabled))
                    ' An identifier starts with a character in the first two ranges or entry
                    ' 19895. Later characters may also come from the 19892–2737 range or be entry
                    ' 19898. Under Option Compare Text these ranges follow text sort order, not
                    ' character codes.
                    Case StringTable.ReadString(19880) To StringTable.ReadString(19883), StringTable.ReadString(19886) To StringTable.ReadString(19889), StringTable.ReadString(19895)
                        sbToken = New StringBuilder
                        sChar = CStr(mclsTokenScanner.Read())
                        sbToken.Append(sChar)
                        sProcedure = StringTable.ReadString(70883)
                        Do While True
                            sChar = CStr(mclsTokenScanner.Peek())
                            Select Case sChar
                                Case StringTable.ReadString(19880) To StringTable.ReadString(19883), StringTable.ReadString(19886) To StringTable.ReadString(19889), StringTable.ReadString(19892) To StringTable.ReadString(2737), StringTable.ReadString(19895), StringTable.ReadString(19898)
                                    sChar = CStr(mclsTokenScanner.Read())
                                    sbToken.Append(sChar)
                                Case Else
                                    Exit Do
                            End Select
                        Loop
                        ' Merging is tried only while the list holds two or three nodes, that is,
                        ' iLast is 1 or 2. With three nodes, iLast is 2, and the titles of nodes 1
                        ' and 2 are joined with the new token. If Settings accepts the result
                        ' as an operator, both nodes are removed and one combined Operator node
                        ' takes their place.
                        iLast = colItems.Count - 1
                        If iLast > 0 And iLast <= 2 Then
                            sCombined = ""
                            oPrevious = CType(colItems(iLast - 1), FormatCommand.PrintNode)
                            oCurrent = CType(colItems(iLast), FormatCommand.PrintNode)
                            sCombined = oPrevious.Title & oCurrent.Title & sbToken.ToString()
                            ' Example: the list holds [A, B, C], so iLast is 2. If B, C and the
                            ' new token together are found, RemoveRange(1, 2) leaves [A], and the
                            ' Operator node makes it [A, B·C·token]. With one node iLast is 0 and
                            ' only the token itself is tried.
                            If FormatCommand.Settings.Find(sCombined, peKind) Then
                                colItems.RemoveRange(iLast - 1, 2)
                                colItems.Add(New FormatCommand.PrintNode(FormatCommand.ItemKind.[Operator], sCombined, pbIsExpanded, pbIsEnabled))
                            ElseIf FormatCommand.Settings.Find(sbToken.ToString(), peKind) Then
                                colItems.Add(New FormatCommand.PrintNode(FormatCommand.ItemKind.[Operator], sbToken.ToString(), pbIsExpanded, pbIsEnabled))
                            Else
                                colItems.Add(New FormatCommand.PrintNode(FormatCommand.ItemKind.Link2, sbToken.ToString(), pbIsExpanded, pbIsEnabled))
                            End If
                        ElseIf FormatCommand.Settings.Find(sbToken.ToString(), peKind) Then
                            colItems.Add(New FormatCommand.PrintNode(FormatCommand.ItemKind.[Operator], sbToken.ToString(), pbIsExpanded, pbIsEnabled))
                        Else
                            colItems.Add(New FormatCommand.PrintNode(FormatCommand.ItemKind.Link2, sbToken.ToString(), pbIsExpanded, pbIsEnabled))
                        End If
                    ' Only entry 416 clears pbIsExpanded. Its own node and every later node in
                    ' this call are then built as not expanded, while entry 413 leaves the flag
                    ' alone.
                    Case StringTable.ReadString(413), StringTable.ReadString(416)
                        sbToken = New StringBuilder
                        sChar = CStr(mclsTokenScanner.Read())
                        sbToken.Append(sChar)
                        If sChar = StringTable.ReadString(416) Then pbIsExpanded = False
                        colItems.Add(New FormatCommand.PrintNode(FormatCommand.ItemKind.[Operator], sbToken.ToString(), pbIsExpanded, pbIsEnabled))
                    ' Clears pbIsExpanded before the node is built, so this node and every later
                    ' one in this call carry False. The caller's value is unchanged because the
                    ' parameter is ByVal.
                    Case StringTable.ReadString(12872)
                        sbToken = New StringBuilder
                        sChar = CStr(mclsTokenScanner.Read())
                        sbToken.Append(sChar)
                        pbIsExpanded = False
                        colItems.Add(New FormatCommand.PrintNode(FormatCommand.ItemKind.Whitespace, sbToken.ToString(), pbIsExpanded, pbIsEnabled))
                    ' The node keeps the enabled value it had on arrival. The flag is cleared
                    ' afterwards, so only later nodes, and the caller through ByRef, see False.
                    Case StringTable.ReadString(21866)
                        sbToken = New StringBuilder
                        sChar = CStr(mclsTokenScanner.Read())
                        sbToken.Append(sChar)
                        If pbIsEnabled Then
                            colItems.Add(New FormatCommand.PrintNode(FormatCommand.ItemKind.Whitespace, sbToken.ToString(), pbIsExpanded, pbIsEnabled))
                            pbIsEnabled = False
                        Else
                            colItems.Add(New FormatCommand.PrintNode(FormatCommand.ItemKind.Whitespace, sbToken.ToString(), pbIsExpanded, pbIsEnabled))
                        End If
                    ' Turns the enabled flag back on only when every node already in the list is
                    ' an EndOfItems run. An empty list counts as all EndOfItems, because the
                    ' backward loop never runs and bAllEndOfItems stays True.
                    Case StringTable.ReadString(21863)
                        bAllEndOfItems = True
                        sbToken = New StringBuilder
                        sChar = CStr(mclsTokenScanner.Read())
                        sbToken.Append(sChar)
                        ' Walks backwards and stops at the first node of any other kind. For
                        ' [EndOfItems, Other] the first check, on index 1, already fails.
                        For iIndex = colItems.Count - 1 To 0 Step -1
                            oNode = CType(colItems(iIndex), FormatCommand.PrintNode)
                            If oNode.ItemKind <> FormatCommand.ItemKind.EndOfItems Then
                                bAllEndOfItems = False
                                Exit For
                            End If
                        Next
                        ' Both branches add the same node. The only difference is that the flag is
                        ' set first, so the new node itself is built enabled.
                        If bAllEndOfItems Then
                            pbIsEnabled = True
                            colItems.Add(New FormatCommand.PrintNode(FormatCommand.ItemKind.Whitespace, sbToken.ToString(), pbIsExpanded, pbIsEnabled))
                        Else
                            colItems.Add(New FormatCommand.PrintNode(FormatCommand.ItemKind.Whitespace, sbToken.ToString(), pbIsExpanded, pbIsEnabled))
                        End If
                    ' A number-like run starts in the 19892–2737 range and may go on with entry
                    ' 1239. Entry 1239 on its own is caught by its own case further down.
                    Case StringTable.ReadString(19892) To StringTable.ReadString(2737)
                        sbToken = New StringBuilder
                        sChar = CStr(mclsTokenScanner.Read())
                        sbToken.Append(sChar)
                        Do While True
                            sChar = CStr(mclsTokenScanner.Peek())
                            Select Case sChar
                                Case StringTable.ReadString(19892) To StringTable.ReadString(2737), StringTable.ReadString(1239)
                                    sChar = CStr(mclsTokenScanner.Read())
                                    sbToken.Append(sChar)
                                Case Else
                                    Exit Do
                            End Select
                        Loop
                        colItems.Add(New FormatCommand.PrintNode(FormatCommand.ItemKind.Other, sbToken.ToString(), pbIsExpanded, pbIsEnabled))
                    ' The character after this one is consumed only when it is entry 70307;
                    ' any other character, a line end included, is left for the next pass.
                    Case StringTable.ReadString(70259)
                        bIsLiteral = False
                        sProcedure = StringTable.ReadString(70924)
                        sbToken = New StringBuilder
                        sChar = CStr(mclsTokenScanner.Read())
                        sbToken.Append(sChar)
                        sChar = CStr(mclsTokenScanner.Peek())
                        If sChar = StringTable.ReadString(70307) Then
                            bIsLiteral = True
                            sChar = CStr(mclsTokenScanner.Read())
                            sbToken.Append(sChar)
                            Do While True
                                sChar = CStr(mclsTokenScanner.Peek())
                                Select Case sChar
                                    ' Characters after the entry-70307 marker are taken while they
                                    ' fall in these ranges or are entry 70259. The run becomes an
                                    ' Other node, while a bare entry 70259 becomes a
                                    ' single-character Keyword.
                                    Case StringTable.ReadString(19880) To StringTable.ReadString(70310), StringTable.ReadString(19886) To StringTable.ReadString(70313), StringTable.ReadString(70259)
                                        sChar = CStr(mclsTokenScanner.Read())
                                        sbToken.Append(sChar)
                                    Case StringTable.ReadString(19892) To StringTable.ReadString(2737)
                                        sChar = CStr(mclsTokenScanner.Read())
                                        sbToken.Append(sChar)
                                    Case Else
                                        Exit Do
                                End Select
                            Loop
                        End If
                        If bIsLiteral Then
                            colItems.Add(New FormatCommand.PrintNode(FormatCommand.ItemKind.Other, sbToken.ToString(), pbIsExpanded, pbIsEnabled))
                        Else
                            colItems.Add(New FormatCommand.PrintNode(FormatCommand.ItemKind.Keyword, sbToken.ToString(), pbIsExpanded, pbIsEnabled))
                        End If
                    ' sPrevious holds the text of the node built in the previous pass, so this
                    ' looks back exactly one token. In the first pass it is empty and the test
                    ' fails.
                    Case StringTable.ReadString(1239)
                        sbToken = New StringBuilder
                        sChar = CStr(mclsTokenScanner.Read())
                        sbToken.Append(sChar)
                        ' When the outline counts as collapsed and the previous token equals entry
                        ' 70316, two more characters are read. The result is a three-character
                        ' Assignment node; otherwise the single character is a Keyword.
                        If IsCollapsedOutline(poOutline) And sPrevious.Length = 2 And sPrevious.Equals(StringTable.ReadString(70316)) Then
                            sChar = CStr(mclsTokenScanner.Read())
                            sbToken.Append(sChar)
                            sChar = CStr(mclsTokenScanner.Read())
                            sbToken.Append(sChar)
                            colItems.Add(New FormatCommand.PrintNode(FormatCommand.ItemKind.Assignment, sbToken.ToString(), pbIsExpanded, pbIsEnabled))
                        Else
                            colItems.Add(New FormatCommand.PrintNode(FormatCommand.ItemKind.Keyword, sbToken.ToString(), pbIsExpanded, pbIsEnabled))
                        End If
                    ' Tests the text ahead for two comment openers in order. Entry 38830 is
                    ' checked first, so it wins wherever both could match; if neither matches, the
                    ' character becomes a single Keyword.
                    Case StringTable.ReadString(23060)
                        ' This comment kind runs to the end of the line. Each exit below leaves
                        ' the outer While directly, so no Directive node follows it even at the
                        ' terminator.
                        If mclsTokenScanner.MatchesAhead(StringTable.ReadString(38830)) Then
                            sbToken = New StringBuilder
                            sbToken.Append(StringTable.ReadString(38830))
                            mclsTokenScanner.Advance(StringTable.ReadString(38830).Length)
                            Do While True
                                sChar = CStr(mclsTokenScanner.Peek())
                                Select Case sChar
                                    Case StringTable.ReadString(3272)
                                        colItems.Add(New FormatCommand.PrintNode(FormatCommand.ItemKind.EndOfInput, sbToken.ToString(), pbIsExpanded, pbIsEnabled))
                                        sChar = CStr(mclsTokenScanner.Read())
                                        colItems.Add(New FormatCommand.PrintNode(FormatCommand.ItemKind.EndBlock, "", pbIsExpanded, pbIsEnabled))
                                        Exit While
                                    ' Unlike the main loop, this exit adds only EndOfInput and no
                                    ' Directive node at the end of the buffer.
                                    Case StringTable.ReadString(70161)
                                        colItems.Add(New FormatCommand.PrintNode(FormatCommand.ItemKind.EndOfInput, sbToken.ToString(), pbIsExpanded, pbIsEnabled))
                                        Exit While
                                    Case Else
                                        sChar = CStr(mclsTokenScanner.Read())
                                        sbToken.Append(sChar)
                                End Select
                            Loop
                        ElseIf mclsTokenScanner.MatchesAhead(StringTable.ReadString(38835)) Then
                            sbToken = New StringBuilder
                            sbToken.Append(StringTable.ReadString(38835))
                            mclsTokenScanner.Advance(StringTable.ReadString(38835).Length)
                            mbIn_Comment = True
                            Do While True
                                sChar = CStr(mclsTokenScanner.Peek())
                                Select Case sChar
                                    Case StringTable.ReadString(3272)
                                        colItems.Add(New FormatCommand.PrintNode(FormatCommand.ItemKind.EndOfInput, sbToken.ToString(), pbIsExpanded, pbIsEnabled))
                                        sChar = CStr(mclsTokenScanner.Read())
                                        colItems.Add(New FormatCommand.PrintNode(FormatCommand.ItemKind.EndBlock, "", pbIsExpanded, pbIsEnabled))
                                        sbToken = New StringBuilder
                                    ' Ends the call with the comment still open. The text so far
                                    ' is flushed as EndOfInput, and the terminator is left unread.
                                    Case StringTable.ReadString(70161)
                                        colItems.Add(New FormatCommand.PrintNode(FormatCommand.ItemKind.EndOfInput, sbToken.ToString(), pbIsExpanded, pbIsEnabled))
                                        Exit While
                                    ' Finding the closing pair clears the flag and returns to the
                                    ' main loop. sPrevious then becomes the whole comment text.
                                    Case StringTable.ReadString(70880)
                                        sChar = CStr(mclsTokenScanner.Read())
                                        sbToken.Append(sChar)
                                        If CStr(mclsTokenScanner.Peek()) = StringTable.ReadString(23060) Then
                                            sChar = CStr(mclsTokenScanner.Read())
                                            sbToken.Append(sChar)
                                            colItems.Add(New FormatCommand.PrintNode(FormatCommand.ItemKind.EndOfInput, sbToken.ToString(), pbIsExpanded, pbIsEnabled))
                                            mbIn_Comment = False
                                            Exit Do
                                        End If
                                    Case Else
                                        sChar = CStr(mclsTokenScanner.Read())
                                        sbToken.Append(sChar)
                                End Select
                            Loop
                        Else
                            sbToken = New StringBuilder
                            sChar = CStr(mclsTokenScanner.Read())
                            sbToken.Append(sChar)
                            colItems.Add(New FormatCommand.PrintNode(FormatCommand.ItemKind.Keyword, sbToken.ToString(), pbIsExpanded, pbIsEnabled))
                        End If
                    Case StringTable.ReadString(42090)
                        sbToken = New StringBuilder
                        sChar = CStr(mclsTokenScanner.Read())
                        sbToken.Append(sChar)
                        colItems.Add(New FormatCommand.PrintNode(FormatCommand.ItemKind.Keyword, sbToken.ToString(), pbIsExpanded, pbIsEnabled))
                    ' A quoted run ends at the next entry 67715, unless the character just before
                    ' it was entry 1236.
                    Case StringTable.ReadString(67715)
                        sbToken = New StringBuilder
                        sChar = CStr(mclsTokenScanner.Read())
                        sbToken.Append(sChar)
                        sLastChar = ""
                        ' sLastChar starts empty, so the opening delimiter is never treated as
                        ' escaped. Example: opener, 1236, 67715, 67715 — the first 67715 is
                        ' escaped and becomes sLastChar, so the second one closes the run.
                        Do While True
                            sChar = CStr(mclsTokenScanner.Peek())
                            Select Case sChar
                                Case StringTable.ReadString(67715)
                                    sChar = CStr(mclsTokenScanner.Read())
                                    sbToken.Append(sChar)
                                    If sLastChar <> StringTable.ReadString(1236) Then
                                        Exit Do
                                    End If
                                    sLastChar = sChar
                                ' The terminator ends an unclosed run without being consumed. The
                                ' Label2 node is then followed by the main loop's Directive node.
                                Case StringTable.ReadString(70161)
                                    Exit Do
                                Case Else
                                    sChar = CStr(mclsTokenScanner.Read())
                                    sbToken.Append(sChar)
                                    sLastChar = sChar
                            End Select
                        Loop
                        colItems.Add(New FormatCommand.PrintNode(FormatCommand.ItemKind.Label2, sbToken.ToString(), pbIsExpanded, pbIsEnabled))
                    ' Reads up to and including the next entry 10782, or stops before the
                    ' terminator. It has no escape check, unlike the 67715 run.
                    Case StringTable.ReadString(10782)
                        sbToken = New StringBuilder
                        sChar = CStr(mclsTokenScanner.Read())
                        sbToken.Append(sChar)
                        Do While True
                            sChar = CStr(mclsTokenScanner.Peek())
                            Select Case sChar
                                Case StringTable.ReadString(10782)
                                    sChar = CStr(mclsTokenScanner.Read())
                                    sbToken.Append(sChar)
                                    Exit Do
                                Case StringTable.ReadString(70161)
                                    Exit Do
                                Case Else
                                    sChar = CStr(mclsTokenScanner.Read())
                                    sbToken.Append(sChar)
                            End Select
                        Loop
                        colItems.Add(New FormatCommand.PrintNode(FormatCommand.ItemKind.Label2, sbToken.ToString(), pbIsExpanded, pbIsEnabled))
                    ' Takes letters from the first two ranges, plus characters from the digit
                    ' range and entries 19895 and 19898, into one Comment node. It ends at the
                    ' first character outside those sets.
                    Case StringTable.ReadString(34316)
                        bOnlyLetters = True
                        sbToken = New StringBuilder
                        sChar = CStr(mclsTokenScanner.Read())
                        sbToken.Append(sChar)
                        Do While True
                            sChar = CStr(mclsTokenScanner.Peek())
                            Select Case sChar
                                Case StringTable.ReadString(19880) To StringTable.ReadString(19883), StringTable.ReadString(19886) To StringTable.ReadString(19889)
                                    sChar = CStr(mclsTokenScanner.Read())
                                    sbToken.Append(sChar)
                                Case StringTable.ReadString(19892) To StringTable.ReadString(2737), StringTable.ReadString(19895), StringTable.ReadString(19898)
                                    sChar = CStr(mclsTokenScanner.Read())
                                    sbToken.Append(sChar)
                                    bOnlyLetters = False
                                Case Else
                                    Exit Do
                            End Select
                        Loop
                        colItems.Add(New FormatCommand.PrintNode(FormatCommand.ItemKind.Comment, sbToken.ToString(), pbIsExpanded, pbIsEnabled))
                    ' Single characters that each become their own Keyword node. A character that
                    ' also has an earlier Case is handled by that earlier Case, because Select
                    ' Case takes the first match.
                    Case StringTable.ReadString(21679), StringTable.ReadString(1239), StringTable.ReadString(34313), StringTable.ReadString(107), StringTable.ReadString(110), StringTable.ReadString(20587), StringTable.ReadString(70259), StringTable.ReadString(23060), StringTable.ReadString(17514), StringTable.ReadString(71017), StringTable.ReadString(71020), StringTable.ReadString(71023)
                        sbToken = New StringBuilder
                        sChar = CStr(mclsTokenScanner.Read())
                        sbToken.Append(sChar)
                        colItems.Add(New FormatCommand.PrintNode(FormatCommand.ItemKind.Keyword, sbToken.ToString(), pbIsExpanded, pbIsEnabled))
                    Case StringTable.ReadString(12872), StringTable.ReadString(413), StringTable.ReadString(416), StringTable.ReadString(21863), StringTable.ReadString(21866), StringTable.ReadString(462), StringTable.ReadString(33077), StringTable.ReadString(29824)
                        sbToken = New StringBuilder
                        sChar = CStr(mclsTokenScanner.Read())
                        sbToken.Append(sChar)
                        colItems.Add(New FormatCommand.PrintNode(FormatCommand.ItemKind.Whitespace, sbToken.ToString(), pbIsExpanded, pbIsEnabled))
                    ' Any character not matched above is consumed alone as an Other node, so every
                    ' pass still moves the scanner forward.
                    Case Else
                        sbToken = New StringBuilder
                        sChar = CStr(mclsTokenScanner.Read())
                        sbToken.Append(sChar)
                        colItems.Add(New FormatCommand.PrintNode(FormatCommand.ItemKind.Other, sbToken.ToString(), pbIsExpanded, pbIsEnabled))
                End Select
                ' Keeps this token's text for the entry-1239 look-back in the next pass.
                sPrevious = sbToken.ToString()
                bStart = False
            End While
            ' Shrinks the list's capacity to its count. This runs only on a normal exit, not after
            ' an exception.
            colItems.TrimToSize()

        Catch ex As Exception
            ' Nodes added before the failure stay in colItems, and mbIn_Comment keeps whatever
            ' value it had when the exception was thrown.
            FormatCommand.LogError(ex, sProcedure)
        End Try
    End Sub

    ''' <summary>
    ''' A simpler tokenizer with fixed flags: every node is built not expanded and takes
    ''' mbAccolade_is_following as its enabled flag. It ignores comments and line ends, and it
    ''' neither reads nor changes mbIn_Comment.
    ''' </summary>
    Friend Sub ParseLines(ByRef pacSource() As Char, ByRef plPosition As Integer, ByRef colItems As ArrayList)

        Dim sProcedure As String = ""
        Dim bStart As Boolean
        Dim sbToken As StringBuilder
        Dim sChar As String
        Dim bIsExpanded As Boolean
        Dim iCount As Integer
        Dim sVbToken As String

        Try
            FormatCommand.Logger.BeginAction(StringTable.ReadString(70857), StringTable.ReadString(70150), "")
            bStart = True
            sChar = ""
            iCount = 0
            sVbToken = ""
            ' Never changes during the call, so every node from this overload is built not
            ' expanded.
            bIsExpanded = False
            mclsTokenScanner = New TextScanner(pacSource, plPosition)

            While True
                sChar = CStr(mclsTokenScanner.Peek())
                Select Case sChar
                    ' This is the only way out of the loop here. A line end does not stop the
                    ' scan; it falls to Case Else as a Whitespace node.
                    Case StringTable.ReadString(70161)
                        colItems.Add(New FormatCommand.PrintNode(FormatCommand.ItemKind.Directive, "", bIsExpanded, mbAccolade_is_following))
                        Exit While
                    Case StringTable.ReadString(465)
                        sbToken = New StringBuilder
                        sChar = CStr(mclsTokenScanner.Read())
                        sbToken.Append(sChar)
                        Do While True
                            sChar = CStr(mclsTokenScanner.Peek())
                            Select Case sChar
                                Case StringTable.ReadString(465)
                                    sChar = CStr(mclsTokenScanner.Read())
                                    sbToken.Append(sChar)
                                Case Else
                                    Exit Do
                            End Select
                        Loop
                        colItems.Add(New FormatCommand.PrintNode(FormatCommand.ItemKind.EndOfItems, sbToken.ToString(), bIsExpanded, mbAccolade_is_following))
                    ' Same identifier rule as the full overload, but the result is always a Link2
                    ' node. No operator lookup or merge with earlier nodes happens here.
                    Case StringTable.ReadString(19880) To StringTable.ReadString(19883), StringTable.ReadString(19886) To StringTable.ReadString(19889), StringTable.ReadString(19895)
                        sbToken = New StringBuilder
                        sChar = CStr(mclsTokenScanner.Read())
                        sbToken.Append(sChar)
                        Do While True
                            sChar = CStr(mclsTokenScanner.Peek())
                            Select Case sChar
                                Case StringTable.ReadString(19880) To StringTable.ReadString(19883), StringTable.ReadString(19886) To StringTable.ReadString(19889), StringTable.ReadString(19892) To StringTable.ReadString(2737), StringTable.ReadString(19895), StringTable.ReadString(19898)
                                    sChar = CStr(mclsTokenScanner.Read())
                                    sbToken.Append(sChar)
                                Case Else
                                    Exit Do
                            End Select
                        Loop
                        colItems.Add(New FormatCommand.PrintNode(FormatCommand.ItemKind.Link2, sbToken.ToString(), bIsExpanded, mbAccolade_is_following))
                    Case StringTable.ReadString(19892) To StringTable.ReadString(2737)
                        sbToken = New StringBuilder
                        sChar = CStr(mclsTokenScanner.Read())
                        sbToken.Append(sChar)
                        Do While True
                            sChar = CStr(mclsTokenScanner.Peek())
                            Select Case sChar
                                Case StringTable.ReadString(19892) To StringTable.ReadString(2737), StringTable.ReadString(1239)
                                    sChar = CStr(mclsTokenScanner.Read())
                                    sbToken.Append(sChar)
                                Case Else
                                    Exit Do
                            End Select
                        Loop
                        colItems.Add(New FormatCommand.PrintNode(FormatCommand.ItemKind.Other, sbToken.ToString(), bIsExpanded, mbAccolade_is_following))
                    ' Every other character, punctuation included, becomes a single-character
                    ' Whitespace node here, not Keyword or Other.
                    Case Else
                        sbToken = New StringBuilder
                        sChar = CStr(mclsTokenScanner.Read())
                        sbToken.Append(sChar)
                        colItems.Add(New FormatCommand.PrintNode(FormatCommand.ItemKind.Whitespace, sbToken.ToString(), bIsExpanded, mbAccolade_is_following))
                End Select
                bStart = False
            End While
            ' As in the full overload, this trim runs only when the loop ends normally at the
            ' terminator.
            colItems.TrimToSize()

        Catch ex As Exception
            FormatCommand.LogError(ex, sProcedure)
        End Try
    End Sub

#End Region

End Class
End Namespace
