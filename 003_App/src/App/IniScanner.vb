' Splits a character buffer into typed tokens for a layout of header text, an opening brace, then
' name-colon-value pairs ended by semicolons, and a closing brace. Tokenize drives a three-mode
' state machine and calls handleSection, handleKey or handleValue according to m_state. Each
' handler first consumes leading spaces and any comment, then reads text until a delimiter
' switches the mode or an end of line or input stops it. m_state survives between calls, so a
' caller feeding the buffer piece by piece resumes in the mode the previous call left. All
' handlers share m_scanner, m_data and m_tokens, so Tokenize must create these before any handler
' runs.
Option Compare Text

Namespace App
Friend Class IniScanner
    Private m_isDeclarationState As Boolean
    ''' <summary>
    ''' True while handleValue is inside a quoted run. m_textDelimiter holds the quote that opened
    ''' the run, so only that same quote character closes it.
    ''' </summary>
    Private m_inString As Boolean
    Private m_textDelimiter As Char
    ''' <summary>
    ''' Kept across Tokenize calls, so a block that continues onto later lines is read in the right
    ''' mode.
    ''' </summary>
    Private m_state As ScanMode
    ''' <summary>
    ''' Shared scratch buffer that each handler replaces, so text gathered in one handler is never
    ''' carried into another.
    ''' </summary>
    Private m_data As System.Text.StringBuilder
    Private m_scanner As TextScanner
    Private m_tokens As List(Of Token)

    Friend Sub New()
        m_state = ScanMode.Start
        m_inString = False
        m_textDelimiter = " "c
        m_isDeclarationState = False
    End Sub

#Region "Private Methods"

    ''' <summary>
    ''' Collects header text as Section tokens. A carriage return does not end the loop: pending
    ''' text is flushed with a Blank marker and reading continues. Only the end of input returns
    ''' True, while an opening brace returns False after switching to Key mode, so Tokenize calls
    ''' handleKey next within the same call.
    ''' </summary>
    Private Function handleSection() As Boolean
        Dim c As Char
        Dim done As Boolean = False

        ' The chain short-circuits. If leading spaces run into a line or input end, or if a
        ' comment starts, the handler returns True before reading any token text.
        done = handleWhiteSpace() OrElse handleComment() OrElse handleWhiteSpace()

        If Not done Then
            m_data = New System.Text.StringBuilder

            Do While Not done
                c = m_scanner.Peek()

                Select Case c

                    Case ControlChars.Cr
                        c = m_scanner.Read()
                        addDataAndBlankToList(TokenKind.Section, m_data)
                        m_data = New System.Text.StringBuilder()

                    Case ControlChars.NullChar
                        addRemainingDataToList(TokenKind.Section, m_data)
                        done = True

                    ' Text gathered so far becomes a Section token, and the brace is stored as a
                    ' one-character token of kind Error. Returning False keeps Tokenize looping,
                    ' now in Key mode.
                    Case "{"c
                        If m_data.Length > 0 Then
                            addToList(TokenKind.Section, m_data.ToString)
                        End If
                        c = m_scanner.Read()
                        addToList(TokenKind.Error, c)
                        m_state = ScanMode.Key
                        Return done

                    Case Else
                        c = m_scanner.Read()
                        m_data.Append(c)
                End Select

            Loop
        End If

        Return done

    End Function

    ''' <summary>
    ''' Reads a key name up to a colon, then switches to Value mode, or up to a closing brace, then
    ''' goes back to Start. m_inString is cleared here and nothing in this method sets it, so colons
    ''' and braces in key text always act as delimiters.
    ''' </summary>
    Private Function handleKey() As Boolean
        Dim c As Char
        Dim done As Boolean = False

        done = handleWhiteSpace() OrElse handleComment() OrElse handleWhiteSpace()

        If Not done Then
            m_data = New System.Text.StringBuilder
            m_inString = False
            m_textDelimiter = ControlChars.NullChar

            Do While Not done
                c = m_scanner.Peek()

                Select Case c

                    Case ControlChars.Cr
                        c = m_scanner.Read()
                        addDataAndBlankToList(TokenKind.KeyName, m_data)
                        m_data = New System.Text.StringBuilder()

                    Case ControlChars.NullChar
                        addRemainingDataToList(TokenKind.KeyName, m_data)
                        done = True

                    Case ":"c
                        If m_inString Then
                            c = m_scanner.Read()
                            m_data.Append(c)
                        Else
                            addToList(TokenKind.KeyName, m_data.ToString)
                            c = m_scanner.Read()
                            ' The colon is consumed, but the token text comes from the string
                            ' table and not from the character that was read.
                            addToList(TokenKind.Error, StringTable.ReadString(42090))
                            m_state = ScanMode.Value
                            Return done
                        End If

                    Case "}"c
                        If m_inString Then
                            c = m_scanner.Read()
                            m_data.Append(c)
                        Else
                            ' Pending text before the brace is still emitted, tagged KeyValue,
                            ' before the mode returns to Start.
                            addToList(TokenKind.KeyValue, m_data.ToString)
                            c = m_scanner.Read()
                            addToList(TokenKind.Error, StringTable.ReadString(416))
                            m_state = ScanMode.Start
                            Return done
                        End If

                    Case Else
                        c = m_scanner.Read()
                        m_data.Append(c)
                End Select

            Loop
        End If

        Return done

    End Function


    ''' <summary>
    ''' Reads a value up to a semicolon or a closing brace outside quotes. For the input 'it"s'; the
    ''' single quote opens a run and becomes the delimiter. The double quote does not match it and
    ''' is only appended. The second single quote closes the run, and the semicolon then ends the
    ''' token as 'it"s'. Quote characters stay in the token text.
    ''' </summary>
    Private Function handleValue() As Boolean
        Dim c As Char
        Dim done As Boolean = False

        done = handleWhiteSpace() OrElse handleComment() OrElse handleWhiteSpace()

        If Not done Then
            m_data = New System.Text.StringBuilder
            m_inString = False
            m_textDelimiter = ControlChars.NullChar

            Do While Not done
                c = m_scanner.Peek()

                Select Case c

                    Case ControlChars.Cr
                        c = m_scanner.Read()
                        addDataAndBlankToList(TokenKind.KeyValue, m_data)
                        m_data = New System.Text.StringBuilder()

                    Case ControlChars.NullChar
                        addRemainingDataToList(TokenKind.KeyValue, m_data)
                        done = True

                    Case """"c, "'"c
                        If m_inString Then
                            If c = m_textDelimiter Then
                                m_inString = Not m_inString
                                c = m_scanner.Read()
                                m_data.Append(c)
                            Else
                                c = m_scanner.Read()
                                m_data.Append(c)
                            End If
                        Else
                            m_inString = Not m_inString
                            c = m_scanner.Read()
                            m_data.Append(c)
                            m_textDelimiter = c
                        End If

                    ' A semicolon outside quotes ends this pair, and Key mode starts the next
                    ' name.
                    Case ";"c
                        If m_inString Then
                            c = m_scanner.Read()
                            m_data.Append(c)
                        Else
                            addToList(TokenKind.KeyValue, m_data.ToString)
                            c = m_scanner.Read()
                            addToList(TokenKind.Error, c)
                            m_state = ScanMode.Key
                            Return done
                        End If

                    Case "}"c
                        If m_inString Then
                            c = m_scanner.Read()
                            m_data.Append(c)
                        Else
                            addToList(TokenKind.KeyValue, m_data.ToString)
                            c = m_scanner.Read()
                            addToList(TokenKind.Error, StringTable.ReadString(416))
                            m_state = ScanMode.Start
                            Return done
                        End If

                    Case Else
                        c = m_scanner.Read()
                        m_data.Append(c)
                End Select

            Loop
        End If


        Return done

    End Function

    ''' <summary>
    ''' Matches only the space character, so tabs fall to the default case. It returns True when
    ''' spaces run into a carriage return (Trailing plus Blank) or into the end of input (Trailing
    ''' plus Newline). Otherwise it emits any pending spaces as Trailing and returns False, leaving
    ''' the non-space character unread for the caller.
    ''' </summary>
    Private Function handleWhiteSpace() As Boolean
        Dim c As Char
        Dim done As Boolean = False
        ' Replacing m_data here is why every handler creates its own buffer after the whitespace
        ' and comment chain.
        m_data = New System.Text.StringBuilder()

        Do Until done
            c = m_scanner.Peek()
            If c.Equals(" "c) Then
                c = m_scanner.Read()
                m_data.Append(c)
            Else
                Select Case c
                    Case ControlChars.Cr
                        c = m_scanner.Read()
                        addDataAndBlankToList(TokenKind.Trailing, m_data)
                        done = True
                        Exit Do

                    Case ControlChars.NullChar
                        addRemainingDataToList(TokenKind.Trailing, m_data)
                        done = True
                        Exit Do

                    Case Else
                        If m_data.Length > 0 Then
                            addToList(TokenKind.Trailing, m_data.ToString)
                        End If
                        Exit Do
                End Select
            End If
        Loop

        Return done

    End Function


    ''' <summary>
    ''' When the opening text from the string table lies ahead, reads until a star followed by the
    ''' closing text. A comment may cross carriage returns, and each line is flushed as a Comment
    ''' token plus Blank. The method returns True whenever a comment began, which ends the Tokenize
    ''' call. If no comment is ahead, it returns False and consumes nothing.
    ''' </summary>
    Private Function handleComment() As Boolean
        Dim c As Char
        Dim done As Boolean = False

        If m_scanner.MatchesAhead(StringTable.ReadString(38835)) Then
            m_data = New System.Text.StringBuilder()
            m_data.Append(StringTable.ReadString(38835))
            m_scanner.Advance(StringTable.ReadString(38835).Length)
            Do While Not done
                c = m_scanner.Peek()
                Select Case c
                    Case ControlChars.Cr
                        c = m_scanner.Read()
                        addDataAndBlankToList(TokenKind.Comment, m_data)
                        m_data = New System.Text.StringBuilder()

                    Case ControlChars.NullChar
                        addRemainingDataToList(TokenKind.Comment, m_data)
                        done = True

                    ' The star is consumed, and the closing character only when it
                    ' follows. The comparison with the string-table text follows Option Compare
                    ' Text.
                    Case "*"c
                        c = m_scanner.Read()
                        m_data.Append(c)
                        If m_scanner.Peek() = StringTable.ReadString(23060) Then
                            c = m_scanner.Read()
                            m_data.Append(c)
                            addToList(TokenKind.Comment, m_data.ToString)
                            done = True
                        End If

                        ' If the closing character does not follow, the star stays in the comment
                        ' text and scanning goes on.
                        Exit Select

                    Case Else
                        c = m_scanner.Read()
                        m_data.Append(c)
                End Select

            Loop
        End If


        Return done

    End Function

    Private Sub addToList(ByVal state As TokenKind, ByVal value As String)
        m_tokens.Add(New Token(state, value))
    End Sub

    ''' <summary>
    ''' Called at the end of input. Empty data yields only the Newline marker.
    ''' </summary>
    Private Sub addRemainingDataToList(ByVal state As TokenKind, ByVal data As System.Text.StringBuilder)

        If data.Length > 0 Then
            addToList(state, data.ToString)
        End If
        addToList(TokenKind.Newline, "")
    End Sub

    ''' <summary>
    ''' Called after a carriage return has been consumed. Blank records the line break after any
    ''' non-empty text.
    ''' </summary>
    Private Sub addDataAndBlankToList(ByVal state As TokenKind, ByVal data As System.Text.StringBuilder)

        If data.Length > 0 Then
            addToList(state, data.ToString)
        End If

        addToList(TokenKind.Blank, "")
    End Sub

#End Region

    ''' <summary>
    ''' Runs the handler for the current mode until one reports the end of a line or of the input. A
    ''' fresh token list is handed back each call, and position is moved to where the scanner stopped,
    ''' so the caller can resume from there.
    ''' </summary>
    Friend Function Tokenize(ByRef allData() As Char, ByRef position As Int32, ByRef tokens As List(Of Token)) As Boolean

        Dim done As Boolean = False
        ' A new scanner starts at the caller's position on each call, and the list built here is
        ' the only one the handlers write to.
        m_scanner = New TextScanner(allData, position)
        m_tokens = New List(Of Token)

        ' The loop stops only when a handler returns True. A handler that returns False has
        ' switched the mode, so the next handler continues from the same scanner position.
        Do While Not done
            Select Case m_state
                Case ScanMode.Start
                    done = handleSection()
                Case ScanMode.Key
                    done = handleKey()
                Case ScanMode.Value
                    done = handleValue()
            End Select
        Loop

        tokens = m_tokens
        ' Written back so the next call resumes at the first character that was not consumed.
        position = m_scanner.Position

        Return done

    End Function

#Region "Properties"
    ''' <summary>
    ''' Lets a caller read the mode left by the last call, or set it before the next call, for
    ''' example back to Start for a new buffer.
    ''' </summary>
    Friend Property Mode() As ScanMode
        Get
            Return m_state
        End Get
        Set(ByVal value As ScanMode)
            m_state = value
        End Set
    End Property

#End Region

    Friend Enum ScanMode
        Start = 0
        Key = 1
        Value = 2
        Finished = 3
    End Enum

    ''' <summary>
    ''' Newline marks the end of input and Blank marks a consumed carriage return. The Error kind
    ''' also carries the brace and semicolon delimiters, plus the string-table text emitted for
    ''' colons and closing braces.
    ''' </summary>
    Friend Enum TokenKind
        Section = 0
        KeyName = 1
        KeyValue = 2
        Comment = 3
        Newline = 4
        Blank = 5
        Marker = 6
        [Error] = 7
        Trailing = 8
        ' The same tokens as CssPreviewRenderer reads them
        BracketOpen = Section
        Usings = KeyName
        Enums = KeyValue
        [Class] = Marker
        CodeHide = [Error]
        WhiteSpaceLine = Trailing
    End Enum


    ''' <summary>
    ''' Pairs a kind with its text. Because this is a Structure, a Token read from a List is a copy,
    ''' so setting Text or Kind on it leaves the list entry unchanged.
    ''' </summary>
    Friend Structure Token
        Sub New(ByVal state As TokenKind, ByVal text As String)
            m_state = state
            m_string = text
        End Sub

        Friend Property Text() As String
            Get
                Return m_string
            End Get
            Set(ByVal value As String)
                m_string = value
            End Set
        End Property

        Friend Property Kind() As TokenKind
            Get
                Return m_state
            End Get
            Set(ByVal value As TokenKind)
                m_state = value
            End Set
        End Property

        Private m_state As TokenKind
        Private m_string As String
    End Structure
End Class
End Namespace
