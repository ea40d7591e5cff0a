' Splits a character array into a flat list of FormatCommand.PrintNode items for Visual Basic
' text, using the character classes held in StringTable. Each ParseItems call builds a new
' TextScanner over the array from the given position. It then repeatedly peeks one character,
' chooses a branch by the StringTable character or range it matches, consumes a run, and appends a
' node whose ItemKind records that branch. The scanner and the line-continuation flag live in
' fields, so IsKeyword without arguments and the continuation state depend on earlier parses.
' Option Compare Text makes every string comparison and Select Case range below case-insensitive.
Option Compare Text

Imports System.Text
Imports EnvDTE

Namespace App

''' <summary> Used to parse files using the syntax of the Visual Basic language. </summary>
Friend Class BasicCodeParser
    Implements IDisposable

    Private Const FormName As String = "clsParseBasic"

    'Member Level Variables
    Private aPartsList As ArrayList
    ''' <summary>
    ''' Assigned only by the full ParseItems overload, in the EndBlock branch just before that parse
    ''' stops, from the parameterless IsKeyword test on the scanner.
    ''' </summary>
    Private mbEndsWithKeyword As Boolean
    ''' <summary>
    ''' Replaced by every ParseItems call and released by ReleaseResources. It is Nothing before the
    ''' first parse and after disposal.
    ''' </summary>
    Private mSP As TextScanner
    Private mnOpenBraceCount As Integer
    ''' <summary>
    ''' Shared by both ParseItems overloads and kept between calls, so a continuation started at the
    ''' end of one parse is stamped on the nodes of the next. It is set by the continuation
    ''' character and cleared by the next StringTable 110 character; the short overload only reads
    ''' it.
    ''' </summary>
    Private mbLineContinued As Boolean
    Private mbLastPartWasSingleLine As Boolean
    ''' <summary>
    ''' Filled once per instance in the constructor and searched by both IsKeyword overloads through
    ''' TextScanner.EndsWithAny.
    ''' </summary>
    Private maKeywords() As String
    Private mnMaxLong As Integer

    ''' <summary>Indicates disposing has already been done</summary>
    Private mbIsDisposing As Boolean

#Region "Constructor"

    ''' <summary>Constructor</summary>
    Public Sub New()
        ' Every field gets a known starting value here, so a new parser carries no continuation or
        ' keyword state into its first ParseItems call.
        aPartsList = New ArrayList
        mnOpenBraceCount = 0
        mbLastPartWasSingleLine = False
        mbEndsWithKeyword = False
        mbLineContinued = False
        mnMaxLong = 0
        mnOpenBraceCount = 0

        With Me
            ' The keyword texts are looked up from StringTable when the parser is built, so each
            ' instance holds its own array and later lookups cost nothing.
            .maKeywords = New String() {
                StringTable.ReadString(8464),
                StringTable.ReadString(29824),
                StringTable.ReadString(462),
                StringTable.ReadString(413),
                StringTable.ReadString(70326),
                StringTable.ReadString(70331),
                StringTable.ReadString(70336),
                StringTable.ReadString(70343),
                StringTable.ReadString(70350),
                StringTable.ReadString(70357),
                StringTable.ReadString(70364),
                StringTable.ReadString(70371),
                StringTable.ReadString(70378),
                StringTable.ReadString(70385),
                StringTable.ReadString(70392),
                StringTable.ReadString(70401),
                StringTable.ReadString(70410),
                StringTable.ReadString(70415),
                StringTable.ReadString(70420),
                StringTable.ReadString(70425),
                StringTable.ReadString(70430),
                StringTable.ReadString(70439),
                StringTable.ReadString(70446),
                StringTable.ReadString(70451),
                StringTable.ReadString(70456),
                StringTable.ReadString(70463),
                StringTable.ReadString(70470),
                StringTable.ReadString(70475),
                StringTable.ReadString(70482),
                StringTable.ReadString(70489),
                StringTable.ReadString(70498),
                StringTable.ReadString(70515),
                StringTable.ReadString(70522),
                StringTable.ReadString(70537),
                StringTable.ReadString(70548),
                StringTable.ReadString(70557),
                StringTable.ReadString(70564),
                StringTable.ReadString(1239),
                StringTable.ReadString(70577),
                StringTable.ReadString(70598),
                StringTable.ReadString(70617),
                StringTable.ReadString(70628),
                StringTable.ReadString(70647),
                StringTable.ReadString(70670),
                StringTable.ReadString(70681),
                StringTable.ReadString(70690),
                StringTable.ReadString(70709),
                StringTable.ReadString(70720),
                StringTable.ReadString(70743),
                StringTable.ReadString(70754),
                StringTable.ReadString(70777),
                StringTable.ReadString(70790),
                StringTable.ReadString(70797),
                StringTable.ReadString(70808),
                StringTable.ReadString(70815),
                StringTable.ReadString(70836),
                StringTable.ReadString(70617)}
        End With
    End Sub

#End Region

    'Blocks and areas
    ''' <summary> Does the object passed correspond to a *collapsed* block of text? </summary>
    ''' <param name="vsOutline">The Outline object to check for collapse status.</param>
    Friend Function IsCollapsedOutline(ByVal vsOutline As BelveNex.Outlines.Outline) As Boolean
        ' The result is True only when three things hold: an outline was passed, the outline
        ' reports IsCollapsed, and the PrintCollapsed option is off. A missing outline therefore
        ' counts as not collapsed.
        Dim b As Boolean = False

        'If we have an actual outline as a parameter, check to see if IDE determines
        'that the data collapsed (i.e. hides outlined data)
        If vsOutline IsNot Nothing Then
            If vsOutline.IsCollapsed And Not FormatCommand.Options.CollapseSettings.PrintCollapsed Then b = True
        End If
        Return b
    End Function

    'Testing for keywords
    ''' <summary>
    ''' Tests whether the data ends with one of the keywords.
    ''' </summary>
    ''' <param name="sWord">Data to check.</param>
    ''' <returns>Boolean indicating result of test.</returns>
    Friend Overloads Function IsKeyword(ByVal sWord As String) As Boolean
        ' A separate scanner over the given text is used, so this overload does not move mSP or
        ' depend on a parse having run.
        Dim wordScanner As TextScanner = New TextScanner(sWord)
        Return wordScanner.EndsWithAny(maKeywords)
    End Function
    Friend Overloads Function IsKeyword() As Boolean
        ' This overload reads mSP, so it needs a prior ParseItems call, since mSP is Nothing
        ' before the first parse and after Dispose. The answer reflects wherever that scanner last
        ' stopped.
        Return mSP.EndsWithAny(maKeywords)
    End Function

#Region "Parse Methods"

    ''' <summary>Loop through data char by char and sort it into items</summary>
    Friend Overloads Sub ParseItems(ByRef aChars() As Char, ByRef aPosition As Integer,
        ByRef aItems As ArrayList, ByVal bIsExpanded As Boolean,
        ByVal eElementKind As vsCMElement,
        ByVal bOutputString As Boolean,
        ByVal vsOutline As BelveNex.Outlines.Outline,
        ByVal nIndentSize As Integer, ByVal nIndentLevel As Integer)

        ' Branches set this to a StringTable text as they start. The Catch block passes the last
        ' value to LogError, so a failure is reported with the branch most recently entered, or
        ' with an empty location if none ran.
        Dim sLocation As String = ""
        Dim nLeading As Integer
        Dim bFirstPass As Boolean
        Dim sb As StringBuilder
        Dim sChar As String
        Dim nIndent As Integer
        Dim sWord As String
        Dim nLast As Integer
        Dim sCombined As String
        Dim prevNode, lastNode As FormatCommand.PrintNode
        Dim sLastChar As String
        Dim bCommentOnly As Boolean

        Try
            FormatCommand.Logger.BeginAction(StringTable.ReadString(70123), StringTable.ReadString(70150), "")
            bFirstPass = True
            sChar = ""
            nLeading = 0
            sWord = ""

            ' Each call replaces mSP with a new scanner starting at aPosition. Anything parsed
            ' before is no longer reachable through IsKeyword.
            mSP = New TextScanner(aChars, aPosition)
            nLeading = 0
            ' Consumes the leading run of the StringTable 465 character and counts it in nLeading.
            ' These characters produce no node.
            While True
                sChar = mSP.Peek()
                Select Case sChar
                    Case StringTable.ReadString(465)
                        sChar = mSP.Read()
                        nLeading += 1
                    Case Else
                        Exit While
                End Select
            End While

            ' The expected indent is level times size. For example, level 2 with size 4 gives 8.
            ' With 10 leading characters the cursor is set to 8, so the scan continues from there.
            ' With 6 leading characters nothing changes, and all six stay consumed without a node.
            nIndent = nIndentLevel * nIndentSize
            If nLeading > nIndent Then mSP.Cursor = nIndent

            ' Each pass peeks one character and dispatches on it. Only the StringTable 70161 and
            ' 3272 branches leave the loop, and every other branch consumes at least one
            ' character, so the scanner always advances.
            While True
                sChar = mSP.Peek()
                Select Case sChar
                    Case StringTable.ReadString(70161)
                        ' This terminator is peeked but not read. It yields an empty Directive
                        ' node and ends the parse.
                        aItems.Add(New FormatCommand.PrintNode(FormatCommand.ItemKind.Directive, "", bIsExpanded, mbLineContinued))
                        Exit While

                    Case StringTable.ReadString(3272)
                        sChar = mSP.Read()
                        ' The other terminator is consumed and yields an empty EndBlock node.
                        ' Before leaving, the keyword test records whether the scanned text ends
                        ' with one of maKeywords.
                        aItems.Add(New FormatCommand.PrintNode(FormatCommand.ItemKind.EndBlock, "", bIsExpanded, mbLineContinued))
                        mbEndsWithKeyword = IsKeyword()
                        Exit While

                    Case StringTable.ReadString(465)
                        ' After the indent, any further run of the 465 character is collected
                        ' whole and emitted as one EndOfItems node with that run as its title.
                        sb = New StringBuilder()
                        sChar = mSP.Read()
                        sb.Append(sChar)
                        While True
                            sChar = mSP.Peek()
                            Select Case sChar
                                Case StringTable.ReadString(465)
                                    sChar = mSP.Read()
                                    sb.Append(sChar)
                                Case Else
                                    Exit While
                            End Select
                        End While
                        aItems.Add(New FormatCommand.PrintNode(FormatCommand.ItemKind.EndOfItems, sb.ToString(), bIsExpanded, mbLineContinued))

                    ' The first character of a word. If the scanner matches StringTable 70164
                    ' right after it, the rest of the line becomes one EndOfInput node. Otherwise
                    ' the word continues over the wider set of classes listed in the inner Case.
                    Case StringTable.ReadString(19880) To StringTable.ReadString(19883),
                         StringTable.ReadString(19886) To StringTable.ReadString(19889),
                         StringTable.ReadString(19895)
                        sb = New StringBuilder()
                        sChar = mSP.Read()
                        sb.Append(sChar)
                        If mSP.MatchesAhead(StringTable.ReadString(70164)) Then
                            sLocation = StringTable.ReadString(70173)
                            ' Reads up to, but not including, either terminator character, so the
                            ' main loop's next peek sees the terminator and finishes the parse.
                            While True
                                sChar = mSP.Peek()
                                Select Case sChar
                                    Case StringTable.ReadString(3272)
                                        Exit While
                                    Case StringTable.ReadString(70161)
                                        Exit While
                                    Case Else
                                        sChar = mSP.Read()
                                        sb.Append(sChar)
                                End Select
                            End While
                            aItems.Add(New FormatCommand.PrintNode(FormatCommand.ItemKind.EndOfInput, sb.ToString(), bIsExpanded, mbLineContinued))
                        Else
                            sLocation = StringTable.ReadString(70216)
                            While True
                                sChar = mSP.Peek()
                                Select Case sChar
                                    Case StringTable.ReadString(19880) To StringTable.ReadString(19883),
                                         StringTable.ReadString(19886) To StringTable.ReadString(19889),
                                         StringTable.ReadString(19892) To StringTable.ReadString(2737),
                                         StringTable.ReadString(19895),
                                         StringTable.ReadString(19898)
                                        sChar = mSP.Read()
                                        sb.Append(sChar)
                                    Case Else
                                        Exit While
                                End Select
                            End While

                            ' Operator merging is only tried when the list already holds two or
                            ' three items. A count of 3 gives nLast 2, so items 1 and 2 are joined
                            ' with the new word. A count of 0, 1 or 4 or more skips straight to
                            ' the single-word lookup.
                            nLast = aItems.Count - 1
                            sCombined = ""
                            If nLast > 0 And nLast <= 2 Then
                                sCombined = ""
                                prevNode = CType(aItems(nLast - 1), FormatCommand.PrintNode)
                                lastNode = CType(aItems(nLast), FormatCommand.PrintNode)
                                sCombined = prevNode.Title & lastNode.Title & sb.ToString()
                                ' If the two previous titles plus this word form a known operator,
                                ' the two previous nodes are removed and replaced by one Operator
                                ' node. Otherwise the word alone is looked up, and anything not
                                ' found becomes a Link2 node.
                                If FormatCommand.Settings.Find(sCombined, Defaults.MarkupKind.Operator) Then
                                    aItems.RemoveRange(nLast - 1, 2)
                                    aItems.Add(New FormatCommand.PrintNode(FormatCommand.ItemKind.Operator, sCombined, bIsExpanded, mbLineContinued))
                                ElseIf FormatCommand.Settings.Find(sb.ToString(), Defaults.MarkupKind.Operator) Then
                                    aItems.Add(New FormatCommand.PrintNode(FormatCommand.ItemKind.Operator, sb.ToString(), bIsExpanded, mbLineContinued))
                                Else
                                    aItems.Add(New FormatCommand.PrintNode(FormatCommand.ItemKind.Link2, sb.ToString(), bIsExpanded, mbLineContinued))
                                End If
                            Else
                                If FormatCommand.Settings.Find(sb.ToString(), Defaults.MarkupKind.Operator) Then
                                    aItems.Add(New FormatCommand.PrintNode(FormatCommand.ItemKind.Operator, sb.ToString(), bIsExpanded, mbLineContinued))
                                Else
                                    aItems.Add(New FormatCommand.PrintNode(FormatCommand.ItemKind.Link2, sb.ToString(), bIsExpanded, mbLineContinued))
                                End If
                            End If
                        End If

                    ' The node text comes from the peeked character, which is then consumed. The
                    ' continuation flag is raised before the node is built, so this Continuation
                    ' node already carries True.
                    Case StringTable.ReadString(107)
                        sb = New StringBuilder()
                        sb.Append(sChar)
                        sChar = mSP.Read()
                        mbLineContinued = True
                        aItems.Add(New FormatCommand.PrintNode(FormatCommand.ItemKind.Continuation, sb.ToString(), bIsExpanded, mbLineContinued))

                    ' The same character means different things depending on the flag. After a
                    ' continuation it ends that state and is emitted as a Continuation node
                    ' carrying False. Otherwise it is an ordinary Keyword node.
                    Case StringTable.ReadString(110)
                        sb = New StringBuilder()
                        sChar = mSP.Read()
                        sb.Append(sChar)
                        If mbLineContinued Then
                            mbLineContinued = False
                            aItems.Add(New FormatCommand.PrintNode(FormatCommand.ItemKind.Continuation, sb.ToString(), bIsExpanded, mbLineContinued))
                        Else
                            aItems.Add(New FormatCommand.PrintNode(FormatCommand.ItemKind.Keyword, sb.ToString(), bIsExpanded, mbLineContinued))
                        End If

                    ' A run in this range, which may also include the StringTable 1239 character
                    ' after its first character, is emitted as one Other node.
                    Case StringTable.ReadString(19892) To StringTable.ReadString(2737)
                        sb = New StringBuilder()
                        sChar = mSP.Read()
                        sb.Append(sChar)
                        While True
                            sChar = mSP.Peek()
                            Select Case sChar
                                Case StringTable.ReadString(19892) To StringTable.ReadString(2737),
                                     StringTable.ReadString(1239)
                                    sChar = mSP.Read()
                                    sb.Append(sChar)
                                Case Else
                                    Exit While
                            End Select
                        End While
                        aItems.Add(New FormatCommand.PrintNode(FormatCommand.ItemKind.Other, sb.ToString(), bIsExpanded, mbLineContinued))

                    ' A single character normally becomes an Other node by itself. When the
                    ' StringTable 70307 character follows, both are kept and the run extends over
                    ' the listed ranges and repeats of the first character.
                    Case StringTable.ReadString(70259)
                        sLocation = StringTable.ReadString(70262)
                        sb = New StringBuilder()
                        sChar = mSP.Read()
                        sb.Append(sChar)
                        sChar = mSP.Peek()
                        If sChar = StringTable.ReadString(70307) Then
                            sChar = mSP.Read()
                            sb.Append(sChar)
                            While True
                                sChar = mSP.Peek()
                                Select Case sChar
                                    Case StringTable.ReadString(19880) To StringTable.ReadString(70310),
                                         StringTable.ReadString(19886) To StringTable.ReadString(70313),
                                         StringTable.ReadString(70259)
                                        sChar = mSP.Read()
                                        sb.Append(sChar)
                                    Case StringTable.ReadString(19892) To StringTable.ReadString(2737)
                                        sChar = mSP.Read()
                                        sb.Append(sChar)
                                    Case Else
                                        Exit While
                                End Select
                            End While
                        End If
                        aItems.Add(New FormatCommand.PrintNode(FormatCommand.ItemKind.Other, sb.ToString(), bIsExpanded, mbLineContinued))

                    ' A single 1239 character becomes an Other node. Only when the outline counts
                    ' as collapsed and the scanner's Equals test against StringTable 70316
                    ' succeeds are two more characters read, giving a three-character Assignment
                    ' node.
                    Case StringTable.ReadString(1239)
                        sb = New StringBuilder()
                        sChar = mSP.Read()
                        sb.Append(sChar)
                        If IsCollapsedOutline(vsOutline) And mSP.Equals(StringTable.ReadString(70316)) Then
                            sChar = mSP.Read()
                            sb.Append(sChar)
                            sChar = mSP.Read()
                            sb.Append(sChar)
                            aItems.Add(New FormatCommand.PrintNode(FormatCommand.ItemKind.Assignment, sb.ToString(), bIsExpanded, mbLineContinued))
                        Else
                            aItems.Add(New FormatCommand.PrintNode(FormatCommand.ItemKind.Other, sb.ToString(), bIsExpanded, mbLineContinued))
                        End If

                    ' Everything from this character up to a terminator, excluding the terminator,
                    ' becomes one EndOfInput node. The main loop then ends on the terminator.
                    Case StringTable.ReadString(10782)
                        sb = New StringBuilder()
                        sChar = mSP.Read()
                        sb.Append(sChar)
                        While True
                            sChar = mSP.Peek()
                            Select Case sChar
                                Case StringTable.ReadString(3272)
                                    Exit While
                                Case StringTable.ReadString(70161)
                                    Exit While
                                Case Else
                                    sChar = mSP.Read()
                                    sb.Append(sChar)
                            End Select
                        End While
                        aItems.Add(New FormatCommand.PrintNode(FormatCommand.ItemKind.EndOfInput, sb.ToString(), bIsExpanded, mbLineContinued))

                    ' The character itself is always emitted as a one-character Keyword node,
                    ' whatever the checks below decide.
                    Case StringTable.ReadString(42090)
                        sb = New StringBuilder()
                        sChar = mSP.Read()
                        sb.Append(sChar)
                        aItems.Add(New FormatCommand.PrintNode(FormatCommand.ItemKind.Keyword, sb.ToString(), bIsExpanded, mbLineContinued))
                        ' This Read consumes one more character unless it ends the line. That
                        ' character appears in the output only as the start of the EndOfInput
                        ' text, and only when MatchesAhead succeeds.
                        sChar = mSP.Peek()
                        If sChar <> StringTable.ReadString(3272) AndAlso sChar <> StringTable.ReadString(70161) Then sChar = mSP.Read()
                        If sChar <> StringTable.ReadString(3272) AndAlso sChar <> StringTable.ReadString(70161) AndAlso mSP.MatchesAhead(StringTable.ReadString(70164)) Then
                            sb = New StringBuilder()
                            sb.Append(sChar)
                            While True
                                sChar = mSP.Peek()
                                Select Case sChar
                                    Case StringTable.ReadString(3272)
                                        Exit While
                                    Case StringTable.ReadString(70161)
                                        Exit While
                                    Case Else
                                        sChar = mSP.Read()
                                        sb.Append(sChar)
                                End Select
                            End While
                            aItems.Add(New FormatCommand.PrintNode(FormatCommand.ItemKind.EndOfInput, sb.ToString(), bIsExpanded, mbLineContinued))
                        End If

                    ' Collects text up to and including the next matching 67715 character. When
                    ' StringTable 70321 matches right after the closing character, two more
                    ' characters are added. The collection also stops, without consuming, at the
                    ' 70161 terminator, but not at the 3272 one. The result is one Label2 node.
                    Case StringTable.ReadString(67715)
                        sb = New StringBuilder()
                        sChar = mSP.Read()
                        sb.Append(sChar)
                        sLastChar = ""
                        While True
                            sChar = mSP.Peek()
                            Select Case sChar
                                Case StringTable.ReadString(67715)
                                    sChar = mSP.Read()
                                    sb.Append(sChar)
                                    If mSP.MatchesAhead(StringTable.ReadString(70321)) Then
                                        sChar = mSP.Read()
                                        sb.Append(sChar)
                                        sChar = mSP.Read()
                                        sb.Append(sChar)
                                        Exit While
                                    End If
                                    Exit While
                                Case StringTable.ReadString(70161)
                                    Exit While
                                Case Else
                                    sChar = mSP.Read()
                                    sb.Append(sChar)
                                    sLastChar = sChar
                            End Select
                        End While
                        aItems.Add(New FormatCommand.PrintNode(FormatCommand.ItemKind.Label2, sb.ToString(), bIsExpanded, mbLineContinued))

                    ' Emits the marker as its own Comment node, then gathers the following run
                    ' into a separate Whitespace node. That second node can have an empty title
                    ' when the next character is in neither listed set.
                    Case StringTable.ReadString(34316)
                        bCommentOnly = True
                        sb = New StringBuilder()
                        sChar = mSP.Read()
                        sb.Append(sChar)
                        aItems.Add(New FormatCommand.PrintNode(FormatCommand.ItemKind.Comment, sb.ToString(), bIsExpanded, mbLineContinued))
                        sb = New StringBuilder()
                        While True
                            sChar = mSP.Peek()
                            Select Case sChar
                                Case StringTable.ReadString(19880) To StringTable.ReadString(19883),
                                     StringTable.ReadString(19886) To StringTable.ReadString(19889)
                                    sChar = mSP.Read()
                                    sb.Append(sChar)
                                Case StringTable.ReadString(19892) To StringTable.ReadString(2737),
                                     StringTable.ReadString(19895),
                                     StringTable.ReadString(19898)
                                    sChar = mSP.Read()
                                    sb.Append(sChar)
                                    ' bCommentOnly starts True and turns False as soon as a
                                    ' character from the second set appears in the run after the
                                    ' marker.
                                    bCommentOnly = False
                                Case Else
                                    Exit While
                            End Select
                        End While
                        aItems.Add(New FormatCommand.PrintNode(FormatCommand.ItemKind.Whitespace, sb.ToString(), bIsExpanded, mbLineContinued))

                    ' Any character not matched above is emitted alone as a Whitespace node.
                    Case Else
                        sb = New StringBuilder()
                        sChar = mSP.Read()
                        sb.Append(sChar)
                        aItems.Add(New FormatCommand.PrintNode(FormatCommand.ItemKind.Whitespace, sb.ToString(), bIsExpanded, mbLineContinued))
                End Select
                bFirstPass = False
            End While

            ' Reached only after a terminator ends the loop. When an exception is thrown, the
            ' nodes already added stay in aItems and the trim is skipped.
            aItems.TrimToSize()

        Catch ex As Exception
            ' Exceptions are logged and not rethrown, so the caller gets whatever partial list was
            ' built and cannot tell a failed parse from a finished one.
            FormatCommand.LogError(ex, sLocation)
        End Try

    End Sub

    ''' <summary>Loop through data char by char and sort it into items</summary>
    Friend Overloads Sub ParseItems(ByRef aChars() As Char,
                                    ByRef aPosition As Integer,
                                    ByRef aItems As ArrayList)

        Dim sLocation As String = ""
        Dim bFirstPass As Boolean
        Dim sb As StringBuilder
        Dim sChar As String
        Dim bIsExpanded As Boolean
        Dim nCount As Integer
        Dim sWord As String

        Try
            ' A reduced tokenizer with no indent handling. Nodes are always built with bIsExpanded
            ' False, words become Link2 without operator lookup or merging, and only the 70161
            ' character ends the loop.
            FormatCommand.Logger.BeginAction(StringTable.ReadString(70123), StringTable.ReadString(70150), "")
            bFirstPass = True
            sChar = ""
            nCount = 0
            sWord = ""
            bIsExpanded = False

            ' Like the full overload, this replaces mSP, so a later parameterless IsKeyword call
            ' sees this scanner.
            mSP = New TextScanner(aChars, aPosition)
            While True
                sChar = mSP.Peek()
                Select Case sChar
                    ' The only exit from the loop. A 3272 character is not a terminator here, so
                    ' it falls through to the single-character Whitespace branch.
                    Case StringTable.ReadString(70161)
                        aItems.Add(New FormatCommand.PrintNode(FormatCommand.ItemKind.Directive, "", bIsExpanded, mbLineContinued))
                        Exit While

                    Case StringTable.ReadString(465)
                        sb = New StringBuilder()
                        sChar = mSP.Read()
                        sb.Append(sChar)
                        While True
                            sChar = mSP.Peek()
                            Select Case sChar
                                Case StringTable.ReadString(465)
                                    sChar = mSP.Read()
                                    sb.Append(sChar)
                                Case Else
                                    Exit While
                            End Select
                        End While
                        aItems.Add(New FormatCommand.PrintNode(FormatCommand.ItemKind.EndOfItems, sb.ToString(), bIsExpanded, mbLineContinued))

                    ' Uses the same word classes as the full overload, but always emits a Link2
                    ' node and never checks for an end-of-line match after the first character.
                    Case StringTable.ReadString(19880) To StringTable.ReadString(19883),
                         StringTable.ReadString(19886) To StringTable.ReadString(19889),
                         StringTable.ReadString(19895)
                        sb = New StringBuilder()
                        sChar = mSP.Read()
                        sb.Append(sChar)
                        While True
                            sChar = mSP.Peek()
                            Select Case sChar
                                Case StringTable.ReadString(19880) To StringTable.ReadString(19883),
                                     StringTable.ReadString(19886) To StringTable.ReadString(19889),
                                     StringTable.ReadString(19892) To StringTable.ReadString(2737),
                                     StringTable.ReadString(19895),
                                     StringTable.ReadString(19898)
                                    sChar = mSP.Read()
                                    sb.Append(sChar)
                                Case Else
                                    Exit While
                            End Select
                        End While
                        aItems.Add(New FormatCommand.PrintNode(FormatCommand.ItemKind.Link2, sb.ToString(), bIsExpanded, mbLineContinued))

                    Case StringTable.ReadString(19892) To StringTable.ReadString(2737)
                        sb = New StringBuilder()
                        sChar = mSP.Read()
                        sb.Append(sChar)
                        While True
                            sChar = mSP.Peek()
                            Select Case sChar
                                Case StringTable.ReadString(19892) To StringTable.ReadString(2737),
                                     StringTable.ReadString(1239)
                                    sChar = mSP.Read()
                                    sb.Append(sChar)
                                Case Else
                                    Exit While
                            End Select
                        End While
                        aItems.Add(New FormatCommand.PrintNode(FormatCommand.ItemKind.Other, sb.ToString(), bIsExpanded, mbLineContinued))

                    Case Else
                        sb = New StringBuilder()
                        sChar = mSP.Read()
                        sb.Append(sChar)
                        aItems.Add(New FormatCommand.PrintNode(FormatCommand.ItemKind.Whitespace, sb.ToString(), bIsExpanded, mbLineContinued))
                End Select
                bFirstPass = False
            End While

            aItems.TrimToSize()

        Catch ex As Exception
            FormatCommand.LogError(ex, sLocation)
        End Try

    End Sub

#End Region

#Region "IDisposable Support"

    ''' <summary>Implementing IDisposable</summary>
    Protected Overridable Sub ReleaseResources(ByVal disposing As Boolean)
        ' mSP is disposed only on the first call, and only when called with disposing True.
        ' Afterwards the field is Nothing, so a later parameterless IsKeyword call has no scanner.
        If Not mbIsDisposing Then
            If disposing Then
                If mSP IsNot Nothing Then
                    mSP.Dispose()
                    mSP = Nothing
                End If
            End If
        End If
        ' The flag is set even when disposing is False, so a later call with True no longer
        ' releases the scanner.
        mbIsDisposing = True
    End Sub

    ''' <summary>Dispose</summary>
    Friend Sub Dispose() Implements IDisposable.Dispose
        ' Releases the current scanner through ReleaseResources and tells the garbage collector
        ' not to run a finalizer for this instance.
        ReleaseResources(True)
        GC.SuppressFinalize(Me)
    End Sub

#End Region

End Class

End Namespace
