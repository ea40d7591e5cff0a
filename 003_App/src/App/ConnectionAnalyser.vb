Namespace App

    ''' <summary>
    ''' Decides, line by line, where the connecting lines of code blocks open and close. The result
    ''' tells the renderers: OpensBlock, the line opens a block; ClosesBlock, it closes one;
    ''' ClosesAndOpensBlock, it closes one and opens the next (Else, Case, "} else {"). IndentBefore
    ''' is the indent shift before the line is drawn and IndentAfter the shift after it. Nothing
    ''' means the line does neither.
    ''' </summary>
    Friend Class ConnectionAnalyser
        Implements IDisposable

        Private Shared ReadOnly BlockOpeners() As String = {"if", "for", "do", "while", "select", "with", "try", "sub", "function", "property", "get", "set", "class", "module", "structure", "namespace", "interface", "enum", "using", "synclock", "operator", "event"}
        Private Shared ReadOnly BlockClosers() As String = {"end", "next", "loop", "wend"}
        Private Shared ReadOnly BlockMiddles() As String = {"else", "elseif", "case", "catch", "finally"}
        Private Shared ReadOnly Modifiers() As String = {"public", "private", "friend", "protected", "shared", "overrides", "overridable", "notoverridable", "overloads", "shadows", "partial", "readonly", "writeonly", "default", "static", "async", "iterator", "widening", "narrowing", "mustinherit", "notinheritable", "custom"}

        ''' <summary>
        ''' A Visual Basic line: its first keyword, after the modifiers, decides.
        ''' </summary>
        Friend Function ParseConnection(ByVal levels As SortedList, ByVal pageHeight As Integer, ByVal text As String, ByVal items As ArrayList,
                                        ByRef isExpanded As Boolean, ByVal endParentheses As Boolean, ByVal isFirstLine As Boolean) As RenderOptions
            Dim words As New List(Of String)(StripComment(text).ToLower().Split(New Char() {" "c, Chr(9), "("c}, StringSplitOptions.RemoveEmptyEntries))
            While words.Count > 0 AndAlso Array.IndexOf(Modifiers, words(0)) >= 0
                words.RemoveAt(0)
            End While
            If words.Count = 0 OrElse words.Contains("mustoverride") OrElse words(0) = "declare" Then Return Nothing
            Dim first As String = words(0)
            If Array.IndexOf(BlockClosers, first) >= 0 Then
                If first = "end" AndAlso words.Count = 1 Then Return Nothing
                Return Result(False, True)
            ElseIf Array.IndexOf(BlockMiddles, first) >= 0 Then
                Return Result(True, True)
            ElseIf first = "if" OrElse first = "#if" Then
                If words(words.Count - 1) <> "then" Then Return Nothing
                Return Result(True, False)
            ElseIf Array.IndexOf(BlockOpeners, first) >= 0 Then
                Return Result(True, False)
            End If
            Return Nothing
        End Function

        ''' <summary>
        ''' A line of a C-like language as tokens: its braces decide.
        ''' </summary>
        Friend Function ParseTokens(ByVal kind As Defaults.MarkupKind, ByVal nodes As ArrayList, ByVal index As Integer,
                                    ByVal indent As Double, ByVal inComment As Boolean) As RenderOptions
            If inComment OrElse nodes Is Nothing Then Return Nothing
            Dim opens, closes As Integer, closesFirst As Boolean
            For i As Integer = Math.Max(index, 0) To nodes.Count - 1
                Dim title As String = CType(nodes(i), FormatCommand.PrintNode).Title
                If title = "{" Then
                    opens += 1
                ElseIf title = "}" Then
                    If opens = 0 Then closesFirst = True
                    If opens > 0 Then opens -= 1 Else closes += 1
                End If
            Next
            If closesFirst AndAlso opens > 0 Then Return Result(True, True)
            If opens > 0 Then Return Result(True, False)
            If closes > 0 Then Return Result(False, True)
            Return Nothing
        End Function

        Friend Function ParseTokensFromCursor(ByVal kind As Defaults.MarkupKind, ByVal nodes As ArrayList, ByVal index As Integer,
                                              ByVal indent As Double, ByVal inComment As Boolean) As RenderOptions
            Return ParseTokens(kind, nodes, index, indent, inComment)
        End Function

        ''' <summary>
        ''' Removes the leading blank tokens of a line.
        ''' </summary>
        Friend Shared Sub SkipWhitespace(ByVal items As ArrayList)
            While items.Count > 0 AndAlso String.IsNullOrEmpty(Trim(CType(items(0), FormatCommand.PrintNode).Title))
                items.RemoveAt(0)
            End While
        End Sub

        Private Shared Function Result(ByVal opens As Boolean, ByVal closes As Boolean) As RenderOptions
            Dim options As New RenderOptions
            options.OpensBlock = opens AndAlso Not closes
            options.ClosesAndOpensBlock = opens AndAlso closes
            options.ClosesBlock = closes AndAlso Not opens
            options.IndentBefore = If(closes, -1, 0)
            options.IndentAfter = If(opens, 1, 0)
            Return options
        End Function

        ''' <summary>
        ''' The line without its comment: text from the first apostrophe outside a string literal.
        ''' </summary>
        Private Shared Function StripComment(ByVal text As String) As String
            Dim inString As Boolean
            For i As Integer = 0 To text.Length - 1
                If text(i) = """"c Then inString = Not inString
                If text(i) = "'"c AndAlso Not inString Then Return text.Substring(0, i).Trim()
            Next
            Return text.Trim()
        End Function

        Friend Sub Dispose() Implements IDisposable.Dispose
        End Sub

    End Class

End Namespace
