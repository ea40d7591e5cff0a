' Splits a span of source characters into a flat list of FormatCommand.PrintNode items, each
' carrying a node kind, the matched text and the current expanded and enabled flags. The full
' Parse reads one token at a time from a TextScanner, picks a branch by comparing the token with
' StringTable entries, and usually groups a run of related tokens into one node. Whether a block
' comment is still open is kept in a field between calls, so consecutive spans must go through one
' instance in order. The reduced Parse sorts tokens into fewer kinds with fixed flags. Option
' Compare Text makes every string comparison here case-insensitive, including the Select Case To
' ranges.
Option Compare Text

Imports EnvDTE
Imports BelveNex.Outlines

Namespace App

    Friend Class OutlineParser
        ' This class parses through a section of code text.
        Private Const ClassName As String = "clsParseSharp"
        Private cb_UserCancel As Boolean
        ''' <summary>
        ''' Each Parse overload replaces this scanner at the start of a call, so scanner position
        ''' never carries from one call to the next; only cb_InBlockComment does.
        ''' </summary>
        Private co_Parse As TextScanner
        Private cl_Level As Integer
        ''' <summary>
        ''' Enabled flag for the first indentation run of the full Parse and for every node of the
        ''' reduced Parse; the shown code only ever sets it to False.
        ''' </summary>
        Private _defaultNodeEnabled As Boolean
        ''' <summary>
        ''' True while a block comment opened by an earlier call has not yet been closed; the full
        ''' Parse reads it at the start of a call and sets or clears it as comment markers are
        ''' found.
        ''' </summary>
        Private cb_InBlockComment As Boolean
        Private ca_line() As String
        Private ci_currentline As Integer

        ''' <summary>
        ''' Starts with no open block comment, so the first span is tokenized as code and not as
        ''' comment text.
        ''' </summary>
        Public Sub New()
            cl_Level = 0
            cb_InBlockComment = False
            cb_UserCancel = False
            _defaultNodeEnabled = False
            ci_currentline = 0
            cl_Level = 0
        End Sub

        ''' <summary>
        ''' Returns True only when an outline is given, it is collapsed, and the ExpandCollapsed
        ''' option is off; a Nothing outline always gives False.
        ''' </summary>
        Private Function IsCollapsed(ByVal outline As Outline) As Boolean
            Dim result As Boolean = False
            If outline IsNot Nothing Then
                If outline.IsCollapsed And Not FormatCommand.Options.CollapseSettings.ExpandCollapsed Then result = True
            End If
            Return result
        End Function

        ''' <summary>
        ''' Lets a caller see, after a call, whether the span ended inside a block comment that the
        ''' next call will continue.
        ''' </summary>
        Friend ReadOnly Property InBlockComment() As Boolean
            Get
                Return cb_InBlockComment
            End Get
        End Property

        ''' <summary>
        ''' Appends nodes to items until the scanner reaches the entry-70161 token or a branch ends
        ''' the loop early. isEnabled is ByRef, so changes made by entry-21863 and entry-21866
        ''' tokens reach the caller and carry into later calls; isExpanded is ByVal, so turning it
        ''' off affects only the rest of this call. Any exception is logged and swallowed, leaving
        ''' the nodes added so far in items.
        ''' </summary>
        Friend Sub Parse(ByVal markupKind As Defaults.MarkupKind,
                         ByRef chars As Char(),
                         ByRef position As Integer,
                         ByRef items As ArrayList,
                         ByVal isExpanded As Boolean,
                         ByRef isEnabled As Boolean,
                         ByVal element As EnvDTE.vsCMElement,
                         ByVal ignoreCode As Boolean,
                         ByVal outline As Outline,
                         ByVal firstLine As Integer,
                         ByVal lastLine As Integer)
            ' Context text for the error log; the identifier and entry-70259 branches overwrite
            ' it, and it is never reset, so the log names the most recent of those branches that
            ' ran.
            Dim errorInfo As String = ""
            Dim buffer As Text.StringBuilder
            Dim token As String
            Dim count As Integer
            Dim assignText As String
            Dim lastIndex As Integer
            Dim combined As String
            Dim previousNode As FormatCommand.PrintNode
            Dim lastNode As FormatCommand.PrintNode
            Dim onlyIndents As Boolean
            Dim index As Integer
            Dim node As FormatCommand.PrintNode
            Dim isQualified As Boolean
            Dim lastChar As String
            Dim onlyLetters As Boolean
            Try
                FormatCommand.Logger.BeginAction(StringTable.ReadString(71389), StringTable.ReadString(70150), "")
                ' Holds the text of the previous node; starting empty stops the assignment rule at
                ' the entry-1239 branch from firing on the first token.
                assignText = ""
                co_Parse = New TextScanner(chars, position)

                ' Count the leading indentation.
                count = 0
                ' Consumes each leading indentation token and counts it; the run becomes one node
                ' made of that many space characters.
                While True
                    token = CStr(co_Parse.Peek())
                    Select Case token
                        Case StringTable.ReadString(465)
                            token = CStr(co_Parse.Read())
                            count = count + 1
                        Case Else
                            Exit While
                    End Select
                End While
                ' The first indentation run is always emitted, even when ignoreCode is set. Its
                ' enabled flag comes from _defaultNodeEnabled, which the shown code sets only to
                ' False, not from isEnabled.
                If count > 0 Then
                    items.Add(New FormatCommand.PrintNode(FormatCommand.ItemKind.EndOfItems, New String(" "c, count), isExpanded, _defaultNodeEnabled))
                End If

                ' Reset for this call; the identifier branch sets it from the current item count.
                lastIndex = -1

                ' Continue a block comment that was started on an earlier line.
                If cb_InBlockComment Then
                    ' Comment text collects here until a line break, the end token or the closing
                    ' marker pair ends a piece.
                    buffer = New Text.StringBuilder()
                    While True
                        token = CStr(co_Parse.Peek())
                        Select Case token
                            ' Flushes the collected comment text, consumes the token, adds an
                            ' EndBlock node and keeps reading, so a comment can cover several such
                            ' breaks within one span.
                            Case StringTable.ReadString(3272)
                                items.Add(New FormatCommand.PrintNode(FormatCommand.ItemKind.EndOfInput, buffer.ToString(), isExpanded, isEnabled))
                                token = CStr(co_Parse.Read())
                                items.Add(New FormatCommand.PrintNode(FormatCommand.ItemKind.EndBlock, "", isExpanded, isEnabled))
                                buffer = New Text.StringBuilder()
                            ' Ends the span while the comment is still open; cb_InBlockComment
                            ' stays True so the next call resumes here. The main loop then sees
                            ' the same token and adds its Directive node.
                            Case StringTable.ReadString(70161)
                                items.Add(New FormatCommand.PrintNode(FormatCommand.ItemKind.EndOfInput, buffer.ToString(), isExpanded, isEnabled))
                                Exit While
                            ' The first marker of the closing pair is always appended; only if
                            ' entry 23060 follows is the comment closed. Otherwise the loop
                            ' re-peeks, so a later marker can still start the closing pair.
                            Case StringTable.ReadString(70880)
                                token = CStr(co_Parse.Read())
                                buffer.Append(token)
                                If CStr(co_Parse.Peek()) = StringTable.ReadString(23060) Then
                                    token = CStr(co_Parse.Read())
                                    buffer.Append(token)
                                    items.Add(New FormatCommand.PrintNode(FormatCommand.ItemKind.EndOfInput, buffer.ToString(), isExpanded, isEnabled))
                                    cb_InBlockComment = False
                                    Exit While
                                End If
                            Case Else
                                token = CStr(co_Parse.Read())
                                buffer.Append(token)
                        End Select
                    End While
                End If

                ' When no block comment was continued, the first loop already consumed all leading
                ' indentation, so this count is 0; it only finds indentation following a block
                ' comment that closed in this span.
                count = 0
                While True
                    token = CStr(co_Parse.Peek())
                    Select Case token
                        Case StringTable.ReadString(465)
                            token = CStr(co_Parse.Read())
                            count = count + 1
                        Case Else
                            Exit While
                    End Select
                End While
                ' Unlike the first run, this one is skipped when ignoreCode is set and uses
                ' isEnabled.
                If Not ignoreCode Then
                    If count > 0 Then
                        items.Add(New FormatCommand.PrintNode(FormatCommand.ItemKind.EndOfItems, New String(" "c, count), isExpanded, isEnabled))
                    End If
                End If

                ' Each iteration peeks one token, lets the matching branch consume it (and its
                ' run), adds the node or nodes, then records the node text in assignText. Select
                ' Case runs only the first matching Case, so order decides which branch owns a
                ' token.
                Do While True
                    token = CStr(co_Parse.Peek())
                    Select Case token
                        ' The end token is peeked but not consumed; an empty Directive node marks
                        ' the end of the span.
                        Case StringTable.ReadString(70161)
                            items.Add(New FormatCommand.PrintNode(FormatCommand.ItemKind.Directive, "", isExpanded, isEnabled))
                            Exit Do

                        ' Consumes the token, adds an empty EndBlock node and stops, so anything
                        ' after it in chars is left for a later call.
                        Case StringTable.ReadString(3272)
                            token = CStr(co_Parse.Read())
                            items.Add(New FormatCommand.PrintNode(FormatCommand.ItemKind.EndBlock, "", isExpanded, isEnabled))
                            Exit Do

                        ' Indentation inside the line is kept as one node holding the run's actual
                        ' text, not a rebuilt space string.
                        Case StringTable.ReadString(465)
                            buffer = New Text.StringBuilder()
                            token = CStr(co_Parse.Read())
                            buffer.Append(token)
                            While True
                                token = CStr(co_Parse.Peek())
                                Select Case token
                                    Case StringTable.ReadString(465)
                                        token = CStr(co_Parse.Read())
                                        buffer.Append(token)
                                    Case Else
                                        Exit While
                                End Select
                            End While
                            items.Add(New FormatCommand.PrintNode(FormatCommand.ItemKind.EndOfItems, buffer.ToString(), isExpanded, isEnabled))

                        ' Starts an identifier-like run: the first token must fall in these
                        ' ranges, later tokens may also fall in the 19892 to 2737 range or be
                        ' entry 19898.
                        Case StringTable.ReadString(19880) To StringTable.ReadString(19883), StringTable.ReadString(19886) To StringTable.ReadString(19889), StringTable.ReadString(19895)
                            buffer = New Text.StringBuilder()
                            token = CStr(co_Parse.Read())
                            buffer.Append(token)
                            errorInfo = StringTable.ReadString(70883)
                            While True
                                token = CStr(co_Parse.Peek())
                                Select Case token
                                    Case StringTable.ReadString(19880) To StringTable.ReadString(19883), StringTable.ReadString(19886) To StringTable.ReadString(19889), StringTable.ReadString(19892) To StringTable.ReadString(2737), StringTable.ReadString(19895), StringTable.ReadString(19898)
                                        token = CStr(co_Parse.Read())
                                        buffer.Append(token)
                                    Case Else
                                        Exit While
                                End Select
                            End While

                            ' Index of the last node before this run is added.
                            lastIndex = items.Count - 1
                            ' Only when items held 2 or 3 nodes (lastIndex 1 or 2) is a three-part
                            ' join tried. Example: with 3 nodes, lastIndex is 2, so items(1),
                            ' items(2) and the run are joined; with 1 node, lastIndex is 0 and
                            ' only the run itself is looked up.
                            If lastIndex > 0 And lastIndex <= 2 Then
                                combined = ""
                                previousNode = CType(items(lastIndex - 1), FormatCommand.PrintNode)
                                lastNode = CType(items(lastIndex), FormatCommand.PrintNode)
                                combined = previousNode.Title & lastNode.Title & buffer.ToString()
                                ' If the joined text is a known setting for this markupKind, the
                                ' two earlier nodes are removed and replaced by one Operator node
                                ' for the whole text.
                                If FormatCommand.Settings.Find(combined, markupKind) Then
                                    items.RemoveRange(lastIndex - 1, 2)
                                    items.Add(New FormatCommand.PrintNode(FormatCommand.ItemKind.Operator, combined, isExpanded, isEnabled))
                                Else
                                    ' Otherwise the run alone becomes an Operator if it is a known
                                    ' setting, else a Link2 node; the earlier nodes stay.
                                    If FormatCommand.Settings.Find(buffer.ToString(), markupKind) Then
                                        items.Add(New FormatCommand.PrintNode(FormatCommand.ItemKind.Operator, buffer.ToString(), isExpanded, isEnabled))
                                    Else
                                        items.Add(New FormatCommand.PrintNode(FormatCommand.ItemKind.Link2, buffer.ToString(), isExpanded, isEnabled))
                                    End If
                                End If
                            Else
                                If FormatCommand.Settings.Find(buffer.ToString(), markupKind) Then
                                    items.Add(New FormatCommand.PrintNode(FormatCommand.ItemKind.Operator, buffer.ToString(), isExpanded, isEnabled))
                                Else
                                    items.Add(New FormatCommand.PrintNode(FormatCommand.ItemKind.Link2, buffer.ToString(), isExpanded, isEnabled))
                                End If
                            End If

                        ' Each of these tokens becomes a one-token Operator node.
                        Case StringTable.ReadString(413), StringTable.ReadString(416)
                            buffer = New Text.StringBuilder()
                            token = CStr(co_Parse.Read())
                            buffer.Append(token)
                            ' Expansion is turned off before this node is built, so it and every
                            ' later node in this call are added with isExpanded False.
                            If token = StringTable.ReadString(416) Then isExpanded = False
                            items.Add(New FormatCommand.PrintNode(FormatCommand.ItemKind.Operator, buffer.ToString(), isExpanded, isEnabled))

                        ' This token also turns expansion off, for its own node and the rest of
                        ' the call.
                        Case StringTable.ReadString(12872)
                            buffer = New Text.StringBuilder()
                            token = CStr(co_Parse.Read())
                            buffer.Append(token)
                            isExpanded = False
                            items.Add(New FormatCommand.PrintNode(FormatCommand.ItemKind.Whitespace, buffer.ToString(), isExpanded, isEnabled))

                        ' Both branches add the same node; the first such token seen while enabled
                        ' still carries True, and only nodes after it are disabled, both here and
                        ' in the caller.
                        Case StringTable.ReadString(21866)
                            buffer = New Text.StringBuilder()
                            token = CStr(co_Parse.Read())
                            buffer.Append(token)
                            If isEnabled Then
                                items.Add(New FormatCommand.PrintNode(FormatCommand.ItemKind.Whitespace, buffer.ToString(), isExpanded, isEnabled))
                                isEnabled = False
                            Else
                                items.Add(New FormatCommand.PrintNode(FormatCommand.ItemKind.Whitespace, buffer.ToString(), isExpanded, isEnabled))
                            End If

                        ' Re-enables nodes only when this token is preceded by indentation alone.
                        Case StringTable.ReadString(21863)
                            onlyIndents = True
                            buffer = New Text.StringBuilder()
                            token = CStr(co_Parse.Read())
                            buffer.Append(token)
                            ' Scans back from the newest node; any node that is not an indentation
                            ' node clears onlyIndents. With an empty list the loop does not run,
                            ' so onlyIndents stays True.
                            For index = items.Count - 1 To 0 Step -1
                                node = CType(items(index), FormatCommand.PrintNode)
                                If Not (node.ItemKind = FormatCommand.ItemKind.EndOfItems) Then
                                    onlyIndents = False
                                    Exit For
                                End If
                            Next
                            ' Example: items holds only one EndOfItems node, so isEnabled becomes
                            ' True and this node and all later ones, here and in the caller, are
                            ' enabled.
                            If onlyIndents Then
                                isEnabled = True
                                items.Add(New FormatCommand.PrintNode(FormatCommand.ItemKind.Whitespace, buffer.ToString(), isExpanded, isEnabled))
                            Else
                                items.Add(New FormatCommand.PrintNode(FormatCommand.ItemKind.Whitespace, buffer.ToString(), isExpanded, isEnabled))
                            End If

                        ' Gathers a run of tokens in this range, also allowing entry 1239 inside
                        ' it, into one Other node.
                        Case StringTable.ReadString(19892) To StringTable.ReadString(2737)
                            buffer = New Text.StringBuilder()
                            token = CStr(co_Parse.Read())
                            buffer.Append(token)
                            While True
                                token = CStr(co_Parse.Peek())
                                Select Case token
                                    Case StringTable.ReadString(19892) To StringTable.ReadString(2737), StringTable.ReadString(1239)
                                        token = CStr(co_Parse.Read())
                                        buffer.Append(token)
                                    Case Else
                                        Exit While
                                End Select
                            End While
                            items.Add(New FormatCommand.PrintNode(FormatCommand.ItemKind.Other, buffer.ToString(), isExpanded, isEnabled))

                        ' An entry-70259 token alone becomes a Keyword; followed by entry 70307 it
                        ' starts a qualified run that becomes an Other node.
                        Case StringTable.ReadString(70259)
                            isQualified = False
                            errorInfo = StringTable.ReadString(70924)
                            buffer = New Text.StringBuilder()
                            token = CStr(co_Parse.Read())
                            buffer.Append(token)
                            token = CStr(co_Parse.Peek())
                            If token = StringTable.ReadString(70307) Then
                                isQualified = True
                                token = CStr(co_Parse.Read())
                                buffer.Append(token)
                                While True
                                    token = CStr(co_Parse.Peek())
                                    Select Case token
                                        ' After the qualifier, tokens in these ranges, in the
                                        ' 19892 to 2737 range, or a further entry 70259 extend the
                                        ' run; any other token ends it without being consumed.
                                        Case StringTable.ReadString(19880) To StringTable.ReadString(70310), StringTable.ReadString(19886) To StringTable.ReadString(70313), StringTable.ReadString(70259)
                                            token = CStr(co_Parse.Read())
                                            buffer.Append(token)
                                        Case StringTable.ReadString(19892) To StringTable.ReadString(2737)
                                            token = CStr(co_Parse.Read())
                                            buffer.Append(token)
                                        Case Else
                                            Exit While
                                    End Select
                                End While
                            End If
                            If isQualified Then
                                items.Add(New FormatCommand.PrintNode(FormatCommand.ItemKind.Other, buffer.ToString(), isExpanded, isEnabled))
                            Else
                                items.Add(New FormatCommand.PrintNode(FormatCommand.ItemKind.Keyword, buffer.ToString(), isExpanded, isEnabled))
                            End If

                        ' A lone entry-1239 token becomes a Keyword, unless the assignment rule
                        ' below applies.
                        Case StringTable.ReadString(1239)
                            buffer = New Text.StringBuilder()
                            token = CStr(co_Parse.Read())
                            buffer.Append(token)
                            ' Applies only when the outline counts as collapsed and the previous
                            ' node's text is the two-character entry 70316; the And operators
                            ' evaluate every part, not stopping early.
                            If IsCollapsed(outline) And assignText.Length = 2 And assignText.Equals(StringTable.ReadString(70316)) Then
                                ' Two more tokens are read without checking what they are, so the
                                ' Assignment node holds exactly three tokens.
                                token = CStr(co_Parse.Read())
                                buffer.Append(token)
                                token = CStr(co_Parse.Read())
                                buffer.Append(token)
                                items.Add(New FormatCommand.PrintNode(FormatCommand.ItemKind.Assignment, buffer.ToString(), isExpanded, isEnabled))
                            Else
                                items.Add(New FormatCommand.PrintNode(FormatCommand.ItemKind.Keyword, buffer.ToString(), isExpanded, isEnabled))
                            End If

                        ' Entry 23060 may open a line comment, a block comment, or stand alone as
                        ' a Keyword, depending on the text after it.
                        Case StringTable.ReadString(23060)
                            If co_Parse.MatchesAhead(StringTable.ReadString(38830)) Then
                                ' Line comment: the rest of the line is comment text.
                                buffer = New Text.StringBuilder()
                                buffer.Append(StringTable.ReadString(38830))
                                ' The marker is appended as a whole and the scanner is advanced by
                                ' its length, not read token by token.
                                co_Parse.Advance(StringTable.ReadString(38830).Length)
                                While True
                                    token = CStr(co_Parse.Peek())
                                    Select Case token
                                        ' The line comment ends here: its text becomes an
                                        ' EndOfInput node, then an EndBlock node, and the whole Do
                                        ' loop stops.
                                        Case StringTable.ReadString(3272)
                                            items.Add(New FormatCommand.PrintNode(FormatCommand.ItemKind.EndOfInput, buffer.ToString(), isExpanded, isEnabled))
                                            token = CStr(co_Parse.Read())
                                            items.Add(New FormatCommand.PrintNode(FormatCommand.ItemKind.EndBlock, "", isExpanded, isEnabled))
                                            Exit Do
                                        ' The end token stops both loops; the comment text is
                                        ' flushed but no Directive node is added here.
                                        Case StringTable.ReadString(70161)
                                            items.Add(New FormatCommand.PrintNode(FormatCommand.ItemKind.EndOfInput, buffer.ToString(), isExpanded, isEnabled))
                                            Exit Do
                                        Case Else
                                            token = CStr(co_Parse.Read())
                                            buffer.Append(token)
                                    End Select
                                End While
                            Else
                                If co_Parse.MatchesAhead(StringTable.ReadString(38835)) Then
                                    ' Block comment: it may continue on the following lines.
                                    buffer = New Text.StringBuilder()
                                    buffer.Append(StringTable.ReadString(38835))
                                    co_Parse.Advance(StringTable.ReadString(38835).Length)
                                    ' Set before reading, so the state survives if the span ends
                                    ' before the comment closes.
                                    cb_InBlockComment = True
                                    While True
                                        token = CStr(co_Parse.Peek())
                                        Select Case token
                                            ' A break inside the comment flushes the text so far,
                                            ' adds an EndBlock node and keeps reading as comment.
                                            Case StringTable.ReadString(3272)
                                                items.Add(New FormatCommand.PrintNode(FormatCommand.ItemKind.EndOfInput, buffer.ToString(), isExpanded, isEnabled))
                                                token = CStr(co_Parse.Read())
                                                items.Add(New FormatCommand.PrintNode(FormatCommand.ItemKind.EndBlock, "", isExpanded, isEnabled))
                                                buffer = New Text.StringBuilder()
                                            ' Leaves the main loop with cb_InBlockComment still
                                            ' True; the next call picks up at the continuation
                                            ' block.
                                            Case StringTable.ReadString(70161)
                                                items.Add(New FormatCommand.PrintNode(FormatCommand.ItemKind.EndOfInput, buffer.ToString(), isExpanded, isEnabled))
                                                Exit Do
                                            ' On the closing pair the flag is cleared and only the
                                            ' inner While exits, so the main loop keeps tokenizing
                                            ' the rest of the span as code.
                                            Case StringTable.ReadString(70880)
                                                token = CStr(co_Parse.Read())
                                                buffer.Append(token)
                                                If CStr(co_Parse.Peek()) = StringTable.ReadString(23060) Then
                                                    token = CStr(co_Parse.Read())
                                                    buffer.Append(token)
                                                    items.Add(New FormatCommand.PrintNode(FormatCommand.ItemKind.EndOfInput, buffer.ToString(), isExpanded, isEnabled))
                                                    cb_InBlockComment = False
                                                    Exit While
                                                End If
                                            Case Else
                                                token = CStr(co_Parse.Read())
                                                buffer.Append(token)
                                        End Select
                                    End While
                                Else
                                    ' Neither comment marker follows, so the single token is a
                                    ' Keyword.
                                    buffer = New Text.StringBuilder()
                                    token = CStr(co_Parse.Read())
                                    buffer.Append(token)
                                    items.Add(New FormatCommand.PrintNode(FormatCommand.ItemKind.Keyword, buffer.ToString(), isExpanded, isEnabled))
                                End If
                            End If

                        ' A single-token Keyword.
                        Case StringTable.ReadString(42090)
                            buffer = New Text.StringBuilder()
                            token = CStr(co_Parse.Read())
                            buffer.Append(token)
                            items.Add(New FormatCommand.PrintNode(FormatCommand.ItemKind.Keyword, buffer.ToString(), isExpanded, isEnabled))

                        ' Reads a delimited run up to the next entry-67715 token, or up to the end
                        ' token if none appears; either way one Label2 node is added.
                        Case StringTable.ReadString(67715)
                            buffer = New Text.StringBuilder()
                            token = CStr(co_Parse.Read())
                            buffer.Append(token)
                            lastChar = ""
                            While True
                                token = CStr(co_Parse.Peek())
                                Select Case token
                                    Case StringTable.ReadString(67715)
                                        token = CStr(co_Parse.Read())
                                        buffer.Append(token)
                                        ' A closing delimiter right after an entry-1236 token is
                                        ' kept in the run and does not end it. Since lastChar then
                                        ' becomes that delimiter, a second delimiter directly
                                        ' after it does end the run.
                                        If Not (lastChar = StringTable.ReadString(1236)) Then
                                            Exit While
                                        End If
                                        lastChar = token
                                    Case StringTable.ReadString(70161)
                                        Exit While
                                    Case Else
                                        token = CStr(co_Parse.Read())
                                        buffer.Append(token)
                                        lastChar = token
                                End Select
                            End While
                            items.Add(New FormatCommand.PrintNode(FormatCommand.ItemKind.Label2, buffer.ToString(), isExpanded, isEnabled))

                        ' Same delimited-run shape for entry 10782, with no exception for a
                        ' preceding token: the next entry-10782 token always closes it.
                        Case StringTable.ReadString(10782)
                            buffer = New Text.StringBuilder()
                            token = CStr(co_Parse.Read())
                            buffer.Append(token)
                            While True
                                token = CStr(co_Parse.Peek())
                                Select Case token
                                    Case StringTable.ReadString(10782)
                                        token = CStr(co_Parse.Read())
                                        buffer.Append(token)
                                        Exit While
                                    Case StringTable.ReadString(70161)
                                        Exit While
                                    Case Else
                                        token = CStr(co_Parse.Read())
                                        buffer.Append(token)
                                End Select
                            End While
                            items.Add(New FormatCommand.PrintNode(FormatCommand.ItemKind.Label2, buffer.ToString(), isExpanded, isEnabled))

                        ' Gathers the entry-34316 token and the following letter-range and other
                        ' listed tokens into one Comment node; the first token outside those lists
                        ' ends the run unconsumed.
                        Case StringTable.ReadString(34316)
                            onlyLetters = True
                            buffer = New Text.StringBuilder()
                            token = CStr(co_Parse.Read())
                            buffer.Append(token)
                            While True
                                token = CStr(co_Parse.Peek())
                                Select Case token
                                    Case StringTable.ReadString(19880) To StringTable.ReadString(19883), StringTable.ReadString(19886) To StringTable.ReadString(19889)
                                        token = CStr(co_Parse.Read())
                                        buffer.Append(token)
                                    Case StringTable.ReadString(19892) To StringTable.ReadString(2737), StringTable.ReadString(19895), StringTable.ReadString(19898)
                                        token = CStr(co_Parse.Read())
                                        buffer.Append(token)
                                        onlyLetters = False
                                    Case Else
                                        Exit While
                                End Select
                            End While
                            items.Add(New FormatCommand.PrintNode(FormatCommand.ItemKind.Comment, buffer.ToString(), isExpanded, isEnabled))

                        ' One-token Keyword nodes. Entries 1239, 70259 and 23060 also appear in
                        ' earlier Cases, so those branches handle them and they never reach here.
                        Case StringTable.ReadString(21679), StringTable.ReadString(1239), StringTable.ReadString(34313), StringTable.ReadString(107), StringTable.ReadString(110), StringTable.ReadString(20587), StringTable.ReadString(70259), StringTable.ReadString(23060), StringTable.ReadString(17514), StringTable.ReadString(71017), StringTable.ReadString(71020), StringTable.ReadString(71023)
                            buffer = New Text.StringBuilder()
                            token = CStr(co_Parse.Read())
                            buffer.Append(token)
                            items.Add(New FormatCommand.PrintNode(FormatCommand.ItemKind.Keyword, buffer.ToString(), isExpanded, isEnabled))

                        ' One-token Whitespace nodes. Entries 12872, 413, 416, 21863 and 21866 are
                        ' taken by earlier Cases, so only the remaining entries reach here.
                        Case StringTable.ReadString(12872), StringTable.ReadString(413), StringTable.ReadString(416), StringTable.ReadString(21863), StringTable.ReadString(21866), StringTable.ReadString(462), StringTable.ReadString(33077), StringTable.ReadString(29824)
                            buffer = New Text.StringBuilder()
                            token = CStr(co_Parse.Read())
                            buffer.Append(token)
                            items.Add(New FormatCommand.PrintNode(FormatCommand.ItemKind.Whitespace, buffer.ToString(), isExpanded, isEnabled))

                        ' Any token no Case matches becomes a single Other node.
                        Case Else
                            buffer = New Text.StringBuilder()
                            token = CStr(co_Parse.Read())
                            buffer.Append(token)
                            items.Add(New FormatCommand.PrintNode(FormatCommand.ItemKind.Other, buffer.ToString(), isExpanded, isEnabled))
                    End Select
                    ' Records the text of the node just built, for the assignment rule on the next
                    ' token; branches that leave the loop never get here.
                    assignText = buffer.ToString()
                Loop

                ' Shrinks the list's capacity to its count once the span is done.
                items.TrimToSize()

            Catch ex As Exception
                ' Exceptions end the call without being rethrown; nodes added before the failure
                ' stay in items.
                FormatCommand.LogError(ex, errorInfo)
            End Try

        End Sub

        ''' <summary>
        ''' Reduced form for text that needs no comment, string or outlining handling. It keeps no
        ''' block-comment state, every node has expansion off, and every node's enabled flag comes
        ''' from _defaultNodeEnabled.
        ''' </summary>
        Friend Sub Parse(ByRef chars As Char(),
                         ByRef position As Integer,
                         ByRef items As ArrayList)
            ' No branch here changes this, so errors are always logged with empty context.
            Dim errorInfo As String = ""
            Dim buffer As Text.StringBuilder
            Dim token As String
            Dim expanded As Boolean
            Try
                FormatCommand.Logger.BeginAction(StringTable.ReadString(71389), StringTable.ReadString(70150), "")
                token = ""
                ' Expansion is off for every node and nothing in this overload turns it on.
                expanded = False
                ' Replaces any scanner left by an earlier call, of either overload.
                co_Parse = New TextScanner(chars, position)

                Do While True
                    token = CStr(co_Parse.Peek())
                    Select Case token
                        ' The end token is peeked, not consumed, and marked by an empty Directive
                        ' node.
                        Case StringTable.ReadString(70161)
                            items.Add(New FormatCommand.PrintNode(FormatCommand.ItemKind.Directive, "", expanded, _defaultNodeEnabled))
                            Exit Do

                        ' A run of indentation tokens becomes one node holding the run's text.
                        Case StringTable.ReadString(465)
                            buffer = New Text.StringBuilder()
                            token = CStr(co_Parse.Read())
                            buffer.Append(token)
                            While True
                                token = CStr(co_Parse.Peek())
                                Select Case token
                                    Case StringTable.ReadString(465)
                                        token = CStr(co_Parse.Read())
                                        buffer.Append(token)
                                    Case Else
                                        Exit While
                                End Select
                            End While
                            items.Add(New FormatCommand.PrintNode(FormatCommand.ItemKind.EndOfItems, buffer.ToString(), expanded, _defaultNodeEnabled))

                        ' Same identifier-like run as the full overload, but always a Link2 node:
                        ' no settings lookup and no joining with earlier nodes.
                        Case StringTable.ReadString(19880) To StringTable.ReadString(19883), StringTable.ReadString(19886) To StringTable.ReadString(19889), StringTable.ReadString(19895)
                            buffer = New Text.StringBuilder()
                            token = CStr(co_Parse.Read())
                            buffer.Append(token)
                            While True
                                token = CStr(co_Parse.Peek())
                                Select Case token
                                    Case StringTable.ReadString(19880) To StringTable.ReadString(19883), StringTable.ReadString(19886) To StringTable.ReadString(19889), StringTable.ReadString(19892) To StringTable.ReadString(2737), StringTable.ReadString(19895), StringTable.ReadString(19898)
                                        token = CStr(co_Parse.Read())
                                        buffer.Append(token)
                                    Case Else
                                        Exit While
                                End Select
                            End While
                            items.Add(New FormatCommand.PrintNode(FormatCommand.ItemKind.Link2, buffer.ToString(), expanded, _defaultNodeEnabled))

                        ' A run in this range, also allowing entry 1239 inside it, becomes one
                        ' Other node.
                        Case StringTable.ReadString(19892) To StringTable.ReadString(2737)
                            buffer = New Text.StringBuilder()
                            token = CStr(co_Parse.Read())
                            buffer.Append(token)
                            While True
                                token = CStr(co_Parse.Peek())
                                Select Case token
                                    Case StringTable.ReadString(19892) To StringTable.ReadString(2737), StringTable.ReadString(1239)
                                        token = CStr(co_Parse.Read())
                                        buffer.Append(token)
                                    Case Else
                                        Exit While
                                End Select
                            End While
                            items.Add(New FormatCommand.PrintNode(FormatCommand.ItemKind.Other, buffer.ToString(), expanded, _defaultNodeEnabled))

                        ' Every other token, including comment markers and delimiters, is a
                        ' one-token Whitespace node.
                        Case Else
                            buffer = New Text.StringBuilder()
                            token = CStr(co_Parse.Read())
                            buffer.Append(token)
                            items.Add(New FormatCommand.PrintNode(FormatCommand.ItemKind.Whitespace, buffer.ToString(), expanded, _defaultNodeEnabled))
                    End Select
                Loop

                ' Shrinks the list's capacity to its final count.
                items.TrimToSize()

            Catch ex As Exception
                ' Failures are logged and swallowed; items keeps the nodes already added.
                FormatCommand.LogError(ex, errorInfo)
            End Try

        End Sub

    End Class

End Namespace
