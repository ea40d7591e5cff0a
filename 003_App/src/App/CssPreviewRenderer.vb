' Renders source code into a print preview on top of OutlineRenderer, through two entry points.
' RenderProjectItem has an RTF parser convert a project item, then pulls styled text runs line by
' line and draws each run with a style built from its colors and weight. RenderTokens tokenizes a
' character buffer with the IniScanner created in the constructor and picks a style for each token
' by its kind. Both methods share the mStyle field and the global state on FormatCommand (current
' line, options, cancel flag, logger). cutLine checks a prefixed line for balanced braces and
' extracts the text after the last closing brace.
Option Compare Text

Imports System.Resources
Imports C1.C1Preview
Imports S1 = BelveNex.PrintPreview
Imports VB = Microsoft.VisualBasic
Imports EnvDTE

Namespace App
    Friend Class CssPreviewRenderer
        Inherits OutlineRenderer
        Implements IDisposable

        Private Const conModul As String = "clsRenderCSS"

        Private aUsings As ArrayList = New ArrayList
        Private aEnums As ArrayList = New ArrayList
        Private bUsingAdd As Boolean
        Private bEnumsAdd As Boolean

        ''' <summary>
        ''' The constructor replaces this list with the caller's list, so the renderer and its
        ''' caller work on the same collection.
        ''' </summary>
        Private aMemberEntries As SortedList = New SortedList

        Dim hWorkLines As Integer

        Dim mOutlines As BelveNex.Outlines.Outline
        Dim mStyle As Style

        Private aProgressForm As ProgressForm
        Dim sParameter As String

        Private oIndexBuilder As IndexBuilder = New IndexBuilder
        Private objScanner As IniScanner
        Private aSource As S1.S1RenderSourceCode
        Private aLineOutlines As SortedList
        Private objOwner As FormatCommand.SortOrder
        Private prjSource As FormatCommand.PrintNode
        Private bLocalDisposeFlag As Boolean

        ''' <summary>
        ''' The ByRef arguments are reference types, so only their references are stored and the
        ''' caller keeps sharing them. Each renderer gets its own new scanner, which
        ''' ReleaseResources later drops.
        ''' </summary>
        Friend Sub New(ByVal inProgressForm As ProgressForm, ByRef rpt As S1.S1RenderSourceCode, ByRef inMemberEntries As SortedList, _
          ByRef objIndexBuilder As IndexBuilder, _
          ByRef scolLineOutlines As SortedList _
                )
            MyBase.New(rpt, inProgressForm, scolLineOutlines)

            aProgressForm = inProgressForm
            aSource = rpt
            aMemberEntries = inMemberEntries
            oIndexBuilder = objIndexBuilder
            aLineOutlines = scolLineOutlines
            bEnumsAdd = False
            bUsingAdd = False
            objScanner = New IniScanner
        End Sub

        ''' <summary>
        ''' Returns True only when LineText starts with the prefix and its opening and closing
        ''' braces net to zero. NewLine is then the text after the last closing brace in sCutText,
        ''' the line with four substrings removed. For a 10-character cut text with that brace at
        ''' index 6, NewLine gets indices 7 to 9. At index 9, 10 is not less than 10, so NewLine is
        ''' empty.
        ''' </summary>
        Private Function cutLine(ByVal LineText As String, ByRef NewLine As String) As Boolean

            Dim sCutText As String = LineText.Replace(StringTable.ReadString(465), "").Replace(StringTable.ReadString(3822), "").Replace(StringTable.ReadString(3272), "").Replace(StringTable.ReadString(10511), "")

            Dim cLineText() As Char
            Dim iBraceDepth As Int32 = 0
            cLineText = LineText.ToCharArray()
            Dim i As Int32

            Dim iLastPosRightBrace As Int32
            cutLine = True

            If LineText.StartsWith(StringTable.ReadString(72826)) Then
                For i = 0 To cLineText.Length - 1
                    ' Comparing a Char to a String under Option Compare Text converts the
                    ' character and compares as text, not by binary code.
                    If cLineText(i) = StringTable.ReadString(462) Then
                        iBraceDepth += 1
                    ElseIf cLineText(i) = StringTable.ReadString(33077) Then
                        iBraceDepth -= 1
                    End If
                Next

                ' Only the totals are compared, so a closing brace before its opening one still
                ' counts as balanced.
                If iBraceDepth = 0 Then
                    iLastPosRightBrace = sCutText.LastIndexOf(StringTable.ReadString(33077))
                    ' Index 0 and -1 (no closing brace) both fall through, which leaves NewLine
                    ' unchanged while the function still returns True.
                    If iLastPosRightBrace > 0 Then
                        If iLastPosRightBrace + 1 < sCutText.Length Then
                            NewLine = sCutText.Substring(iLastPosRightBrace + 1)
                        Else
                            NewLine = ""
                        End If
                    End If
                Else
                    cutLine = False
                End If
            Else
                cutLine = False
            End If
        End Function

        ''' <summary>
        ''' Renders lines firstLine through lastLine inclusive, one styled run at a time. Each
        ''' line gets a line number before it and a header line after it. Nothing is rendered when
        ''' ConvertProjectItem returns False.
        ''' </summary>
        Friend Sub RenderProjectItem(ByRef ProjectItem As EnvDTE.ProjectItem, ByVal FinalEditWork As Boolean, ByVal objRtfParser As CodeWindowRtfParser, ByVal firstLine As Int32, ByVal lastLine As Int32)
            Dim bReadBold As Boolean
            Dim sReadBackColor, sReadText As String
            Dim iLine As Int32
            Dim sReadForeColor As String
            Dim iLevel As Int32
            Dim iCount As Int32 = 0
            sReadForeColor = ""
            sReadBackColor = ""
            iLevel = 0

            Dim aRObject As C1.C1Preview.RenderObject = Nothing

            ' Set only here; the progress update after each line reports whatever value it holds
            ' at that point.
            FormatCommand.CurrentLineNumber = firstLine
            sReadText = ""

            ' The bar first spans the parser's whole line count during conversion, then restarts
            ' over the requested range once conversion succeeds.
            aProgressForm.StartProgress(FormatCommand.BorderSide.Primary, objRtfParser.LineCount, ProjectItem.Name)

            Dim fontItem As S1.clsFontItem
            Dim oProgress As ProgressForm = Nothing
            If objRtfParser.ConvertProjectItem(ProjectItem, oProgress) Then

                ' One font item is reused for every run. Its colors and bold flag are overwritten
                ' before each style lookup.
                fontItem = FormatCommand.Options.Fonts.CurrentFontItems.Font(S1.enFonts.RepToolMailSignature)
                aProgressForm.StartProgress(FormatCommand.BorderSide.Primary, lastLine - firstLine, ProjectItem.Name)

                For iLine = firstLine To lastLine
                    ' TryGetLineInfo reads its line from CurrentSourceLine, so CurrentSourceLine
                    ' must be set before the inner loop.
                    FormatCommand.CurrentSourceLine = iLine
                    ' iCount indexes the runs within the current line and restarts for each line.
                    ' The inner loop ends at the first index TryGetLineInfo rejects.
                    iCount = 0
                    RenderLineNumber(True)
                    aProgressForm.UpdateProgress(FormatCommand.BorderSide.Secondary, 0, String.Format(StringTable.ReadString(10514), iLine, lastLine))

                    Do While objRtfParser.TryGetLineInfo(FormatCommand.CurrentSourceLine, iCount, iLevel, sReadText, sReadForeColor, sReadBackColor, bReadBold)
                        With fontItem
                            .Foreground = sReadForeColor
                            .Background = sReadBackColor
                            .Bold = bReadBold
                        End With

                        mStyle = GetStyle4(fontItem, FormatCommand.Options.Fonts.ColorMode)
                        ' When no style matches the run's colors, the plain code-variable style is
                        ' used instead.
                        If mStyle Is Nothing Then mStyle = GetStyle3(S1.enFonts.CodeVars)
                        aRObject = RenderText(sReadText, mStyle)
                        iCount += 1
                    Loop

                    WriteHeaderLine(True)
                    aProgressForm.UpdateProgress(FormatCommand.BorderSide.Primary, FormatCommand.CurrentLineNumber, "")
                    ' Cancel is checked only after a line is finished, so a line already started
                    ' is always drawn in full.
                    If FormatCommand.CancelRequested Then Exit For
                Next
                ' objRtfParser is passed ByVal, so this clears only the local reference, not the
                ' caller's.
                objRtfParser = Nothing

            End If
        End Sub


        ''' <summary>
        ''' Tokenizes chars from StartIndex into tokens and renders each token in a style
        ''' chosen by its kind. Errors are logged, not rethrown.
        ''' </summary>
        Friend Sub RenderTokens(ByRef chars() As Char, ByRef StartIndex As Int32, ByRef tokens As List(Of IniScanner.Token), ByVal FinalEditWork As Boolean)
            ' Never reassigned, so any error is logged with empty context text.
            Dim sText As String = ""

            Dim newRenderObject As C1.C1Preview.RenderObject
            Dim token As IniScanner.Token
            Dim iResultItemIndex As Int32
            Dim ex As System.Exception

            Try
                FormatCommand.Logger.BeginAction(StringTable.ReadString(72863), StringTable.ReadString(3836), "")

                newRenderObject = Nothing
                objScanner.Tokenize(chars, StartIndex, tokens)

                ProcessMessages()

                ' A cancel request handled by ProcessMessages stops rendering before any token is
                ' drawn, and the tokens list is left filled.
                If FormatCommand.CancelRequested Then Exit Sub

                ' Every row drawn from these tokens uses solid connector lines.
                aSource.CurrentLineConnectionType = S1.BasPrintPreviewMain.LineConnectionType.Solid

                iResultItemIndex = -1

                ' Cases that draw nothing leave mStyle as it is, so it may still hold the style of
                ' an earlier token.
                mStyle = GetStyle3(S1.enFonts.CodeVars)

                For iResultItemIndex = 0 To tokens.Count - 1
                    token = tokens.Item(iResultItemIndex)
                    Select Case token.Kind
                        Case IniScanner.TokenKind.Comment
                            ' A comment token draws no text. It only closes the row with a line
                            ' number and a header line.
                            RenderLineNumber(False)
                            WriteHeaderLine(True)

                        Case IniScanner.TokenKind.CodeHide
                            ' Tokens after this one are not drawn, but the list is still cleared.
                            WriteHeaderLine(False)
                            Exit For

                        Case IniScanner.TokenKind.WhiteSpaceLine
                            mStyle = GetStyle3(S1.enFonts.CodeEmptyLine)
                            newRenderObject = RenderText(token.Text, mStyle)

                        Case IniScanner.TokenKind.Usings
                            mStyle = GetStyle3(S1.enFonts.CodeUsings)
                            newRenderObject = RenderText(token.Text, mStyle)

                        Case IniScanner.TokenKind.Enums
                            mStyle = GetStyle3(S1.enFonts.CodeEnums)
                            newRenderObject = RenderText(token.Text, mStyle)

                        Case IniScanner.TokenKind.Class
                            ' Class tokens are drawn only on the final edit pass. Otherwise they
                            ' are skipped without output.
                            If FinalEditWork Then
                                mStyle = GetStyle3(S1.enFonts.CodeClass)
                                newRenderObject = RenderText(token.Text, mStyle)
                            End If

                        Case IniScanner.TokenKind.BracketOpen
                            mStyle = GetStyle3(S1.enFonts.CodeVars)
                            newRenderObject = RenderText(token.Text, mStyle)

                        ' Any kind not listed, including ones added to the scanner later, falls
                        ' back to the RenderOwn style.
                        Case Else
                            mStyle = GetStyle3(S1.enFonts.RenderOwn)
                            newRenderObject = RenderText(token.Text, mStyle)

                    End Select
                Next
                ' Reached only when no exception occurs, so a failed pass leaves its tokens in the
                ' list.
                tokens.Clear()
            Catch ex
                FormatCommand.LogError(ex, sText)
            End Try
        End Sub

        ''' <summary>
        ''' Only the scanner is released, and only on the first call with disposing True. The flag
        ''' is set on every call, so any later call changes nothing.
        ''' </summary>
        Protected Overridable Sub ReleaseResources(ByVal disposing As Boolean)
            If Not bLocalDisposeFlag Then
                If disposing Then
                    objScanner = Nothing
                End If

            End If

            bLocalDisposeFlag = True

        End Sub

        ''' <summary>
        ''' Runs the managed cleanup, then tells the runtime not to run a finalizer for this object.
        ''' </summary>
        Friend Sub Dispose() Implements IDisposable.Dispose
            ReleaseResources(True)
            GC.SuppressFinalize(Me)
        End Sub
    End Class
End Namespace
