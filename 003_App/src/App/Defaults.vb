' Splits a character buffer of HTML-like markup into a list of styled PrintItem tokens, one
' ParseLine call at a time. ParseLine runs a state machine: each ParseXxx handler reads characters
' through the TextScanner, adds tokens through AddDescriptorItem and sets nParseState to name the
' next handler, returning True when the line or the buffer ends. The parse state, the quote flags
' and the detected code kind are fields, so they carry over from one call to the next, and calls
' must come in buffer order on the same instance. The file also holds an XML re-indent helper and
' the enums and structures the tokens use. Option Compare Text makes = and <> between strings in
' this file case-insensitive.
Option Compare Text

Imports System.Text
Imports System.Xml

Namespace App

Friend Class Defaults
    Implements IDisposable

    Private inAttr As Boolean
    ''' <summary>
    ''' Quote tracking shared by the DocType, declaration, attribute and comment handlers. Because
    ''' these are fields, a quote opened on one line is still open on the next unless a handler
    ''' resets it: ParseAttributeValue clears both fields at its start, and ParseComment and
    ''' ParseServerComment clear inQuote when a new comment begins.
    ''' </summary>
    Private inQuote As Boolean
    ''' <summary>
    ''' The character that opened the current quoted run. Only that same character closes the run,
    ''' so the other kind of quote inside it is kept as plain text.
    ''' </summary>
    Private quoteChar As Char
    ''' <summary>
    ''' Kind stamped on every PrintItem and used as the scanner mode for directives and expressions.
    ''' ParseLine sets it from nKind at the start of each call, and ParseCodeBlock replaces it with
    ''' detectedKind for the rest of that call.
    ''' </summary>
    Private activeKind As MarkupKind
    ''' <summary>
    ''' Kind returned by FormatCommand.ParseVersionKind, written by ParseDirective and
    ''' ParseCodeBlock. It persists across calls, so a kind taken from a directive is reused by a
    ''' later code block whose own text yields Text2.
    ''' </summary>
    Private detectedKind As MarkupKind
    ''' <summary>
    ''' Current tokenizer state. It starts at None2, every handler changes it to name the next
    ''' handler, and it is kept between ParseLine calls. This is how a comment or tag left open at
    ''' the end of one line continues on the next.
    ''' </summary>
    Private nParseState As ConnectionMode
    ''' <summary>
    ''' Working buffer for the token being collected. ParseWhitespace also replaces it, so handlers
    ''' that skip whitespace first create their own buffer afterwards.
    ''' </summary>
    Private sbToken As StringBuilder
    ''' <summary>
    ''' Scanner over the caller's buffer, created anew by each ParseLine call. The handlers read
    ''' through it with Peek, Read, Advance and MatchesAhead.
    ''' </summary>
    Private oEnumerator As TextScanner
    ''' <summary>
    ''' Tokens of the current ParseLine call, in the order they are emitted. A new list is made for
    ''' each call and handed back to the caller.
    ''' </summary>
    Private oTokens As List(Of PrintItem)
    Private disposedValue As Boolean

    ''' <summary>
    ''' A new instance begins in the plain-text state with no open quote, so its first ParseLine
    ''' call starts with ParseText.
    ''' </summary>
    Friend Sub New()
        nParseState = ConnectionMode.None2
        inQuote = False
        quoteChar = " "c
        inAttr = False
    End Sub

    ''' <summary>
    ''' Used by ParseAttributeName. Characters outside this set still join the name, unless they are
    ''' a carriage return, the NullChar end marker or one of that method's stop characters.
    ''' </summary>
    Private Function IsHtmlKeyChar(ByVal oChar As Char) As Boolean
        Return (Char.IsLetterOrDigit(oChar) OrElse (oChar = "."c Or oChar = "-"c Or oChar = "_"c Or oChar = ":"c))
    End Function

    ''' <summary>
    ''' Word characters for ParseDocTypeContent: letters, digits and underscore. Any other character
    ''' goes through that method's Select Case.
    ''' </summary>
    Private Function IsHtmlAttributeKeyChar(ByVal oChar As Char) As Boolean
        Return (Char.IsLetterOrDigit(oChar) OrElse oChar = "_"c)
    End Function

    ''' <summary>
    ''' Word characters for ParseDeclarationContent. Outside quotes, a character that is neither in
    ''' this set nor one of that method's cases ends the current word and becomes an item of its
    ''' own. Adding a character here therefore keeps it inside words instead.
    ''' </summary>
    Private Function IsHtmlStringKeyChar(ByVal oChar As Char) As Boolean
        Return (Char.IsLetterOrDigit(oChar) OrElse (oChar = "_"c Or oChar = "-"c Or oChar = "("c Or _
                 oChar = ")"c Or oChar = "|"c Or oChar = "#"c Or oChar = "&"c Or oChar = "*"c Or oChar = "%"c))
    End Function

    ''' <summary>
    ''' Characters of element and closing-tag names, used by ParseElementName and
    ''' ParseClosingTagName. It is the IsHtmlKeyChar set plus '@'.
    ''' </summary>
    Private Function IsHtmlEntityKeyChar(ByVal oChar As Char) As Boolean
        Return (Char.IsLetterOrDigit(oChar) OrElse (oChar = "."c Or oChar = "-"c Or oChar = "_"c Or oChar = ":"c Or oChar = "@"c))
    End Function

    ''' <summary>
    ''' Emits the opening delimiter (string 71057) and the keyword string as two separate items,
    ''' advancing past each by its own length. It then hands over to ParseDocTypeContent through the
    ''' DocType state, and returns False so ParseLine keeps going in the same call.
    ''' </summary>
    Private Function ParseDocType() As Boolean
        Dim bDone As Boolean = False
        AddDescriptorItem(FontKey.Delimiter, StringTable.ReadString(71057))
        oEnumerator.Advance(StringTable.ReadString(71057).Length)
        AddDescriptorItem(FontKey.DocTypeKeyword, StringTable.ReadString(71062))
        oEnumerator.Advance(StringTable.ReadString(71062).Length)
        nParseState = ConnectionMode.DocType
        Return bDone
    End Function

    ''' <summary>
    ''' Reads the DocType body one word at a time. Leading spaces go to ParseWhitespace, then a word
    ''' is collected. A space outside quotes emits the word and returns with the state still
    ''' DocType, so the next round starts by consuming that space. Unlike ParseDeclarationContent, a
    ''' carriage return here emits a NewLine but keeps scanning in the same call, and the loop also
    ''' stops when the scanner is at its end.
    ''' </summary>
    Private Function ParseDocTypeContent() As Boolean
        Dim cCurrent As Char
        Dim bDone As Boolean = False
        ' If skipping spaces reached a line end or the buffer end, bDone is already True and the
        ' loop below does not run.
        bDone = ParseWhitespace()
        sbToken = New StringBuilder

        Do While Not bDone AndAlso Not oEnumerator.IsAtEnd
            cCurrent = oEnumerator.Peek()
            If IsHtmlAttributeKeyChar(cCurrent) Then
                oEnumerator.Read()
                sbToken.Append(cCurrent)
            Else
                Select Case cCurrent
                    Case ControlChars.Cr
                        oEnumerator.Read()
                        AddLineEnd(FontKey.DocTypeText, sbToken)
                        sbToken = New StringBuilder
                    Case ControlChars.NullChar
                        'Add last section
                        AddBufferEnd(FontKey.DocTypeText, sbToken)
                        bDone = True
                        Exit Do
                    ' An unquoted quote opens a run and records its character; inside a run only
                    ' that same character closes it. For "a'b" the double quote opens the run, the
                    ' single quote is kept as text, and the final double quote closes it, so all
                    ' five characters stay in one token.
                    Case """"c, "'"c 'Single & Double Quote
                        If inQuote Then
                            If cCurrent = quoteChar Then
                                inQuote = Not inQuote
                                oEnumerator.Read()
                                sbToken.Append(cCurrent)
                            Else
                                oEnumerator.Read()
                                sbToken.Append(cCurrent)
                            End If
                        Else
                            inQuote = Not inQuote
                            oEnumerator.Read()
                            sbToken.Append(cCurrent)
                            quoteChar = cCurrent
                        End If
                    Case " "c
                        If inQuote Then
                            oEnumerator.Read()
                            sbToken.Append(cCurrent)
                        Else
                            AddDescriptorItem(FontKey.DocTypeText, sbToken.ToString)
                            nParseState = ConnectionMode.DocType
                            Exit Do
                        End If
                    ' Outside quotes, '>' emits the word and a TagClose item and returns to plain
                    ' text. Neither this branch nor the '[' branch reads the character, so the
                    ' next state starts at it.
                    Case ">"c
                        If inQuote Then
                            oEnumerator.Read()
                            sbToken.Append(cCurrent)
                        Else
                            AddDescriptorItem(FontKey.DocTypeText, sbToken.ToString)
                            AddDescriptorItem(FontKey.TagClose, StringTable.ReadString(110))
                            nParseState = ConnectionMode.None2
                            Exit Do
                        End If
                        'Check for an open bracket
                    Case "["c
                        If inQuote Then
                            oEnumerator.Read()
                            sbToken.Append(cCurrent)
                        Else
                            inAttr = True
                            AddDescriptorItem(FontKey.DocTypeText, sbToken.ToString)
                            AddDescriptorItem(FontKey.TagClose, StringTable.ReadString(21863))
                            nParseState = ConnectionMode.None2
                            Exit Do
                        End If
                    Case Else
                        oEnumerator.Read()
                        sbToken.Append(cCurrent)
                End Select
            End If
        Loop

        Return bDone
    End Function

    ''' <summary>
    ''' Same steps as ParseDocType with a different keyword string, but the next state is
    ''' Declaration, so ParseDeclarationContent reads the body. ParseDeclaration2, 3 and 4 differ
    ''' from this one only in the keyword string.
    ''' </summary>
    Private Function ParseDeclaration1() As Boolean
        Dim bDone As Boolean = False
        AddDescriptorItem(FontKey.Delimiter, StringTable.ReadString(71057))
        oEnumerator.Advance(StringTable.ReadString(71057).Length)
        AddDescriptorItem(FontKey.DocTypeKeyword, StringTable.ReadString(71077))
        oEnumerator.Advance(StringTable.ReadString(71077).Length)
        nParseState = ConnectionMode.Declaration
        Return bDone
    End Function

    Private Function ParseDeclaration2() As Boolean
        Dim bDone As Boolean = False
        AddDescriptorItem(FontKey.Delimiter, StringTable.ReadString(71057))
        oEnumerator.Advance(StringTable.ReadString(71057).Length)
        AddDescriptorItem(FontKey.DocTypeKeyword, StringTable.ReadString(71092))
        oEnumerator.Advance(StringTable.ReadString(71092).Length)
        nParseState = ConnectionMode.Declaration
        Return bDone
    End Function

    Private Function ParseDeclaration3() As Boolean
        Dim bDone As Boolean = False
        AddDescriptorItem(FontKey.Delimiter, StringTable.ReadString(71057))
        oEnumerator.Advance(StringTable.ReadString(71057).Length)
        AddDescriptorItem(FontKey.DocTypeKeyword, StringTable.ReadString(71107))
        oEnumerator.Advance(StringTable.ReadString(71107).Length)
        nParseState = ConnectionMode.Declaration
        Return bDone
    End Function

    ''' <summary>
    ''' Reads a declaration body word by word. It differs from ParseDocTypeContent in four ways. A
    ''' carriage return ends the call. '&gt;' and '[' act even inside quotes. The loop has no
    ''' end-of-scanner test and stops only at a NullChar. Any other character outside quotes ends
    ''' the word and becomes an item of its own.
    ''' </summary>
    Private Function ParseDeclarationContent() As Boolean
        Dim cCurrent As Char
        Dim bDone As Boolean = False
        bDone = ParseWhitespace()
        sbToken = New StringBuilder

        Do While Not bDone
            cCurrent = oEnumerator.Peek()
            If IsHtmlStringKeyChar(cCurrent) Then
                oEnumerator.Read()
                sbToken.Append(cCurrent)
            Else
                Select Case cCurrent
                    Case ControlChars.Cr
                        oEnumerator.Read()
                        AddLineEnd(FontKey.DocTypeText, sbToken)
                        sbToken = New StringBuilder
                        bDone = True
                        Exit Do
                    Case ControlChars.NullChar
                        'Add last section
                        AddBufferEnd(FontKey.DocTypeText, sbToken)
                        bDone = True
                        Exit Do
                    Case """"c, "'"c 'Single & Double Quote
                        If inQuote Then
                            If cCurrent = quoteChar Then
                                inQuote = Not inQuote
                                oEnumerator.Read()
                                sbToken.Append(cCurrent)
                            Else
                                oEnumerator.Read()
                                sbToken.Append(cCurrent)
                            End If
                        Else
                            inQuote = Not inQuote
                            oEnumerator.Read()
                            sbToken.Append(cCurrent)
                            quoteChar = cCurrent
                        End If
                    Case " "c
                        If inQuote Then
                            oEnumerator.Read()
                            sbToken.Append(cCurrent)
                        Else
                            AddDescriptorItem(FontKey.DocTypeText, sbToken.ToString)
                            nParseState = ConnectionMode.Declaration
                            Exit Do
                        End If
                    ' Here '>' closes the declaration whatever the quote state. The '>' is not
                    ' read, so plain-text scanning starts at it.
                    Case ">"c
                        AddDescriptorItem(FontKey.DocTypeText, sbToken.ToString)
                        AddDescriptorItem(FontKey.TagClose, StringTable.ReadString(110))
                        nParseState = ConnectionMode.None2
                        Exit Do
                        'Check for an open bracket
                    Case "["c
                        inAttr = True
                        AddDescriptorItem(FontKey.DocTypeText, sbToken.ToString)
                        AddDescriptorItem(FontKey.TagClose, StringTable.ReadString(21863))
                        nParseState = ConnectionMode.None2
                        Exit Do
                    ' For a=b, 'a' is collected. '=' is not a string key character, so 'a' is
                    ' emitted, then '=' is read and emitted alone as DocTypeText. The state stays
                    ' Declaration, so the next round resumes at 'b'.
                    Case Else
                        If inQuote Then
                            oEnumerator.Read()
                            sbToken.Append(cCurrent)
                        Else
                            AddDescriptorItem(FontKey.DocTypeText, sbToken.ToString)
                            oEnumerator.Read()
                            AddDescriptorItem(FontKey.DocTypeText, CStr(cCurrent))
                            nParseState = ConnectionMode.Declaration
                            Exit Do
                        End If
                End Select
            End If
        Loop

        Return bDone
    End Function

    Private Function ParseDeclaration4() As Boolean
        Dim bDone As Boolean = False
        AddDescriptorItem(FontKey.Delimiter, StringTable.ReadString(71057))
        oEnumerator.Advance(StringTable.ReadString(71057).Length)
        AddDescriptorItem(FontKey.DocTypeKeyword, StringTable.ReadString(71120))
        oEnumerator.Advance(StringTable.ReadString(71120).Length)
        nParseState = ConnectionMode.Declaration
        Return bDone
    End Function

    ''' <summary>
    ''' Collects one attribute name and picks the next state from the character that ends it. '=' is
    ''' consumed, an EqualSign item is added and AttributeValue follows. A space is left for the
    ''' next round's ParseWhitespace, with the state still AttributeName. '/', '&gt;', '?' and '%'
    ''' are left unread for ParseTagEnd. This method never changes inQuote, so its tests see only a
    ''' quote left open elsewhere.
    ''' </summary>
    Private Function ParseAttributeName() As Boolean
        Dim cCurrent As Char
        Dim bDone As Boolean = False
        bDone = ParseWhitespace()
        sbToken = New StringBuilder

        Do While Not bDone
            cCurrent = oEnumerator.Peek()
            If IsHtmlKeyChar(cCurrent) Then
                cCurrent = oEnumerator.Read()
                sbToken.Append(cCurrent)
            Else
                Select Case cCurrent
                    ' A carriage return emits the name and a NewLine and switches to
                    ' AttributeValue without setting bDone, so ParseLine goes on past the line
                    ' break in the same call.
                    Case ControlChars.Cr
                        cCurrent = oEnumerator.Read()
                        AddLineEnd(FontKey.AttributeName, sbToken)
                        nParseState = ConnectionMode.AttributeValue
                        Exit Do
                    Case ControlChars.NullChar
                        'Add last section
                        AddBufferEnd(FontKey.AttributeName, sbToken)
                        bDone = True
                        Exit Do
                    Case "="c, "/"c, ">"c, "?"c, " "c, "%"c
                        If inQuote Then
                            cCurrent = oEnumerator.Read()
                            sbToken.Append(cCurrent)
                        Else
                            ' The name is empty when a stop character comes first, for example '/'
                            ' right after a space. In that case no name item is added.
                            If sbToken.Length > 0 Then
                                AddDescriptorItem(FontKey.AttributeName, sbToken.ToString)
                            End If
                            Select Case cCurrent
                                Case "="c
                                    cCurrent = oEnumerator.Read()
                                    AddDescriptorItem(FontKey.EqualSign, StringTable.ReadString(21679))
                                    nParseState = ConnectionMode.AttributeValue
                                Case " "c
                                    nParseState = ConnectionMode.AttributeName
                                Case "%"c, "/"c, ">"c, "?"c
                                    nParseState = ConnectionMode.TagEnd
                            End Select
                            Exit Do
                        End If
                    ' Characters outside IsHtmlKeyChar that are not stop characters, such as a
                    ' quote or '<', still become part of the name.
                    Case Else
                        cCurrent = oEnumerator.Read()
                        sbToken.Append(cCurrent)
                End Select
            End If
        Loop

        Return bDone
    End Function

    ''' <summary>
    ''' Collects one attribute value and keeps quoted text whole. For a="1 2" b the value "1 2"
    ''' stays one token because its space is inside quotes; the unquoted space after it ends the
    ''' value and returns to AttributeName. Outside quotes, '/', '&gt;', '%' and '?' end the value
    ''' and lead to TagEnd without being read.
    ''' </summary>
    Private Function ParseAttributeValue() As Boolean
        Dim cCurrent As Char
        Dim bDone As Boolean = False
        bDone = ParseWhitespace()
        sbToken = New StringBuilder
        ' Quote state is cleared for every value, so a quote left open by an earlier value or by
        ' another state cannot swallow this one.
        inQuote = False
        quoteChar = ControlChars.NullChar

        Do While Not bDone
            cCurrent = oEnumerator.Peek()
            If Char.IsLetterOrDigit(cCurrent) Then
                cCurrent = oEnumerator.Read()
                sbToken.Append(cCurrent)
            Else
                Select Case cCurrent
                    ' As in ParseAttributeName, a carriage return switches state, here back to
                    ' AttributeName, without ending the call.
                    Case ControlChars.Cr
                        cCurrent = oEnumerator.Read()
                        AddLineEnd(FontKey.AttributeValue, sbToken)
                        nParseState = ConnectionMode.AttributeName
                        Exit Do
                    Case ControlChars.NullChar
                        'Add last section
                        AddBufferEnd(FontKey.AttributeValue, sbToken)
                        bDone = True
                        Exit Do
                    Case """"c, "'"c 'Single & Double Quote
                        If inQuote Then
                            If cCurrent = quoteChar Then
                                inQuote = Not inQuote
                                cCurrent = oEnumerator.Read()
                                sbToken.Append(cCurrent)
                            Else
                                cCurrent = oEnumerator.Read()
                                sbToken.Append(cCurrent)
                            End If
                        Else
                            inQuote = Not inQuote
                            cCurrent = oEnumerator.Read()
                            sbToken.Append(cCurrent)
                            quoteChar = cCurrent
                        End If
                    Case " "c
                        If inQuote Then
                            cCurrent = oEnumerator.Read()
                            sbToken.Append(cCurrent)
                        Else
                            ' The value text may begin and end with a quote. AddDescriptorItem
                            ' decides whether those characters are split off into separate Quote
                            ' items.
                            AddDescriptorItem(FontKey.AttributeValue, sbToken.ToString)
                            nParseState = ConnectionMode.AttributeName
                            Exit Do
                        End If
                    Case "/"c, ">"c, "%"c, "?"c
                        If inQuote Then
                            cCurrent = oEnumerator.Read()
                            sbToken.Append(cCurrent)
                        Else
                            AddDescriptorItem(FontKey.AttributeValue, sbToken.ToString)
                            nParseState = ConnectionMode.TagEnd
                            Exit Do
                        End If
                    Case Else
                        cCurrent = oEnumerator.Read()
                        sbToken.Append(cCurrent)
                End Select
            End If
        Loop

        Return bDone
    End Function

    ''' <summary>
    ''' With bParseCode True, reads a whole code block in one step. It advances past the opener,
    ''' asks FormatCommand.ParseVersionKind for the block's kind, switches the scanner to that mode,
    ''' reads up to the closer (string 71152) and emits opener, code and closer as one CodeBlock
    ''' item. With bParseCode False, it only emits a Delimiter item and an ElementName item,
    ''' advances by the opener's length, and leaves the rest to the attribute states.
    ''' </summary>
    Private Function ParseCodeBlock(ByVal bParseCode As Boolean) As Boolean
        Dim sCode As String
        Dim bDone As Boolean = False
        sCode = ""
        sbToken = New StringBuilder

        If bParseCode Then
            sbToken.Append(StringTable.ReadString(71137))
            oEnumerator.Advance(StringTable.ReadString(71137).Length)
            ' A Text2 result counts as no kind found. detectedKind then keeps its earlier value,
            ' which may come from a previous directive or block.
            If FormatCommand.ParseVersionKind(oEnumerator.ToString()) <> MarkupKind.Text2 Then
                detectedKind = FormatCommand.ParseVersionKind(oEnumerator.ToString())
            End If
            ' The scanner mode must be set before ReadUntil, which searches for the closer in that
            ' mode. activeKind is updated after it, so items emitted from here on carry the
            ' block's kind.
            oEnumerator.Mode = CType(detectedKind, TextScanner.ScanMode)
            sCode = oEnumerator.ReadUntil(StringTable.ReadString(71152))
            activeKind = detectedKind
            ' An empty result from ReadUntil is handled as no closer found. The remaining scanner
            ' text becomes the code, the item still shows the closing string, and the scanner
            ' advances to the end.
            If String.IsNullOrEmpty(sCode) Then
                sCode = oEnumerator.ToString()
                AddDescriptorItem(FontKey.CodeBlock, StringTable.ReadString(71137) & sCode & StringTable.ReadString(71152))
                nParseState = ConnectionMode.None2
                oEnumerator.Advance(oEnumerator.ToString().Length)
            Else
                AddDescriptorItem(FontKey.CodeBlock, StringTable.ReadString(71137) & sCode & StringTable.ReadString(71152))
                nParseState = ConnectionMode.None2
                ' Otherwise the closer is skipped, so plain-text scanning resumes right after it.
                oEnumerator.SkipPast(StringTable.ReadString(71152))
            End If
        Else
            AddDescriptorItem(FontKey.Delimiter, StringTable.ReadString(107))
            AddDescriptorItem(FontKey.ElementName, StringTable.ReadString(67685))
            oEnumerator.Advance(StringTable.ReadString(71137).Length)
            nParseState = ConnectionMode.AttributeName
        End If

        Return bDone
    End Function

    ''' <summary>
    ''' Tokenizes a comment. A new comment (bContinue False) emits its opening string as a Comment
    ''' item, advances past it and clears inQuote; a continuation from an earlier line starts
    ''' straight at the body. At a carriage return or the buffer end, the body so far is emitted and
    ''' the call ends with the state left at Comment. The next ParseLine call then resumes here with
    ''' bContinue True.
    ''' </summary>
    Private Function ParseComment(ByVal bContinue As Boolean) As Boolean
        Dim cCurrent As Char
        Dim bDone As Boolean = False
        sbToken = New StringBuilder

        If Not bContinue Then
            AddDescriptorItem(FontKey.Comment, StringTable.ReadString(71171))
            oEnumerator.Advance(StringTable.ReadString(71171).Length)
            inQuote = False
        End If

        Do While Not bDone
            cCurrent = oEnumerator.Peek()
            Select Case cCurrent
                Case ControlChars.Cr
                    cCurrent = oEnumerator.Read()
                    AddLineEnd(FontKey.Comment, sbToken)
                    bDone = True
                    Exit Do
                Case ControlChars.NullChar
                    'Add last section
                    AddBufferEnd(FontKey.Comment, sbToken)
                    bDone = True
                    Exit Do
                Case Else
                    ' The closing string is not consumed here. The body is emitted, and
                    ' ParseTagEnd, which tests for the same string, emits it as a Comment item and
                    ' returns to plain text.
                    If oEnumerator.MatchesAhead(StringTable.ReadString(71180)) Then
                        If inQuote Then
                            oEnumerator.Advance(StringTable.ReadString(71180).Length)
                        Else
                            ' Comment items are added even with empty text, so a comment with no
                            ' body still yields a body item.
                            AddDescriptorItem(FontKey.Comment, sbToken.ToString)
                            nParseState = ConnectionMode.TagEnd
                            Exit Do
                        End If
                    Else
                        cCurrent = oEnumerator.Read()
                        sbToken.Append(cCurrent)
                    End If
            End Select
        Loop

        Return bDone
    End Function

    ''' <summary>
    ''' Same steps as ParseComment, but with opening string 71187, closing string 71196 and its own
    ''' ServerComment state. Each kind of comment therefore resumes on the next line looking for its
    ''' own closer.
    ''' </summary>
    Private Function ParseServerComment(ByVal bContinue As Boolean) As Boolean
        Dim cCurrent As Char
        Dim bDone As Boolean = False
        sbToken = New StringBuilder

        If Not bContinue Then
            AddDescriptorItem(FontKey.Comment, StringTable.ReadString(71187))
            oEnumerator.Advance(StringTable.ReadString(71187).Length)
            inQuote = False
        End If

        Do While Not bDone
            cCurrent = oEnumerator.Peek()
            Select Case cCurrent
                Case ControlChars.Cr
                    cCurrent = oEnumerator.Read()
                    AddLineEnd(FontKey.Comment, sbToken)
                    bDone = True
                    Exit Do
                Case ControlChars.NullChar
                    'Add last section
                    AddBufferEnd(FontKey.Comment, sbToken)
                    bDone = True
                    Exit Do
                Case Else
                    If oEnumerator.MatchesAhead(StringTable.ReadString(71196)) Then
                        If inQuote Then
                            oEnumerator.Advance(StringTable.ReadString(71196).Length)
                        Else
                            AddDescriptorItem(FontKey.Comment, sbToken.ToString)
                            nParseState = ConnectionMode.TagEnd
                            Exit Do
                        End If
                    Else
                        cCurrent = oEnumerator.Read()
                        sbToken.Append(cCurrent)
                    End If
            End Select
        Loop

        Return bDone
    End Function

    ''' <summary>
    ''' Reads an element name after skipping spaces. Outside quotes, '&gt;' emits the name and leads
    ''' to TagEnd. Any other non-name character emits the name and leads to AttributeName without
    ''' being read: in &lt;br/&gt; the name is br, and ParseAttributeName then sees '/' and moves to
    ''' TagEnd. A line break inside a name emits the part so far in AttributeName style and ends the
    ''' call with the state still ElementName.
    ''' </summary>
    Private Function ParseElementName() As Boolean
        Dim cCurrent As Char
        Dim bDone As Boolean = False
        bDone = ParseWhitespace()
        sbToken = New StringBuilder

        Do While Not bDone
            cCurrent = oEnumerator.Peek()
            If IsHtmlEntityKeyChar(cCurrent) Then
                cCurrent = oEnumerator.Read()
                sbToken.Append(cCurrent)
            Else
                Select Case cCurrent
                    Case ControlChars.Cr
                        cCurrent = oEnumerator.Read()
                        AddLineEnd(FontKey.AttributeName, sbToken)
                        bDone = True
                        Exit Do
                    Case ControlChars.NullChar
                        'Add last section
                        AddBufferEnd(FontKey.AttributeName, sbToken)
                        bDone = True
                        Exit Do
                    Case ">"c
                        If inQuote Then
                            cCurrent = oEnumerator.Read()
                            sbToken.Append(cCurrent)
                        Else
                            AddDescriptorItem(FontKey.ElementName, sbToken.ToString)
                            nParseState = ConnectionMode.TagEnd
                            Exit Do
                        End If
                    Case Else
                        AddDescriptorItem(FontKey.ElementName, sbToken.ToString)
                        nParseState = ConnectionMode.AttributeName
                        Exit Do
                End Select
            End If
        Loop

        Return bDone
    End Function

    ''' <summary>
    ''' Handles what follows a tag's content. After skipping spaces, it tests the table strings in a
    ''' fixed order and acts on the first match, so if one string begins another, the longer one
    ''' must be tested first. Most matches are emitted, consumed and return to plain text. 71210
    ''' leads to ClosingTagName. 71215 is consumed but leaves the state at TagEnd for the next call.
    ''' With no match nothing is read, and ParseText takes over at the current character.
    ''' </summary>
    Private Function ParseTagEnd() As Boolean
        Dim bDone As Boolean = False
        bDone = ParseWhitespace()

        If Not bDone Then
            sbToken = New StringBuilder
            If oEnumerator.MatchesAhead(StringTable.ReadString(71205)) Then
                AddDescriptorItem(FontKey.TagClose, StringTable.ReadString(71205))
                oEnumerator.Advance(StringTable.ReadString(71205).Length)
                nParseState = ConnectionMode.None2
            ElseIf oEnumerator.MatchesAhead(StringTable.ReadString(71210)) Then
                AddDescriptorItem(FontKey.Delimiter, StringTable.ReadString(71210))
                oEnumerator.Advance(StringTable.ReadString(71210).Length)
                nParseState = ConnectionMode.ClosingTagName
            ElseIf oEnumerator.MatchesAhead(StringTable.ReadString(71215)) Then
                AddDescriptorItem(FontKey.Delimiter, StringTable.ReadString(71215))
                oEnumerator.Advance(StringTable.ReadString(71215).Length)
            ElseIf oEnumerator.MatchesAhead(StringTable.ReadString(110)) Then
                AddDescriptorItem(FontKey.Delimiter, StringTable.ReadString(110))
                oEnumerator.Advance(StringTable.ReadString(110).Length)
                nParseState = ConnectionMode.None2
            ElseIf oEnumerator.MatchesAhead(StringTable.ReadString(71180)) Then
                AddDescriptorItem(FontKey.Comment, StringTable.ReadString(71180))
                oEnumerator.Advance(StringTable.ReadString(71180).Length)
                nParseState = ConnectionMode.None2
            ElseIf oEnumerator.MatchesAhead(StringTable.ReadString(71196)) Then
                AddDescriptorItem(FontKey.Comment, StringTable.ReadString(71196))
                oEnumerator.Advance(StringTable.ReadString(71196).Length)
                nParseState = ConnectionMode.None2
            ElseIf oEnumerator.MatchesAhead(StringTable.ReadString(71220)) Then
                AddDescriptorItem(FontKey.TagClose, StringTable.ReadString(71220))
                oEnumerator.Advance(StringTable.ReadString(71220).Length)
                nParseState = ConnectionMode.None2
            ElseIf oEnumerator.MatchesAhead(StringTable.ReadString(71225)) Then
                AddDescriptorItem(FontKey.TagClose, StringTable.ReadString(71225))
                oEnumerator.Advance(StringTable.ReadString(71225).Length)
                nParseState = ConnectionMode.None2
            ElseIf oEnumerator.MatchesAhead(StringTable.ReadString(71230)) Then
                ' This match emits three fixed items and advances by the length of string 71152,
                ' not by that of the matched string 71230.
                AddDescriptorItem(FontKey.Delimiter, StringTable.ReadString(71210))
                AddDescriptorItem(FontKey.ElementName, StringTable.ReadString(67685))
                AddDescriptorItem(FontKey.Delimiter, StringTable.ReadString(110))
                oEnumerator.Advance(StringTable.ReadString(71152).Length)
                nParseState = ConnectionMode.None2
            Else
                nParseState = ConnectionMode.None2
            End If
        End If

        Return bDone
    End Function

    ''' <summary>
    ''' Reads the name of a closing tag up to '&gt;'. At '&gt;' it emits the name and a TagClose
    ''' item, reads the '&gt;' and returns to plain text. No leading whitespace is skipped and every
    ''' other character joins the name, so &lt;/div &gt; yields the name 'div ' with its space. A
    ''' line break emits the part so far and ends the call with the state still ClosingTagName.
    ''' </summary>
    Private Function ParseClosingTagName() As Boolean
        Dim cCurrent As Char
        Dim bDone As Boolean = False
        sbToken = New StringBuilder

        Do While Not bDone
            cCurrent = oEnumerator.Peek()
            If IsHtmlEntityKeyChar(cCurrent) Then
                cCurrent = oEnumerator.Read()
                sbToken.Append(cCurrent)
            Else
                Select Case cCurrent
                    Case ControlChars.Cr
                        cCurrent = oEnumerator.Read()
                        AddLineEnd(FontKey.AttributeName, sbToken)
                        bDone = True
                        Exit Do
                    Case ControlChars.NullChar
                        'Add last section
                        AddBufferEnd(FontKey.AttributeName, sbToken)
                        bDone = True
                        Exit Do
                    Case ">"c
                        AddDescriptorItem(FontKey.ElementName, sbToken.ToString)
                        AddDescriptorItem(FontKey.TagClose, StringTable.ReadString(110))
                        cCurrent = oEnumerator.Read()
                        nParseState = ConnectionMode.None2
                        Exit Do
                    Case Else
                        cCurrent = oEnumerator.Read()
                        sbToken.Append(cCurrent)
                End Select
            End If
        Loop

        Return bDone
    End Function

    ''' <summary>
    ''' Emits and skips the opening string 71247, then any spaces, and passes on to
    ''' ParseElementName. If the spaces ran to a line end, the call ends there and the next call
    ''' starts with the element name.
    ''' </summary>
    Private Function ParseOpeningTag() As Boolean
        Dim bDone As Boolean = False
        AddDescriptorItem(FontKey.Delimiter, StringTable.ReadString(71247))
        oEnumerator.Advance(StringTable.ReadString(71247).Length)
        bDone = ParseWhitespace()
        nParseState = ConnectionMode.ElementName
        Return bDone
    End Function

    ''' <summary>
    ''' With bParseCode True, reads a whole directive. The scanner, in activeKind mode, reads up to
    ''' the closer (string 71220) and skips past it, and ParseVersionKind on the directive text sets
    ''' detectedKind for later code blocks. The item always shows opener, text and closer, even when
    ''' no closer was found. With bParseCode False, it emits two fixed items, advances by the
    ''' opener's length, and tokenizes the rest as an element and its attributes.
    ''' </summary>
    Friend Function ParseDirective(ByVal bParseCode As Boolean) As Boolean
        Dim sCode As String
        Dim bDone As Boolean = False
        sCode = ""
        sbToken = New StringBuilder

        If bParseCode Then
            sbToken = New StringBuilder
            sbToken.Append(StringTable.ReadString(71252))
            oEnumerator.Advance(StringTable.ReadString(71252).Length)
            oEnumerator.Mode = CType(activeKind, TextScanner.ScanMode)
            sCode = oEnumerator.ReadUntil(StringTable.ReadString(71220))
            oEnumerator.SkipPast(StringTable.ReadString(71220))
            detectedKind = FormatCommand.ParseVersionKind(sCode)
            AddDescriptorItem(FontKey.Directive, StringTable.ReadString(71252) & sCode & StringTable.ReadString(71220))
            nParseState = ConnectionMode.None2
        Else
            AddDescriptorItem(FontKey.ExpressionDelimiter, StringTable.ReadString(71259))
            AddDescriptorItem(FontKey.AttributeValue, StringTable.ReadString(71264))
            oEnumerator.Advance(StringTable.ReadString(71252).Length)
            nParseState = ConnectionMode.ElementName
        End If

        Return bDone
    End Function

    ''' <summary>
    ''' Reads an inline expression in one step. After advancing past the opener, it looks for the
    ''' closer (string 71220) in activeKind mode; if none is found, the scanner's end is used and no
    ''' closer is shown or skipped. For example, if the body starts at position 13 and a
    ''' two-character closer is found at 20, the range 13 to 20 is read and the cursor is set to 22.
    ''' </summary>
    Friend Function ParseExpression() As Boolean
        Dim nEnd, nStart As Int32
        Dim sExpression As String
        Dim sClose As String = StringTable.ReadString(71220)
        Dim bDone As Boolean = False
        sbToken = New StringBuilder
        sExpression = ""

        oEnumerator.Advance(StringTable.ReadString(71259).Length)
        nStart = oEnumerator.Position
        nEnd = oEnumerator.IndexOfInMode(StringTable.ReadString(71220), CType(activeKind, TextScanner.ScanMode))
        If nEnd = -1 Then
            nEnd = oEnumerator.SeekEnd()
            sClose = ""
        End If
        sExpression = oEnumerator.ReadRange(nStart, nEnd)
        oEnumerator.Cursor = nEnd + sClose.Length
        AddDescriptorItem(FontKey.Expression, StringTable.ReadString(71259) & sExpression & sClose)
        nParseState = ConnectionMode.None2

        Return bDone
    End Function

    ''' <summary>
    ''' Emits and skips the delimiter 107 unless bContinue is True, then hands over to
    ''' ParseElementName. ParseMarkup passes bParseCode as bContinue for string 71057, so when
    ''' bParseCode is True nothing is consumed and the name scan starts at the matched text.
    ''' </summary>
    Private Function ParseElementStart(ByVal bContinue As Boolean) As Boolean
        Dim bDone As Boolean = False
        sbToken = New StringBuilder

        If Not bContinue Then
            AddDescriptorItem(FontKey.Delimiter, StringTable.ReadString(107))
            oEnumerator.Advance(StringTable.ReadString(107).Length)
        End If
        nParseState = ConnectionMode.ElementName

        Return bDone
    End Function

    ''' <summary>
    ''' Runs in the TagStart state, which ParseText enters at '&lt;' without reading it. It tests
    ''' the table strings in a fixed order and calls the handler for the first match, so a string
    ''' that begins another must be tested after it. The 71210 and 71225 matches only set TagEnd,
    ''' leaving ParseTagEnd to consume and emit them.
    ''' </summary>
    Private Function ParseMarkup(ByVal bParseCode As Boolean) As Boolean
        Dim bResult As Boolean
        Dim bDone As Boolean = False

        If oEnumerator.MatchesAhead(StringTable.ReadString(71247)) Then
            bDone = ParseOpeningTag()
        ElseIf oEnumerator.MatchesAhead(StringTable.ReadString(71171)) Then
            nParseState = ConnectionMode.Comment
            bDone = ParseComment(False)
        ElseIf oEnumerator.MatchesAhead(StringTable.ReadString(71187)) Then
            nParseState = ConnectionMode.ServerComment
            bDone = ParseServerComment(False)
        ElseIf oEnumerator.MatchesAhead(StringTable.ReadString(71210)) Then
            nParseState = ConnectionMode.TagEnd
        ElseIf oEnumerator.MatchesAhead(StringTable.ReadString(71252)) Then
            nParseState = ConnectionMode.Directive
            bDone = ParseDirective(bParseCode)
        ElseIf oEnumerator.MatchesAhead(StringTable.ReadString(71259)) Then
            nParseState = ConnectionMode.Expression
            bDone = ParseExpression()
        ElseIf oEnumerator.MatchesAhead(StringTable.ReadString(71057)) Then
            bDone = ParseElementStart(bParseCode)
        ElseIf oEnumerator.MatchesAhead(StringTable.ReadString(71225)) Then
            nParseState = ConnectionMode.TagEnd
        ElseIf oEnumerator.MatchesAhead(StringTable.ReadString(71267)) Then
            nParseState = ConnectionMode.CodeBlock
            bResult = ParseCodeBlock(bParseCode)
        ElseIf oEnumerator.MatchesAhead(StringTable.ReadString(71284)) Then
            bDone = ParseDocType()
        ElseIf oEnumerator.MatchesAhead(StringTable.ReadString(71305)) Then
            bDone = ParseDeclaration2()
        ElseIf oEnumerator.MatchesAhead(StringTable.ReadString(71326)) Then
            bDone = ParseDeclaration1()
        ElseIf oEnumerator.MatchesAhead(StringTable.ReadString(71347)) Then
            bDone = ParseDeclaration3()
        ElseIf oEnumerator.MatchesAhead(StringTable.ReadString(71366)) Then
            bDone = ParseDeclaration4()
        ElseIf oEnumerator.MatchesAhead(StringTable.ReadString(107)) Then
            bDone = ParseElementStart(False)
        Else
            nParseState = ConnectionMode.None2
        End If

        bResult = bDone
        Return bResult
    End Function

    ''' <summary>
    ''' Collects plain text until '&lt;', a line end or the buffer end. At '&lt;' the text so far is
    ''' emitted, the state becomes TagStart with the '&lt;' unread, and the same ParseLine call
    ''' continues. For ab&lt;p&gt;, the item 'ab' is emitted and ParseMarkup then starts at '&lt;'.
    ''' </summary>
    Private Function ParseText() As Boolean
        Dim cCurrent As Char
        Dim bDone As Boolean = False
        sbToken = New StringBuilder

        Do While Not bDone
            cCurrent = oEnumerator.Peek()
            Select Case cCurrent
                Case ControlChars.Cr
                    cCurrent = oEnumerator.Read()
                    AddLineEnd(FontKey.Text, sbToken)
                    bDone = True
                    Exit Do
                Case ControlChars.NullChar
                    'Add last section
                    AddBufferEnd(FontKey.Text, sbToken)
                    bDone = True
                    Exit Do
                Case Else
                    If cCurrent = "<"c Then
                        If sbToken.Length > 0 Then
                            AddDescriptorItem(FontKey.Text, sbToken.ToString)
                        End If
                        nParseState = ConnectionMode.TagStart
                        Exit Do
                    End If
                    cCurrent = oEnumerator.Read()
                    sbToken.Append(cCurrent)
            End Select
        Loop

        Return bDone
    End Function

    ''' <summary>
    ''' Skips only space characters; a tab or any other whitespace ends the run. The spaces are
    ''' emitted as one Whitespace item. It returns True at a carriage return, which it reads and
    ''' turns into a NewLine item, or at the buffer end, and callers use that result to skip their
    ''' own work. For '  x', two spaces are read, one Whitespace item '  ' is added, and False is
    ''' returned with 'x' next.
    ''' </summary>
    Private Function ParseWhitespace() As Boolean
        Dim cCurrent As Char
        Dim bDone As Boolean = False
        sbToken = New StringBuilder

        Do While Not bDone
            cCurrent = oEnumerator.Peek()
            If cCurrent.Equals(" "c) Then
                cCurrent = oEnumerator.Read()
                sbToken.Append(cCurrent)
            Else
                Select Case cCurrent
                    Case ControlChars.Cr
                        cCurrent = oEnumerator.Read()
                        AddLineEnd(FontKey.Whitespace, sbToken)
                        bDone = True
                    Case ControlChars.NullChar
                        'Add last section
                        AddBufferEnd(FontKey.Whitespace, sbToken)
                        bDone = True
                    Case Else
                        If sbToken.Length > 0 Then AddDescriptorItem(FontKey.Whitespace, sbToken.ToString)
                End Select
                Exit Do
            End If
        Loop

        Return bDone
    End Function

    ''' <summary>
    ''' Appends a token and splits off quotes. CData, ExpressionDelimiter, Literal and Comment items
    ''' are added as given, even when empty. Every other style is dropped when its text is empty,
    ''' which lets handlers pass an empty buffer without checking. For those other styles, a leading
    ''' or trailing character matching one of two table strings becomes a separate Quote item.
    ''' </summary>
    Private Sub AddDescriptorItem(ByVal nStyle As FontKey, ByVal sText As String)
        Dim oItem As PrintItem
        Dim cQuote As Char

        Select Case nStyle
            Case FontKey.CData, FontKey.ExpressionDelimiter, FontKey.Literal, FontKey.Comment
                oItem = New PrintItem
                oItem.Style = nStyle
                oItem.Text = sText
                oItem.Mode = activeKind
                oTokens.Add(oItem)
            Case Else
                If sText <> "" Then
                    'Split off a leading quote
                    If sText.StartsWith(StringTable.ReadString(67715)) Or sText.StartsWith(StringTable.ReadString(10782)) Then
                        ' Substring(0) is the whole text; CChar keeps only its first character.
                        cQuote = CChar(sText.Substring(0))
                        oItem = New PrintItem
                        oItem.Style = FontKey.Quote
                        oItem.Text = CStr(cQuote)
                        oItem.Mode = activeKind
                        oTokens.Add(oItem)
                        sText = sText.Substring(1)
                    End If

                    'Split off a trailing quote
                    If sText.EndsWith(StringTable.ReadString(67715)) Or sText.EndsWith(StringTable.ReadString(10782)) Then
                        cQuote = CChar(sText.Substring(sText.Length - 1))
                        oItem = New PrintItem
                        sText = sText.Substring(0, sText.Length - 1)
                        ' Once a trailing quote is split off, the requested style is discarded.
                        ' The rest becomes Text if it starts with string 70259 and ends with
                        ' string 12872, otherwise AttributeValue. For Q abc Q, where Q matches,
                        ' three items result: Quote Q, then abc in one of those two styles, then
                        ' Quote Q.
                        If sText.StartsWith(StringTable.ReadString(70259)) And sText.EndsWith(StringTable.ReadString(12872)) Then
                            oItem.Style = FontKey.Text
                            oItem.Text = sText
                            oItem.Mode = activeKind
                        Else
                            oItem.Style = FontKey.AttributeValue
                            oItem.Text = sText
                            oItem.Mode = activeKind
                        End If
                        oTokens.Add(oItem)

                        oItem = New PrintItem
                        oItem.Style = FontKey.Quote
                        oItem.Text = CStr(cQuote)
                        oItem.Mode = activeKind
                        oTokens.Add(oItem)
                    Else
                        oItem = New PrintItem
                        oItem.Style = nStyle
                        oItem.Text = sText
                        oItem.Mode = activeKind
                        oTokens.Add(oItem)
                    End If
                End If
        End Select
    End Sub

    ''' <summary>
    ''' Flushes any pending text in the given style, then always adds the EndOfBuffer marker item.
    ''' The token list therefore shows where the buffer ended even when there is no trailing text.
    ''' </summary>
    Private Sub AddBufferEnd(ByVal nStyle As FontKey, ByVal sbText As StringBuilder)
        If sbText.Length > 0 Then
            AddDescriptorItem(nStyle, sbText.ToString)
        End If
        AddDescriptorItem(FontKey.EndOfBuffer, StringTable.ReadString(70161))
    End Sub

    ''' <summary>
    ''' Flushes pending text, then adds a NewLine item. Each carriage return that a handler reads on
    ''' its own yields one NewLine item; text taken through ReadUntil or ReadRange keeps its line
    ''' breaks inside a single item instead.
    ''' </summary>
    Private Sub AddLineEnd(ByVal nStyle As FontKey, ByVal sbText As StringBuilder)
        If sbText.Length > 0 Then
            AddDescriptorItem(nStyle, sbText.ToString)
        End If
        AddDescriptorItem(FontKey.NewLine, StringTable.ReadString(3272))
    End Sub

    ''' <summary>
    ''' Tokenizes from rPosition until a handler ends the call: at a line end, at the buffer end, or
    ''' after one TagEnd step. It sets activeKind from nKind, wraps the buffer in a new scanner with
    ''' a new token list, and runs the handler named by the current state again and again, each
    ''' handler setting the next state. Because the state, the quote flags and detectedKind live in
    ''' fields, calls must use the returned position on the same instance.
    ''' </summary>
    Friend Function ParseLine(ByRef rCharacterBuffer() As Char, _
        ByRef rPosition As Int32, _
        ByRef rTokenBuffer As List(Of PrintItem), _
        ByVal bParseCode As Boolean, ByVal nKind As MarkupKind) As Boolean

        Dim bDone As Boolean = False
        activeKind = nKind
        oEnumerator = New TextScanner(rCharacterBuffer, rPosition)
        oTokens = New List(Of PrintItem)

        While Not bDone
            Select Case nParseState
                Case ConnectionMode.TagStart
                    bDone = ParseMarkup(bParseCode)
                Case ConnectionMode.AttributeName
                    bDone = ParseAttributeName()
                Case ConnectionMode.AttributeValue
                    bDone = ParseAttributeValue()
                Case ConnectionMode.ElementName
                    bDone = ParseElementName()
                ' Resumes a comment from an earlier line with bContinue True, so its opening
                ' string is not emitted again.
                Case ConnectionMode.Comment
                    bDone = ParseComment(True)
                Case ConnectionMode.ServerComment
                    bDone = ParseServerComment(True)
                Case ConnectionMode.TagEnd
                    bDone = ParseTagEnd()
                    ' The TagEnd step always ends this call, whatever ParseTagEnd returned. So at
                    ' most one tag ending is handled per call, and the scanner position is
                    ' reported back through rPosition.
                    bDone = True
                Case ConnectionMode.ClosingTagName
                    bDone = ParseClosingTagName()
                ' The CodeBlock, Expression and Directive branches run only when the state was set
                ' before the call. ParseMarkup runs those handlers at once, and each of them
                ' always leaves a different state.
                Case ConnectionMode.CodeBlock
                    bDone = ParseCodeBlock(bParseCode)
                Case ConnectionMode.Expression
                    bDone = ParseExpression()
                Case ConnectionMode.Directive
                    bDone = ParseDirective(bParseCode)
                ' None2 is the plain-text state: new instances start in it, and most handlers
                ' return to it.
                Case ConnectionMode.None2
                    bDone = ParseText()
                Case ConnectionMode.DocType
                    bDone = ParseDocTypeContent()
                Case ConnectionMode.Declaration
                    bDone = ParseDeclarationContent()
            End Select
        End While

        rTokenBuffer = oTokens
        ' The position handed back is where the scanner stopped: if the call stopped at index 12
        ' of a 40-character buffer, 12 is returned. Each call also hands back a new token list.
        rPosition = oEnumerator.Position
        Return bDone
    End Function

    ''' <summary>
    ''' Reformats an XML string with indentation. The indent unit is string 1239 repeated nIndent
    ''' times. The text is read through an XmlReader and copied node by node into an indenting
    ''' XmlWriter over a StringBuilder. Malformed input makes the reader throw, and a negative
    ''' nIndent makes StringBuilder.Insert throw.
    ''' </summary>
    Friend Function IndentXml(ByVal sXml As String, ByVal nIndent As Int32) As String
        Dim sbXml As New StringBuilder
        Dim oWriter As XmlWriter
        Dim oSettings As New XmlWriterSettings
        oSettings.Indent = True
        ' With nIndent 0 the indent string is empty, so nested elements get line breaks but no
        ' indentation.
        oSettings.IndentChars = New StringBuilder().Insert(0, StringTable.ReadString(1239), nIndent).ToString()
        oWriter = XmlWriter.Create(sbXml, oSettings)
        ' sXml is read node by node and rewritten, so the writer applies its indentation.
        Using oReader As XmlReader = XmlReader.Create(New System.IO.StringReader(sXml))
            oWriter.WriteNode(oReader, True)
        End Using
        ' The writer must be closed before sbXml is read, because closing flushes its buffered
        ' output into the builder.
        oWriter.Close()
        Return sbXml.ToString
    End Function

    ''' <summary>
    ''' ParseLine starts from this state and leaves its final state here. A caller can save it at
    ''' the end of a line and set it again before parsing from that point later.
    ''' </summary>
    Friend Property ParseState() As ConnectionMode
        Get
            Return nParseState
        End Get
        Set(ByVal value As ConnectionMode)
            nParseState = value
        End Set
    End Property

    ''' <summary>
    ''' Disposes the scanner of the last ParseLine call, but only when called with disposing True.
    ''' disposedValue is set either way, so later calls do nothing.
    ''' </summary>
    Protected Overridable Sub ReleaseResources(ByVal disposing As Boolean)
        If Not disposedValue Then
            If disposing Then
                If oEnumerator IsNot Nothing Then
                    oEnumerator.Dispose()
                    oEnumerator = Nothing
                End If
            End If
        End If
        disposedValue = True
    End Sub

    ''' <summary>
    ''' Releases the scanner and tells the garbage collector not to run a finalizer for this
    ''' instance.
    ''' </summary>
    Friend Sub Dispose() Implements IDisposable.Dispose
        ReleaseResources(True)
        GC.SuppressFinalize(Me)
    End Sub

    ''' <summary>
    ''' One emitted token: its style, its text and the MarkupKind active when it was emitted.
    ''' Because it is a structure, an item read from a List(Of PrintItem) is a copy, so a change to
    ''' it must be written back to the list.
    ''' </summary>
    Friend Structure PrintItem
        Private _Style As FontKey
        Private _Text As String
        Private _Mode As MarkupKind

        Friend Sub New(ByVal nStyle As FontKey, _
            ByVal sText As String, _
            ByVal nMode As MarkupKind)
            _Style = nStyle
            _Text = sText
            _Mode = nMode
        End Sub

        Friend Property Mode() As MarkupKind
            Get
                Return _Mode
            End Get
            Set(ByVal value As MarkupKind)
                _Mode = value
            End Set
        End Property

        Friend Property Text() As String
            Get
                Return _Text
            End Get
            Set(ByVal value As String)
                _Text = value
            End Set
        End Property

        Friend Property Style() As FontKey
            Get
                Return _Style
            End Get
            Set(ByVal value As FontKey)
                _Style = value
            End Set
        End Property
    End Structure

    ''' <summary>
    ''' Token styles. The first 34 members take the implicit values 0 to 33, and the explicit
    ''' numbers from ClassName on continue that run, so every member has its own value from 0 to 58.
    ''' </summary>
    Friend Enum FontKey
        AttributeName
        Quote
        AttributeValue
        Entity
        CData
        CodeBlock
        Comment
        Delimiter
        Keyword
        [Operator]
        DocTypeKeyword
        DocTypeText
        Number
        [String]
        ElementName
        EndOfBuffer
        Tab
        NewLine
        Identifier
        TypeName
        Punctuation
        Preprocessor
        EqualSign
        Script
        Style
        ProcessingInstruction
        Reference
        Literal
        Directive
        ExpressionDelimiter
        Expression
        TagClose
        Text
        Whitespace
        ClassName = 34
        ClassEnd = 35
        MethodName = 36
        MethodEnd = 37
        PropertyName = 38
        EventName = 39
        FieldName = 40
        Declaration = 41
        Statement = 42
        SimpleStatement = 43
        IfStatement = 44
        IfEnd = 45
        CaseStatement = 46
        Region = 47
        Attribute = 48
        Label = 49
        Separator = 50
        Terminator = 51
        StringLiteral = 52
        CommentDelimiter = 53
        BlockComment = 54
        RepeatedCompleteComment = 55
        Blank = 56
        ColorLegend = 57
        Other = 58
    End Enum

    ''' <summary>
    ''' Tokenizer states that ParseLine dispatches on, with the implicit values 0 to 13. TagStart is
    ''' 12 and None2 is 13.
    ''' </summary>
    Friend Enum ConnectionMode
        AttributeName
        AttributeValue
        CodeBlock
        Comment
        ServerComment
        DocType
        Declaration
        ElementName
        TagEnd
        ClosingTagName
        Directive
        Expression
        TagStart
        None2
    End Enum

    ''' <summary>
    ''' Several members share numeric values. The first ten take 0 to 9; the later explicit values
    ''' 0, 1, 2, 3, 5, 6, 7 and 8 reuse them (Pretty equals Code, Classy equals SingleQuoted, and so
    ''' on), and the eight members after cbTraditional equal those eight. Comparisons and Select
    ''' Case cannot tell equal values apart, and ToString may show any of the names. The parser
    ''' passes values to the scanner through CType to TextScanner.ScanMode, and treats Text2 (9) as
    ''' no kind detected.
    ''' </summary>
    Friend Enum MarkupKind
        Code
        SingleQuoted
        Preprocessor
        DoubleQuoted
        Opening
        Escaped
        LineComment
        Verbatim
        Other
        Text2
        ' The eight layouts of the Options preview: each carries its PrinterComboBox value
        ' (PrintSettingsForm.LoadOptions). The hidden names and the layout names stand in the same
        ' order in PrintReport, in that list and in BuildPrintDocument.
        Pretty = 0
        Classy = 1
        CB_ColorsBar = 5
        Cb_End2EndBar = 8
        RB_BlackBar = 3
        CB_Rectangular = 7
        CB_Compact = 6
        cbTraditional = 2
        c404032685f5b94ab0f358cd5ca22497a = Pretty
        c2eb632101e67dcce6bcb20218f463122 = Classy
        c7274d03c697838e7e5e7abe454ae31a5 = CB_ColorsBar
        ca4b3f511f47b7723d96e913ba4b50bf2 = Cb_End2EndBar
        c18e27b9a948f8c0e2b7b0ac5fe0be1a2 = RB_BlackBar
        cede0e4c0a2665db20c2844f698257da9 = CB_Rectangular
        caa751027f059562a17adb63900fcdf07 = CB_Compact
        c0d302594096825f75808915aa2e4364b = cbTraditional
        ' Scan states
        [Operator] = 10
        Markup = 11
        Closing = 12
        Directive = 13
        Standard = 14
        Normal = 15
        None = 16
        ' Languages
        Basic = 20
        CSharp = 21
        JSharp = 22
        Cpp = 23
        FSharp = 24
        JavaScript = 25
        Html = 26
        Css = 27
        Xml = 28
        Xaml = 29
        ' Screen fonts
        Fonte8x8 = 30
        Fonte8x13 = 31
        Fonte8x13_Num_zero = 32
        Fonte8x16 = 33
        Fonte9x16 = 34
        Fonte16x16 = 35
        Fonte16x32 = 36
        ' Keyword tables (KeywordTable)
        Reports = 40
        Sequences = 41
        Views = 42
        Schedules = 43
    End Enum

    ''' <summary>
    ''' One Boolean for each of the first ten MarkupKind names, in the same order. A new value has
    ''' all of them False.
    ''' </summary>
    Friend Structure MarkupFlags
        Public Code As Boolean
        Public SingleQuoted As Boolean
        Public Preprocessor As Boolean
        Public DoubleQuoted As Boolean
        Public Opening As Boolean
        Public Escaped As Boolean
        Public LineComment As Boolean
        Public Verbatim As Boolean
        Public Other As Boolean
        Public Text2 As Boolean
    End Structure

    ''' <summary>
    ''' The add-in's state flags: which editor option pages start-up could read, and which page
    ''' measures were set (DocumentPropertySync returns its defaults while a flag is False).
    ''' </summary>
    Friend Structure AddInState
        Public HasEditorPage1, HasEditorPage2, HasEditorPage3, HasEditorPage4 As Boolean
        Public HasEditorPage5, HasEditorPage6, HasEditorPage7 As Boolean
        Public HasDefaultPage1, HasDefaultPage2 As Boolean
        ''' <summary>
        ''' As in any structure, a new AddInState has every flag False until it is set.
        ''' </summary>
        Public IsQualitySet, IsDepthSet, IsWidthSet, IsHeightSet, IsOffsetSet As Boolean
    End Structure

End Class

End Namespace
