' Turns rich text copied from an editor window into tokenised lines, then renders those lines as
' styled markup or answers per-line queries about text, colour, bold and indent.
' ConvertProjectItem opens or activates the item's window, selects and copies everything, reads
' rich text from the clipboard, and passes it to ParseRtfText. ParseRtfText resets the shared
' state and runs the inherited ParseRtf, which calls back the overridden brace, control-word,
' control-symbol and literal-text handlers. Those handlers fill moTokens with text runs and fill
' moColorTable with colours. RenderHtml and every query read moTokens and moColorTable, so a parse
' must come first. Query line numbers are 1-based.
Imports System.Text.RegularExpressions
Imports STP = BelveNex.PrintPreview.BasPrintPreviewMain

Namespace App
Friend Class CodeWindowRtfParser
    Inherits VScodePrint.RtfParser

    Private Const msClass As String = "clsCodeWindowParser"


    Private moColorTable As ColorTable                    '  colour table found while parsing the RTF
    Private mnBraceLevel As Integer                       '  current brace level
    Private moEncoding As System.Text.Encoding            '  default character set
    ''' <summary>
    ''' Skip count that GetLineText and TryGetLineInfo pass to GetContent when they read a token's
    ''' text.
    ''' </summary>
    Private mnColumn As Integer
    ''' <summary>
    ''' Created in the constructor. TabSize and WrapWords are read when a parse starts, so changes
    ''' made after parsing apply only to the next parse.
    ''' </summary>
    Private moPreferences As VScodePrint.clsPreferences
    ''' <summary>
    ''' Replaced by each parse and Nothing until the first one, so LineCount and the line queries
    ''' depend on a prior parse.
    ''' </summary>
    Private moTokens As VScodePrint.clsTokenisedLines
    ''' <summary>
    ''' Plain text of the selection, stored by ConvertProjectItem only when rich text was also read
    ''' from the clipboard.
    ''' </summary>
    Private msSourceText As String
    ''' <summary>
    ''' Result of the last ConvertProjectItem call, also exposed through Succeeded.
    ''' </summary>
    Private mbSucceeded As Boolean
    Private msDocumentTitle As String
    Private msAllText As String
    Private msDTEVersion As String
    ''' <summary>
    ''' Stored and returned by OffsetY only; nothing in this class reads it.
    ''' </summary>
    Private mnOffsetY As Integer
    Private mnOffsetX As Integer
    ''' <summary>
    ''' Shared and compiled across instances. ExplicitCapture keeps only the named groups: the red,
    ''' green and blue parts of one colour table entry.
    ''' </summary>
    Private Shared mrColourEntry As New Regex("\\red(?<Red>[0-9]+)\\green(?<Green>[0-9]+)\\blue(?<Blue>[0-9]+)", RegexOptions.ExplicitCapture Or RegexOptions.Compiled)

    ''' <summary>
    ''' Only preferences are created here. The token lines and colour table are built by
    ''' ParseRtfText or RenderHtml.
    ''' </summary>
    Friend Sub New()
        moPreferences = New VScodePrint.clsPreferences()
    End Sub

    ''' <summary>
    ''' Counts the lines of the last parse. Before any parse moTokens is Nothing.
    ''' </summary>
    Friend ReadOnly Property LineCount() As Integer
        Get
            Return moTokens.Lines.Count
        End Get
    End Property

    Friend Property Column() As Integer
        Get
            Return mnColumn
        End Get
        Set(ByVal Value As Integer)
            mnColumn = Value
        End Set
    End Property

    ''' <summary>
    ''' Exposes the preferences object to the inherited parser. Replacing it changes the tab size
    ''' and wrapping used by the next parse, and every setting read by RenderHtml.
    ''' </summary>
    Protected Overrides Property Preferences() As VScodePrint.clsPreferences
        Get
            Return moPreferences
        End Get
        Set(ByVal Value As VScodePrint.clsPreferences)
            moPreferences = Value
        End Set
    End Property

    Friend ReadOnly Property TokenLines() As VScodePrint.clsTokenisedLines
        Get
            Return moTokens
        End Get
    End Property

    ''' <summary>
    ''' A tab always becomes TabSize literal spaces, whatever column it falls on. With TabSize 4,
    ''' one tab adds four spaces.
    ''' </summary>
    Private Sub AppendTab()
        For nPos As Integer = 0 To moPreferences.TabSize - 1
            moTokens.AppendUnencoded(" "c)
        Next
    End Sub

    ''' <summary>
    ''' Called for the colortbl control word. It scans from [next] up to the first '}' and cuts the
    ''' text at each ';'. Each piece is matched against the colour pattern and stored at the running
    ''' index. The return value is the number of characters consumed past [next].
    ''' </summary>
    Private Function ParseColourTable(ByVal rtf As String, ByVal [next] As Integer) As Integer
        Dim nPos As Integer
        Dim nBlue As Integer
        Dim oMatch As Match
        Dim nIndex As Integer
        Dim nGreen As Integer
        Dim nEnd As Integer
        Dim nFrom As Integer
        Dim nRed As Integer

        Try
            FormatCommand.Logger.BeginAction(StringTable.GetString2(74988), StringTable.GetString2(75027), "")
            nIndex = 0
            nEnd = rtf.Length
            nPos = [next]
            nFrom = nPos

            ' The closing '}' is not consumed, so it stays in the text after the consumed span and
            ' is not part of the count.
            While nPos < nEnd AndAlso rtf(nPos) <> "}"c
                If rtf(nPos) = ";"c Then
                    ' The match is unanchored, so leading spaces or other text before \red in a
                    ' piece are ignored. In RTF the table usually opens with a lone ';' for the
                    ' default colour, which leaves index 0 unset.
                    oMatch = mrColourEntry.Match(rtf.Substring(nFrom, nPos - nFrom))
                    If oMatch.Success Then
                        ' A number too large for Int32 throws here. The catch logs it, and the
                        ' count up to that point is still returned.
                        nRed = System.Convert.ToInt32(oMatch.Groups("Red").Value)
                        nGreen = System.Convert.ToInt32(oMatch.Groups("Green").Value)
                        nBlue = System.Convert.ToInt32(oMatch.Groups("Blue").Value)
                        Me.moColorTable.SetColor(nIndex, New RgbColor(nRed, nGreen, nBlue))
                    End If

                    ' The index advances for every ';', including entries the pattern does not
                    ' match. For example, "\red1\green2\blue3;;\red4\green5\blue6;" sets index 0
                    ' and index 2, and leaves index 1 empty.
                    nIndex += 1
                    nFrom = nPos + 1
                End If
                nPos += 1
            End While

        Catch ex As Exception
            FormatCommand.LogError(ex, FormatCommand.Logger.ProcedureName)
        End Try
        ' Example: for "\red0\green0\blue255;}" starting at [next], nPos stops on the '}', so the
        ' count is the 21 characters before it.
        Return nPos - [next]
    End Function

    ''' <summary>
    ''' Skips a group whose opening brace has already been read, which is why nLevel starts at 1.
    ''' Nested braces raise and lower the level. The scan stops just after the matching '}', and
    ''' that brace is included in the returned count.
    ''' </summary>
    Private Function SkipGroup(ByVal rtf As String, ByVal [next] As Integer) As Integer
        Dim nPos As Integer
        Dim nLevel As Integer
        Dim nEnd As Integer

        Try
            FormatCommand.Logger.BeginAction(StringTable.GetString2(74988), StringTable.GetString2(75073), "")
            nEnd = rtf.Length
            nPos = [next]
            nLevel = 1

            ' Example: from "{\f0 Consolas;}}" the level goes 2, 1, 0. The scan ends after the
            ' second '}' and returns 16. On unbalanced input it stops at the end of the string.
            While nPos < nEnd AndAlso nLevel > 0
                Select Case rtf(nPos)
                    Case "{"c
                        nLevel += 1
                    Case "}"c
                        nLevel -= 1
                End Select
                nPos += 1
            End While
        Catch ex As Exception
            FormatCommand.LogError(ex, FormatCommand.Logger.ProcedureName)
        End Try
        Return nPos - [next]
    End Function

    ''' <summary>
    ''' [next] points just past the backslash and apostrophe of an escape, so nStart steps back two
    ''' to reread it. Consecutive escapes are gathered into one byte run and decoded together with
    ''' moEncoding. This lets a multi-byte character of a double-byte code page come out as one
    ''' char.
    ''' </summary>
    Private Function ParseHexEncodedChar(ByVal rtf As String, ByVal [next] As Integer) As Integer
        Dim nPos As Integer
        Dim nByte As Byte
        Dim abBytes As Byte()
        Dim oBytes As System.Collections.ArrayList
        Dim acChars As Char()
        Dim nStart As Integer
        Dim nEnd As Integer

        Try
            FormatCommand.Logger.BeginAction(StringTable.GetString2(74988), StringTable.GetString2(75108), "")
            nStart = [next] - 2
            nPos = nStart
            nEnd = rtf.Length
            oBytes = New System.Collections.ArrayList()

            ' Each pass needs a backslash and an apostrophe. Any other text ends the run.
            While nPos + 1 < nEnd AndAlso rtf(nPos) = "\"c AndAlso rtf(nPos + 1) = "'"c
                nPos += 2
                ' Two letter-or-digit characters are parsed as one hex byte. A letter that is not
                ' a hex digit passes this test but makes Byte.Parse throw. The catch then logs the
                ' error and discards the bytes gathered so far.
                If nPos + 1 < nEnd AndAlso Char.IsLetterOrDigit(rtf, nPos) AndAlso Char.IsLetterOrDigit(rtf, nPos + 1) Then
                    oBytes.Add(Byte.Parse(rtf.Substring(nPos, 2), System.Globalization.NumberStyles.HexNumber))
                    nPos += 2
                ElseIf nPos < nEnd AndAlso Char.IsLetterOrDigit(rtf, nPos) Then
                    nByte = Byte.Parse(rtf.Substring([next], 1), System.Globalization.NumberStyles.HexNumber)
                    If nByte = 0 Then nByte = 32
                    oBytes.Add(nByte)
                    nPos += 1
                Else
                    Exit While
                End If
            End While

            ' After decoding, a tab expands like the tab control word, a space is appended
            ' unencoded like literal text, and every other character goes through AppendEncoded
            ' like an escaped symbol.
            If oBytes.Count > 0 Then
                abBytes = CType(oBytes.ToArray(GetType(Byte)), Byte())
                acChars = moEncoding.GetChars(abBytes)
                For Each c As Char In acChars
                    Select Case c
                        Case ControlChars.Tab
                            AppendTab()
                        Case " "c
                            moTokens.AppendUnencoded(" "c)
                        Case Else
                            moTokens.AppendEncoded(c)
                    End Select
                Next
            End If
        Catch ex As Exception
            FormatCommand.LogError(ex, FormatCommand.Logger.ProcedureName)
        End Try
        ' Example: one escape followed by two hex digits leaves nPos at [next] + 2, so 2 is
        ' returned. Two such escapes in a row return 6.
        Return nPos - [next]
    End Function

    ''' <summary>
    ''' Parses rtf afresh, then builds the output line by line. Each line, line number and styled
    ''' token is wrapped in fragments from the string table. Styles go either inline or into a
    ''' stylesheet placed in front of the result.
    ''' </summary>
    Friend Function RenderHtml(ByVal rtf As String) As String
        Dim bStarted As Boolean
        Dim sBackColor As String
        Dim oTokenStyle As VScodePrint.HtmlStyle = Nothing
        Dim sContent As String
        Dim oFileStyle As VScodePrint.HtmlStyle = Nothing
        Dim sForeColor As String
        Dim sb As System.Text.StringBuilder
        Dim nLine As Integer
        Dim nLineNumber As Integer
        Dim oLineStyle As VScodePrint.HtmlStyle = Nothing
        Dim oStyles As StyleRegistry = Nothing
        Dim nIndent As Integer = 0
        Dim nSkip As Integer

        ' Resets the colour table, the tokens and the encoding. Unlike ParseRtfText, it does no
        ' tab replacement before parsing and does not set DominantIndent.
        moColorTable = New ColorTable()
        moTokens = New VScodePrint.clsTokenisedLines(moPreferences.WrapWords, moPreferences.TabSize)
        moEncoding = System.Text.Encoding.Default
        ParseRtf(rtf)

        ' The common indent is the smallest LeadingSpaces among lines with content. Example: lines
        ' indented 8, 4 and 12 lose 4 spaces each. Blank lines do not count toward the minimum.
        If moPreferences.RemoveIndentation Then
            nIndent = Integer.MaxValue
            For Each oLine As VScodePrint.clsLine In moTokens.Lines
                If oLine.HasContent AndAlso oLine.LeadingSpaces < nIndent Then nIndent = oLine.LeadingSpaces
            Next
        Else
            nIndent = 0
        End If

        sb = New System.Text.StringBuilder()
        oFileStyle = New VScodePrint.HtmlStyle()
        oFileStyle.AppendFormat(StringTable.GetString2(75165), moPreferences.FontList)
        oFileStyle.AppendFormat(StringTable.GetString2(75200), moPreferences.FontSize)
        If moPreferences.PlainTextStyle IsNot Nothing Then oFileStyle.Append(moPreferences.PlainTextStyle.ToString())
        If moPreferences.FileStyle IsNot Nothing AndAlso moPreferences.FileStyle.Length <> 0 Then oFileStyle.Append(moPreferences.FileStyle)

        oLineStyle = New VScodePrint.HtmlStyle()
        oLineStyle.Append(StringTable.GetString2(75235))
        If moPreferences.LineStyle IsNot Nothing AndAlso moPreferences.LineStyle.Length <> 0 Then oLineStyle.Append(moPreferences.LineStyle)

        ' When styles are not embedded, the named styles are gathered in a registry and turned
        ' into a stylesheet once the body is complete.
        If Not moPreferences.EmbedStyles Then
            oStyles = New StyleRegistry()
            If oFileStyle.Length > 0 Then
                oStyles.RegisterNamedStyle("fcolor", oFileStyle)
            End If
            If oLineStyle.Length > 0 Then oStyles.RegisterNamedStyle(StringTable.GetString2(75265), oLineStyle)
            If moPreferences.NumberLines AndAlso moPreferences.LineNumberStyle IsNot Nothing AndAlso moPreferences.LineNumberStyle.Length > 0 Then
                oStyles.RegisterNamedStyle(StringTable.GetString2(75270), moPreferences.LineNumberStyle)
            End If
        End If

        sb.Append(StringTable.GetString2(75277))
        If oFileStyle.Length > 0 Then
            If moPreferences.EmbedStyles Then
                sb.AppendFormat(StringTable.GetString2(75286), oFileStyle.ToString())
            Else
                sb.Append(StringTable.GetString2(75311))
            End If
        End If
        sb.Append(StringTable.GetString2(110))
        If Not moPreferences.StripLineBreaks Then sb.Append(StringTable.GetString2(10511))

        ' nLine is the position in moTokens, used only to recognise the last line. nLineNumber is
        ' the printed number, starting from NumberLinesFrom.
        nLine = 1
        nLineNumber = moPreferences.NumberLinesFrom
        For Each oLine As VScodePrint.clsLine In moTokens.Lines
            nSkip = nIndent
            ' Only a trailing empty line is dropped; empty lines elsewhere are still emitted.
            ' nLineNumber advances even for a dropped line.
            If oLine.HasContent OrElse nLine <> moTokens.Lines.Count Then
                If moPreferences.WrapWords Then
                    sb.Append(StringTable.GetString2(75334))
                Else
                    sb.Append(StringTable.GetString2(75339))
                End If
                If oLineStyle.Length > 0 Then
                    If moPreferences.EmbedStyles Then
                        sb.AppendFormat(StringTable.GetString2(75286), oLineStyle.ToString())
                    Else
                        sb.Append(StringTable.GetString2(75348))
                    End If
                End If
                sb.Append(StringTable.GetString2(110))

                If moPreferences.NumberLines Then
                    If moPreferences.LineNumberStyle IsNot Nothing AndAlso moPreferences.LineNumberStyle.Length > 0 Then
                        sb.Append(StringTable.GetString2(75371))
                        If moPreferences.EmbedStyles Then
                            sb.AppendFormat(StringTable.GetString2(75286), moPreferences.LineNumberStyle.ToString())
                        Else
                            sb.Append(StringTable.GetString2(75382))
                        End If
                        sb.Append(StringTable.GetString2(110))
                    End If
                    ' The number is left-padded to five characters, so 42 gets three pad
                    ' characters. A string-table replacement is then applied to the result.
                    sb.Append(nLineNumber.ToString(System.Globalization.NumberFormatInfo.InvariantInfo).PadLeft(5).Replace(StringTable.GetString2(465), StringTable.GetString2(75407)))
                    If moPreferences.LineNumberStyle IsNot Nothing Then sb.Append(StringTable.GetString2(75420))
                    sb.Append(StringTable.GetString2(75407))
                End If

                If oLine.HasContent Then
                    bStarted = False
                    ' bStarted tells GetContent whether visible text has already appeared on this
                    ' line. nSkip carries the indent still to be removed across the tokens.
                    For Each oToken As VScodePrint.clsLineToken In oLine.LineTokens
                        If oToken.HasContent OrElse oToken.LeadingSpaces > 0 Then
                            sContent = oToken.GetContent(bStarted, nSkip)
                            ' Example: with a common indent of 4 and a first token with 6 leading
                            ' spaces, GetContent gets 4 and nSkip drops to 0 for the rest of the
                            ' line.
                            nSkip -= oToken.LeadingSpaces
                            If nSkip < 0 Then nSkip = 0
                            If sContent.Length > 0 Then
                                bStarted = True
                                oTokenStyle = New VScodePrint.HtmlStyle()
                                ' A colour index missing from the table adds no colour. A colour
                                ' equal to the plain-text colour is also left out, so only
                                ' differences from PlainTextStyle produce style text.
                                If moColorTable.Contains(oToken.ForegroundColor) Then
                                    sForeColor = moColorTable.GetColor(oToken.ForegroundColor).ToString()
                                    If sForeColor <> moPreferences.PlainTextStyle.ForegroundColor Then
                                        oTokenStyle.AppendFormat(StringTable.GetString2(75435), sForeColor)
                                    End If
                                End If
                                If moColorTable.Contains(oToken.BackgroundColor) Then
                                    sBackColor = moColorTable.GetColor(oToken.BackgroundColor).ToString()
                                    If sBackColor <> moPreferences.PlainTextStyle.BackgroundColor Then
                                        oTokenStyle.AppendFormat(StringTable.GetString2(75458), sBackColor)
                                    End If
                                End If
                                ' Bold is written only when it differs from the plain-text
                                ' setting, either switching it on or switching it off.
                                If oToken.Bold <> moPreferences.PlainTextStyle.Bold Then
                                    If oToken.Bold Then
                                        oTokenStyle.Append(StringTable.GetString2(75491))
                                    Else
                                        oTokenStyle.Append(StringTable.GetString2(75528))
                                    End If
                                End If
                                ' BlockStyle is added to every token with text, so when it is set
                                ' each such token gets its own wrapper.
                                If moPreferences.BlockStyle IsNot Nothing AndAlso moPreferences.BlockStyle.Length > 0 Then oTokenStyle.Append(moPreferences.BlockStyle)

                                If oTokenStyle.Length > 0 Then
                                    sb.Append(StringTable.GetString2(75371))
                                    If moPreferences.EmbedStyles Then
                                        sb.AppendFormat(StringTable.GetString2(75286), oTokenStyle.ToString())
                                    Else
                                        ' The registry returns a name for the token's style, and
                                        ' that name is written in place of the inline style text.
                                        sb.AppendFormat(StringTable.GetString2(75569), oStyles.FindOrRegisterStyle("bgcolor", oTokenStyle))
                                    End If
                                    sb.Append(StringTable.GetString2(110))
                                End If
                                sb.Append(sContent)
                                If oTokenStyle.Length > 0 Then
                                    sb.Append(StringTable.GetString2(75420))
                                End If
                            End If
                        End If
                    Next
                Else
                    ' An empty line still gets a string-table fragment when there is no line
                    ' number to fill it.
                    If Not moPreferences.NumberLines Then sb.Append(StringTable.GetString2(75407))
                End If

                If moPreferences.WrapWords Then
                    sb.Append(StringTable.GetString2(75599))
                Else
                    sb.Append(StringTable.GetString2(75608))
                End If
                If Not moPreferences.StripLineBreaks Then
                    sb.Append(StringTable.GetString2(10511))
                End If
            End If
            nLine += 1
            nLineNumber += 1
        Next

        sb.Append(StringTable.GetString2(75621))
        If Not moPreferences.StripLineBreaks Then
            sb.Append(StringTable.GetString2(10511))
        End If
        If Not moPreferences.EmbedStyles Then
            ' The stylesheet is inserted at the front only after the loop, so it holds every style
            ' registered while the lines were written.
            sb.Insert(0, oStyles.BuildStylesheet(moPreferences.StripLineBreaks))
        End If
        If moPreferences.IncludeRtf Then
            ' Inserted after the stylesheet, so the raw rtf ends up first in the output.
            sb.Insert(0, String.Format(StringTable.GetString2(75634), rtf))
        End If
        Return sb.ToString()
    End Function

    Friend ReadOnly Property SourceText() As String
        Get
            ' Returns an empty string before any successful copy, then applies a string-table
            ' replacement to the stored text.
            If msSourceText Is Nothing Then msSourceText = ""
            Return msSourceText.Replace(StringTable.GetString2(10511), StringTable.GetString2(3822))
        End Get
    End Property

    Friend Function GetColorTable() As ColorTable
        Return moColorTable
    End Function

    ''' <summary>
    ''' Takes a 1-based line number and returns Nothing when it is out of range. Example: with 10
    ''' lines, 0 and 11 both give Nothing.
    ''' </summary>
    Friend Function GetLine(ByVal nLine As Integer) As VScodePrint.clsLine
        Try
            FormatCommand.Logger.BeginAction(StringTable.GetString2(74988), StringTable.GetString2(75661), "")
            If nLine - 1 >= 0 And nLine - 1 < moTokens.Lines.Count Then
                Return CType(moTokens.Lines.Item(nLine - 1), VScodePrint.clsLine)
            End If
            Return Nothing
        Catch ex As Exception
            FormatCommand.LogError(ex, FormatCommand.Logger.ProcedureName)
            Return Nothing
        End Try
    End Function

    ''' <summary>
    ''' Returns the leading spaces of the line's first token. Out-of-range lines and lines with no
    ''' token give 0.
    ''' </summary>
    Friend Function GetLeadingSpaces(ByVal nLine As Integer) As Integer
        Dim oLine As VScodePrint.clsLine
        Dim oToken As VScodePrint.clsLineToken

        Try
            FormatCommand.Logger.BeginAction(StringTable.GetString2(74988), StringTable.GetString2(75676), "")
            If nLine - 1 >= 0 And nLine - 1 < moTokens.Lines.Count Then
                oLine = CType(moTokens.Lines.Item(nLine - 1), VScodePrint.clsLine)
                oToken = GetLineToken(oLine, 0)
                If oToken Is Nothing Then
                    Return 0
                End If
                Return oToken.LeadingSpaces
            End If
            Return 0
        Catch ex As Exception
            FormatCommand.LogError(ex, FormatCommand.Logger.ProcedureName)
            Return 0
        End Try
    End Function

    ''' <summary>
    ''' nIndex is 0-based. A line with neither content nor leading spaces yields Nothing even if it
    ''' holds tokens.
    ''' </summary>
    Friend Function GetLineToken(ByVal oLine As VScodePrint.clsLine, ByVal nIndex As Integer) As VScodePrint.clsLineToken
        Try
            FormatCommand.Logger.BeginAction(StringTable.GetString2(74988), StringTable.GetString2(75725), "")
            If oLine.HasContent OrElse oLine.LeadingSpaces > 0 Then
                If Not (nIndex > oLine.LineTokens.Count - 1) Then
                    Return CType(oLine.LineTokens.Item(nIndex), VScodePrint.clsLineToken)
                End If
                Return Nothing
            End If
            Return Nothing
        Catch ex As Exception
            FormatCommand.LogError(ex, FormatCommand.Logger.ProcedureName)
            Return Nothing
        End Try
    End Function

    ''' <summary>
    ''' Resolves the token's background index through the colour table and substitutes one
    ''' string-table name for another. An index not in the table gives the transparent colour's
    ''' name.
    ''' </summary>
    Friend Function GetBackgroundColorName(ByVal oToken As VScodePrint.clsLineToken) As String
        Dim sColor As String

        Try
            FormatCommand.Logger.BeginAction(StringTable.GetString2(74988), StringTable.GetString2(75750), "")
            If moColorTable.Contains(oToken.BackgroundColor) Then
                sColor = moColorTable.GetColor(oToken.BackgroundColor).ToString()
                If sColor.Equals(StringTable.GetString2(75805)) Then sColor = StringTable.GetString2(75816)
                Return sColor
            End If
            Return System.Drawing.Color.Transparent.Name
        Catch ex As Exception
            FormatCommand.LogError(ex, FormatCommand.Logger.ProcedureName)
            Return System.Drawing.Color.Transparent.Name
        End Try
    End Function

    ''' <summary>
    ''' Text is read as already started, with Column passed as the number of leading characters to
    ''' skip.
    ''' </summary>
    Friend Function GetLineText(ByVal oToken As VScodePrint.clsLineToken) As String
        Try
            FormatCommand.Logger.BeginAction(StringTable.GetString2(74988), StringTable.GetString2(75839), "")
            If oToken.HasContent OrElse oToken.LeadingSpaces > 0 Then
                Return oToken.GetContent(True, Column)
            End If
            Return ""
        Catch ex As Exception
            FormatCommand.LogError(ex, FormatCommand.Logger.ProcedureName)
            Return ""
        End Try
    End Function

    ''' <summary>
    ''' Returns the foreground colour of the first token whose unskipped text begins with sPrefix.
    ''' Tokens without content or leading spaces are passed over.
    ''' </summary>
    Friend Function FindTokenColor(ByVal oLine As VScodePrint.clsLine, ByVal sPrefix As String) As String
        Dim sText As String
        Dim sColor As String

        Try
            FormatCommand.Logger.BeginAction(StringTable.GetString2(74988), StringTable.GetString2(75878), "")
            sColor = System.Drawing.Color.Black.ToString()
            For Each oToken As VScodePrint.clsLineToken In oLine.LineTokens
                If oToken.HasContent OrElse oToken.LeadingSpaces > 0 Then
                    sText = oToken.GetContent(False, 0)
                    If sText.StartsWith(sPrefix) Then
                        sColor = GetForegroundColorName(oToken)
                        Exit For
                    End If
                End If
            Next
            Return sColor
        Catch ex As Exception
            FormatCommand.LogError(ex, FormatCommand.Logger.ProcedureName)
            Return System.Drawing.Color.Black.Name
        End Try
    End Function

    ''' <summary>
    ''' An out-of-range line keeps the default black result without searching.
    ''' </summary>
    Friend Function FindLineColor(ByVal nLine As Integer, ByVal sPrefix As String) As String
        Dim sColor As String
        Dim oLine As VScodePrint.clsLine

        Try
            FormatCommand.Logger.BeginAction(StringTable.GetString2(74988), StringTable.GetString2(75878), "")
            oLine = GetLine(nLine)
            sColor = System.Drawing.Color.Black.ToString()
            If oLine IsNot Nothing Then
                sColor = FindTokenColor(oLine, sPrefix)
            End If
            Return sColor
        Catch ex As Exception
            FormatCommand.LogError(ex, FormatCommand.Logger.ProcedureName)
            Return System.Drawing.Color.Black.Name
        End Try
    End Function

    ''' <summary>
    ''' Falls back to the black colour's name when the foreground index has no table entry.
    ''' </summary>
    Friend Function GetForegroundColorName(ByVal oToken As VScodePrint.clsLineToken) As String
        Try
            FormatCommand.Logger.BeginAction(StringTable.GetString2(74988), StringTable.GetString2(75878), "")
            If moColorTable.Contains(oToken.ForegroundColor) Then
                Return moColorTable.GetColor(oToken.ForegroundColor).ToString()
            End If
            Return System.Drawing.Color.Black.Name
        Catch ex As Exception
            FormatCommand.LogError(ex, FormatCommand.Logger.ProcedureName)
            Return System.Drawing.Color.Black.Name
        End Try
    End Function

    ''' <summary>
    ''' Gathers a token's leading spaces, text, colours and bold state in one call. When the line or
    ''' token is missing it returns False, and the ByRef outputs keep whatever the caller passed in.
    ''' nToken is read but never changed.
    ''' </summary>
    Friend Function TryGetLineInfo(ByVal nLine As Integer, ByRef nToken As Integer, ByRef nLeadingSpaces As Integer, ByRef sText As String, ByRef sForeColor As String, ByRef sBackColor As String, ByRef bBold As Boolean) As Boolean
        Dim oLine As VScodePrint.clsLine
        Dim oToken As VScodePrint.clsLineToken

        Try
            FormatCommand.Logger.BeginAction(StringTable.GetString2(74988), StringTable.GetString2(75933), "")
            oLine = GetLine(nLine)
            If oLine Is Nothing Then
                Return False
            End If
            oToken = GetLineToken(oLine, nToken)
            If oToken Is Nothing Then
                Return False
            End If
            nLeadingSpaces = oToken.LeadingSpaces
            sText = oToken.GetContent(True, Column)
            sBackColor = GetBackgroundColorName(oToken)
            sForeColor = GetForegroundColorName(oToken)
            bBold = oToken.Bold
            Return True
        Catch ex As Exception
            FormatCommand.LogError(ex, FormatCommand.Logger.ProcedureName)
            Return False
        End Try
    End Function

    Friend Function GetLineConnectionType(ByVal nLine As Integer) As STP.LineConnectionType
        Dim nType As STP.LineConnectionType = STP.LineConnectionType.None
        Dim oLine As VScodePrint.clsLine

        Try
            FormatCommand.Logger.BeginAction(StringTable.GetString2(74988), StringTable.GetString2(75966), "")
            ' Walks backward from nLine to the nearest line with content and takes its connection
            ' type. If there is none, the initial None is returned.
            While True
                If nLine - 1 >= 0 And nLine - 1 < moTokens.Lines.Count Then
                    oLine = CType(moTokens.Lines.Item(nLine - 1), VScodePrint.clsLine)
                    If oLine.HasContent Then
                        nType = oLine.LineConnectionType
                        Exit While
                    End If
                    nLine -= 1
                Else
                    Exit While
                End If
            End While
        Catch ex As Exception
            FormatCommand.LogError(ex, FormatCommand.Logger.ProcedureName)
        End Try
        Return nType
    End Function

    ''' <summary>
    ''' Estimates the usual indent step. For each line with content whose last token ends with a
    ''' string-table suffix, it measures how much deeper the next line is indented. It then returns
    ''' the most frequent difference.
    ''' </summary>
    Friend Function FindDominantIndent() As Integer
        Dim nLine As Integer = 1
        ' Slots 0 to 25. Differences are recorded only when the next line's indent is at most 24,
        ' so every difference fits.
        Dim anCounts(25) As Integer
        Dim nMax As Integer = 0
        Dim nIndent As Integer = 0
        Dim oLine As VScodePrint.clsLine
        Dim oToken As VScodePrint.clsLineToken
        Dim nPrevIndent As Integer

        Try
            FormatCommand.Logger.BeginAction(StringTable.GetString2(74988), StringTable.GetString2(76025), "")
            While True
                oLine = GetLine(nLine)
                If oLine Is Nothing Then
                    Exit While
                End If
                If oLine.HasContent Then
                    ' The line has content, so its last token is taken as the one that may end
                    ' with the suffix.
                    oToken = CType(oLine.LineTokens.Item(oLine.LineTokens.Count - 1), VScodePrint.clsLineToken)
                    If oToken.GetContent(False, 0).EndsWith(StringTable.GetString2(413)) Then
                        ' The following line is examined here, and the step at the end of the loop
                        ' then moves past it, so that line is not itself tested as an opener.
                        nLine += 1
                        nPrevIndent = oLine.LeadingSpaces
                        oLine = GetLine(nLine)
                        If oLine Is Nothing Then
                            Exit While
                        End If
                        If oLine.LeadingSpaces <= 24 Then
                            If oLine.LeadingSpaces > nPrevIndent Then anCounts(oLine.LeadingSpaces - nPrevIndent) += 1
                        End If
                    End If
                End If
                nLine += 1
            End While

            ' The strict comparison keeps the smaller step on a tie. Example: counts of 3 at step
            ' 4 and 1 at step 8 give 4. With no qualifying pairs the result is 0.
            For nPos As Integer = 0 To anCounts.Length - 1
                If anCounts(nPos) > nMax Then
                    nMax = anCounts(nPos)
                    nIndent = nPos
                End If
            Next
        Catch ex As Exception
            FormatCommand.LogError(ex, FormatCommand.Logger.ProcedureName)
        End Try
        Return nIndent
    End Function

    ''' <summary>
    ''' Acts only when the item's kind equals a string-table value; any other item returns True
    ''' without parsing. The tab size is chosen by file type and defaults to 2. On success the text
    ''' is parsed and the title recorded.
    ''' </summary>
    Friend Function ConvertProjectItem(ByVal oItem As EnvDTE.ProjectItem, ByRef oProgress As ProgressForm) As Boolean
        Dim nTopLine As Integer
        Dim bWasVisible As Boolean
        Dim bResult As Boolean
        Dim nTabSize As Integer = 2
        Dim oSelection As EnvDTE.TextSelection = Nothing
        Dim sRtf As String = ""
        Dim nAttempts As Integer
        Dim bOpen As Boolean = False
        Dim oWindow As EnvDTE.Window = Nothing
        Dim oDoc As EnvDTE.Document
        Dim sText As String

        bResult = True
        Try
            FormatCommand.Logger.BeginAction(StringTable.GetString2(74988), StringTable.GetString2(70150), "")
            If FormatCommand.GetItemKind(oItem) = StringTable.GetString2(7376) Then
                If FormatCommand.IsBasicFile(oItem) Then
                    nTabSize = FormatCommand.Options.VBTabSize
                ElseIf FormatCommand.IsCSharpFile(oItem) Then
                    nTabSize = FormatCommand.Options.CSharpTabSize
                ElseIf FormatCommand.IsJSharpFile(oItem) Then
                    nTabSize = FormatCommand.Options.JSharpTabSize
                ElseIf FormatCommand.IsHtmlFile(oItem) Then
                    nTabSize = FormatCommand.Options.HtmlTabSize
                ElseIf FormatCommand.IsXmlFile(oItem) Then
                    nTabSize = FormatCommand.Options.XmlTabSize
                ElseIf FormatCommand.IsXamlFile(oItem) Then
                    nTabSize = FormatCommand.Options.XamlTabSize
                ElseIf FormatCommand.IsCssFile(oItem) Then
                    nTabSize = FormatCommand.Options.CssTabSize
                ElseIf FormatCommand.IsCppFile(oItem) Then
                    nTabSize = FormatCommand.Options.CppTabSize
                ElseIf FormatCommand.IsJavaScriptFile(oItem) Then
                    nTabSize = FormatCommand.Options.JSharpTabSize
                End If

                bOpen = FormatCommand.IsDocumentOpen(oItem)
                bWasVisible = False
                nAttempts = 0
                oDoc = Nothing

                ' Each pass reactivates the window, selects everything and copies it. A pass ends
                ' on success, on a missing selection, or on an empty document. The window's
                ' visibility is remembered only for a document that was already open.
                While True
                    If bOpen Then
                        Try
                            ' A failed lookup by name is swallowed, leaving oDoc as it was. The
                            ' selection is then still read through the project item.
                            oDoc = FormatCommand.Dte.Documents.Item(oItem.Name)
                        Catch
                        End Try
                        If oDoc IsNot Nothing Then
                            oWindow = oDoc.ActiveWindow
                            bWasVisible = oWindow.Visible
                            oWindow.Activate()
                        End If
                        FormatCommand.ProcessMessages()
                    Else
                        If oProgress IsNot Nothing Then oProgress.StatusMessage = String.Format(StringTable.GetString2(76079), oItem.Name)
                        oWindow = oItem.Open(StringTable.GetString2(68045))
                        oWindow.Activate()
                        FormatCommand.ProcessMessages()
                        If oProgress IsNot Nothing Then oProgress.StatusMessage = ""
                        FormatCommand.ProcessMessages()
                    End If

                    oSelection = CType(oItem.Document.Selection, EnvDTE.TextSelection)
                    If oSelection Is Nothing Then
                        Exit While
                    End If
                    nTopLine = oSelection.TopPoint.Line
                    oSelection.SelectAll()
                    ' An empty document leaves sRtf as "", so the empty string is parsed below.
                    If oSelection.IsEmpty Then
                        oSelection.StartOfLine(EnvDTE.vsStartOfLineOptions.vsStartOfLineOptionsFirstColumn, False)
                        oSelection.EndOfLine(True)
                        Exit While
                    End If

                    oSelection.Copy()
                    sText = oSelection.Text
                    sRtf = ""
                    If Not VScodePrint.clsClipboard.GetRtf(sRtf) Then FormatCommand.Logger.AppendLog(String.Format(StringTable.GetString2(76142)))
                    oSelection.Cancel()
                    ' nAttempts counts copies that produced no rich text. It is checked before it
                    ' is incremented, and any final count above 10 is reported as failure.
                    If nAttempts > 10 Then
                        Exit While
                    End If
                    nAttempts += 1
                    ' An empty read (no rich text on the clipboard yet) copies again.
                    If sRtf <> "" Then
                        msSourceText = sText
                        Exit While
                    End If
                End While

                If nAttempts > 10 Then
                    bResult = False
                Else
                    moPreferences.TabSize = nTabSize
                    ParseRtfText(sRtf)
                    msDocumentTitle = FormatCommand.GetProjectItemFileName(oItem)
                End If
            End If
        Catch ex As Exception
            FormatCommand.LogError(ex, FormatCommand.Logger.ProcedureName)
            bResult = False
        Finally
            ' Restores the caret to the first visible line that was saved before SelectAll. If no
            ' line was saved (nTopLine is 0), nothing is restored.
            If nTopLine > 0 Then
                If oSelection IsNot Nothing Then oSelection.GotoLine(nTopLine, False)
            End If
            If oWindow IsNot Nothing Then
                ' A window opened here starts with bWasVisible False, so it is hidden and then
                ' closed below without saving. A window that was already open keeps its own
                ' visibility.
                If Not bWasVisible Then oWindow.Visible = False
            End If
            If Not bOpen Then
                If oWindow IsNot Nothing Then oWindow.Close(EnvDTE.vsSaveChanges.vsSaveChangesNo)
            End If
        End Try

        mbSucceeded = bResult
        Return bResult
    End Function

    Friend Sub Reset()
    End Sub

    ''' <summary>
    ''' Resets the brace level, colour table, tokens and encoding, and then parses. Every occurrence
    ''' of one string-table sequence is first replaced by another padded to TabSize characters.
    ''' DominantIndent is computed from the result.
    ''' </summary>
    Friend Sub ParseRtfText(ByVal rtf As String)
        Try
            FormatCommand.Logger.BeginAction(StringTable.GetString2(74988), StringTable.GetString2(70150), "")
            mnBraceLevel = 0
            moColorTable = New ColorTable()
            If moPreferences Is Nothing Then
                moTokens = New VScodePrint.clsTokenisedLines()
            Else
                moTokens = New VScodePrint.clsTokenisedLines(moPreferences.WrapWords, moPreferences.TabSize)
            End If
            moEncoding = System.Text.Encoding.Default
            Me.ParseRtf(rtf.Replace(StringTable.GetString2(10785), StringTable.GetString2(465).PadLeft(moPreferences.TabSize)))
            moTokens.DominantIndent = FindDominantIndent()
        Catch ex As Exception
            FormatCommand.LogError(ex, FormatCommand.Logger.ProcedureName)
        End Try
    End Sub

    ''' <summary>
    ''' Pairs with ParseOpeningBrace: it pops the token state pushed for the group. It consumes
    ''' nothing beyond the brace.
    ''' </summary>
    Protected Overrides Function ParseClosingBrace(ByVal rtf As String, ByVal [next] As Integer) As Integer
        moTokens.PopToken()
        Return 0
    End Function

    ''' <summary>
    ''' Escaped backslashes and braces become ordinary text characters. A hex escape may consume
    ''' several escapes in one call. Other symbols consume nothing.
    ''' </summary>
    Protected Overrides Function ParseControlSymbol(ByVal rtf As String, ByVal [next] As Integer, ByVal controlSymbol As Char) As Integer
        Select Case controlSymbol
            Case "\"c, "{"c, "}"c
                moTokens.AppendEncoded(controlSymbol)
                Return 0

            Case "'"c
                Return ParseHexEncodedChar(rtf, [next])

            ' \* marks a destination group (such as the generator's name) that holds no text of
            ' the document: the group is skipped to its closing brace, as the font table is.
            Case "*"c
                Return SkipGroup(rtf, [next])

            Case Else
                Return 0
        End Select
    End Function

    ''' <summary>
    ''' Each case returns how many characters after the control word it consumed. Only the colortbl
    ''' and fonttbl groups and the u word consume any.
    ''' </summary>
    Protected Overrides Function ParseControlWord(ByVal rtf As String, ByVal [next] As Integer, ByVal controlWord As String, ByVal hasParameter As Boolean, ByVal parameter As Long) As Integer
        Dim c As Char

        Try
            FormatCommand.Logger.BeginAction(StringTable.GetString2(74988), StringTable.GetString2(76171), "")

            Select Case controlWord
                Case "ansicpg"
                    If hasParameter Then
                        ' Pick specified custom encoding
                        moEncoding = System.Text.Encoding.GetEncoding(CInt(parameter))
                    End If
                    Return 0

                Case "fonttbl"
                    Return SkipGroup(rtf, [next])

                Case "colortbl"
                    Return ParseColourTable(rtf, [next])

                Case "par"
                    ' Each par control word starts a new token line, so the line count follows the
                    ' number of paragraph marks.
                    moTokens.NewLine()
                    Return 0

                Case "tab"
                    AppendTab()
                    Return 0

                Case "u"
                    If hasParameter Then
                        ' ChrW accepts RTF's negative values for code points above 32767; for
                        ' example, -1 gives U+FFFF.
                        c = ChrW(CInt(parameter))
                        If c = ControlChars.Tab Then
                            AppendTab()
                        Else : moTokens.AppendEncoded(c)
                        End If
                    End If
                    ' Reports one extra character consumed after the u word.
                    Return 1

                Case "cf"
                    If hasParameter Then
                        ' Only the index is stored. It is resolved against moColorTable later, at
                        ' render or query time.
                        moTokens.ForegroundColor = CInt(parameter)
                    End If
                    Return 0

                Case "cb"
                    If hasParameter Then
                        moTokens.BackgroundColor = CInt(parameter)
                    End If
                    Return 0

                Case "b"
                    ' A bare b or b1 turns bold on, and only b0 turns it off.
                    If hasParameter AndAlso parameter = 0 Then
                        moTokens.Bold = False
                    Else
                        moTokens.Bold = True
                    End If
                    Return 0
            End Select

            Return 0 ' Unknown control word - ignore
        Catch ex As Exception
            FormatCommand.LogError(ex, FormatCommand.Logger.ProcedureName)
            Return 0 ' Unknown control word - ignore
        End Try

    End Function

    Protected Overrides Function ParseLiteralText(ByVal rtf As String, ByVal [next] As Integer, ByVal literalText As Char) As Integer
        ' Plain characters are appended unencoded, like spaces from hex escapes.
        moTokens.AppendUnencoded(literalText)
        Return 0

    End Function
    Protected Overrides Function ParseOpeningBrace(ByVal rtf As String, ByVal [next] As Integer) As Integer
        ' Saves the current token state so formatting changed inside the group is undone when
        ' ParseClosingBrace pops it.
        moTokens.PushToken()
        Return 0
    End Function

    ''' <summary>
    ''' Line numbers are 1-based and out-of-range lines are ignored. GetLineConnectionType reads the
    ''' value back from the nearest line with content.
    ''' </summary>
    Friend Sub SetLineConnectionType(ByVal nLine As Integer, ByVal nType As STP.LineConnectionType)
        Try
            FormatCommand.Logger.BeginAction(StringTable.GetString2(74988), StringTable.GetString2(76268), "")
            If nLine - 1 >= 0 And nLine - 1 < moTokens.Lines.Count Then
                Dim oLine As VScodePrint.clsLine = CType(moTokens.Lines.Item(nLine - 1), VScodePrint.clsLine)
                oLine.LineConnectionType = nType
            End If
        Catch ex As Exception
            FormatCommand.LogError(ex, FormatCommand.Logger.ProcedureName)
        End Try
    End Sub

    ''' <summary>
    ''' Written by ConvertProjectItem with its return value; it can also be set directly.
    ''' </summary>
    Friend Property Succeeded() As Boolean
        Get
            Return mbSucceeded
        End Get
        Set(ByVal Value As Boolean)
            mbSucceeded = Value
        End Set
    End Property

    ''' <summary>
    ''' Set from the project item's file name after a successful conversion.
    ''' </summary>
    Friend Property DocumentTitle() As String
        Get
            Return msDocumentTitle
        End Get
        Set(ByVal Value As String)
            msDocumentTitle = Value
        End Set
    End Property

    ''' <summary>
    ''' Stored and returned only; nothing in this class reads it.
    ''' </summary>
    Public Property OffsetX() As Integer
        Get
            Return mnOffsetX
        End Get
        Set(ByVal Value As Integer)
            mnOffsetX = Value
        End Set
    End Property

    Public Property OffsetY() As Integer
        Get
            Return mnOffsetY
        End Get
        Set(ByVal Value As Integer)
            mnOffsetY = Value
        End Set
    End Property

End Class
End Namespace
