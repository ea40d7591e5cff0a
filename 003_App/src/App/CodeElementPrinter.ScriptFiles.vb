' Renders one project item's source file into a print preview, one line at a time. The method
' resolves the item's project and sets shared FormatCommand state such as output mode, nesting
' level and export options. It then reads and normalizes the file, applies the header, footer and
' font, and passes each line to _sourceCodeRenderer.EmitLine while updating the progress bars.
' Lines longer than 10000 characters are split and emitted in pieces. If the file is missing, two
' notice render objects are added in place of the code.
Namespace App
Partial Friend Class CodeElementPrinter

#Region "VB 파일 출력"

    ''' <summary>
    ''' A Nothing item only writes a log entry. An item with no containing project only shows a
    ''' warning. Neither case renders anything.
    ''' </summary>
    Friend Sub PrintScriptFile(ByVal itm As EnvDTE.ProjectItem)
        Dim strProc As String = ""
        Try

            FormatCommand.Logger.BeginAction(StringTable.ReadString(1242), StringTable.ReadString(12728), "")

            Dim bChecked As Boolean, oDefaults As Defaults, strFileName As String = "", strAllText As String = ""
            Dim list As ArrayList = New ArrayList, n As Integer
            Dim sr As System.IO.StreamReader
            Dim strPrompt As String = ""

            FormatCommand.Logger.BeginAction(StringTable.ReadString(1242), StringTable.ReadString(12728), "")

            FormatCommand.OutputMode = FormatCommand.BorderStyle2.Program
            FormatCommand.LanguageMode = 1

            Logger.UpdateProgress(FormatCommand.BorderSide.Status, FormatCommand.ProgressCounter, "")
            FormatCommand.ProgressCounter += 1

            _renderSource.ProcessingMarkupLanguage = False

            ' Even on this path the Finally block still resets the logger.
            If (itm Is Nothing) Then
                FormatCommand.Logger.AppendLog(StringTable.ReadString(12777))
            Else

                Dim strType As String = "", BLANK As Boolean = True


                FormatCommand.ActiveProjectItem = itm
                ' The project is resolved from ActiveProjectItem, so ActiveProjectItem must be
                ' assigned first.
                FormatCommand.CurrentProject = FormatCommand.GetContainingProject(FormatCommand.ActiveProjectItem)

                If (FormatCommand.CurrentProject Is Nothing) Then
                    ' The warning message is filled with three values: the item's name, the
                    ' display name for its kind, and its language.
                    FormatCommand.ShowMessage(String.Format(FormatCommand.Messages.ResolveText(StringTable.ReadString(5098)), FormatCommand.ActiveProjectItem.Name, FormatCommand.GetLanguageDisplayName(FormatCommand.ActiveProjectItem.Kind).ToString, FormatCommand.GetItemLanguage(FormatCommand.ActiveProjectItem)), MsgBoxStyle.Exclamation)
                Else

                    FormatCommand.ActiveSolution = FormatCommand.CurrentProject.DTE.Solution

                    FormatCommand.OutputMode = FormatCommand.BorderStyle2.Program
                    FormatCommand.ClassVariables = False
                    FormatCommand.NestingLevel = 0
                    FormatCommand.IsAddInLoaded = True
                    FormatCommand.ExportOptions = Defaults.MarkupKind.Opening
                    FormatCommand.ViewOptions = FormatCommand.ImageSizeMode.Code

                    bChecked = False
                    ' The resolved path is also kept in LastMessage before the existence check.
                    strFileName = FormatCommand.GetProjectItemFileName(itm)
                    FormatCommand.LastMessage = strFileName

                    ' A path that does not exist skips all line rendering and goes to the notice
                    ' branch below.
                    If System.IO.File.Exists(strFileName) Then

                        sr = System.IO.File.OpenText(strFileName)
                        strAllText = sr.ReadToEnd()
                        sr.Close()

                        ' Two different strings are mapped to the same replacement before tabs are
                        ' expanded, starting at column 0.
                        strAllText = FormatCommand.ExpandTabs(strAllText.Replace(StringTable.ReadString(3822), StringTable.ReadString(3272)).Replace(StringTable.ReadString(10511), StringTable.ReadString(3272)), 0, Defaults.MarkupKind.Opening)

                        strType = ""

                        Logger.Show()
                        Logger.BringToFront()
                        Logger.StartProgress(FormatCommand.BorderSide.Main, FormatCommand.MainProgressMax, Title)

                        With FormatCommand.GridLineStyle.Source
                            _renderSource.IndentSize = FormatCommand.Options.INDENT_SIZE

                            ' The header and footer are applied before any line is emitted. The
                            ' footer is passed as the first argument.
                            Call ApplyHeaderFooter(FormatCommand.BuildFooter(), FormatCommand.BuildHeader(), 0, False, False)
                            LoadFontStyle(CType(1, BelveNex.PrintPreview.enFonts))

                        End With

                        Dim nLine As Integer = 0
                        Dim strValue As String = ""
                        ' Each element of the split becomes one source line. Its index n is later
                        ' shown as line n + 1.
                        Dim aryCode = strAllText.Split(vbCrLf)

                        Dim bIsComment As Boolean = False
                        Dim bStart As Boolean = False

                        ' The menu setting is read once here and passed unchanged to every
                        ' EmitLine call.
                        Dim bMenu As Boolean = FormatCommand.Options.CollapseSettings.CodeMenuNo

                        Logger.ProjectItemText = itm.Name
                        Logger.MemberText = ""
                        Logger.StartProgress(FormatCommand.BorderSide.Output, aryCode.Length, itm.Name)

                        ' This is decided once per item. An over-long line sets it to False, and
                        ' it stays False for every later line of the file.
                        FormatCommand.PrintCurrentItem = FormatCommand.ShouldPrintItem(itm, _rtfParser, Logger)

                        For n = 0 To aryCode.Length - 1

                            FormatCommand.CurrentSourceLine = n + 1
                            FormatCommand.CurrentLineNumber = FormatCommand.CurrentSourceLine

                            If (aryCode(n).Length > 10000) Then
                                FormatCommand.PrintCurrentItem = False
                                Dim strFunction As String = aryCode(n)
                                ' Three replacements run before the line is split again, so one
                                ' long line can become several sub-lines. All of them share the
                                ' same CurrentSourceLine.
                                strFunction = strFunction.Replace(StringTable.ReadString(12872), StringTable.ReadString(12875)).Replace(StringTable.ReadString(413), StringTable.ReadString(12880)).Replace(StringTable.ReadString(416), StringTable.ReadString(12885))

                                Dim arySubLine() As String = strFunction.Split(vbCrLf)
                                ' The OutInnerText setting is saved here and then set to False
                                ' after the first sub-line. Only the first piece is emitted with
                                ' the original setting. The value is restored after the loop, and
                                ' this also happens after a cancel, because Exit For lands before
                                ' the restore.
                                Dim bPrint As Boolean = FormatCommand.Options.LineNumbering.OutInnerText
                                For y As Integer = 0 To arySubLine.Length - 1
                                    FormatCommand.ProcessMessages()
                                    _sourceCodeRenderer.EmitLine(Defaults.MarkupKind.Opening, FormatCommand.CurrentSourceLine, arySubLine(y) & StringTable.ReadString(3272), EnvDTE.vsCMElement.vsCMElementOther, "", bIsComment, bStart, False, False, FormatCommand.PrintCurrentItem, _sortOrder, bMenu, _rtfParser)

                                    ' Progress is reported at y = 0, 10, 20 and so on. The message
                                    ' shows the long line's length, the current sub-line index and
                                    ' the number of sub-lines.
                                    If (y Mod 10 = 0) Then
                                        Logger.UpdateProgress(FormatCommand.BorderSide.CurrentFunction, 0, String.Format(FormatCommand.Messages.ResolveText(StringTable.ReadString(12890)), strFunction.Length, y, arySubLine.Length))
                                    End If

                                    FormatCommand.Options.LineNumbering.OutInnerText = False

                                    ' A cancel leaves only the sub-line loop here. The outer check
                                    ' below then ends the method.
                                    If (FormatCommand.CancelRequested) Then
                                        Exit For
                                    End If


                                Next

                                FormatCommand.Options.LineNumbering.OutInnerText = bPrint
                            Else
                                ' Normal lines get the same suffix that the split sub-lines
                                ' receive.
                                _sourceCodeRenderer.EmitLine(Defaults.MarkupKind.Opening, FormatCommand.CurrentSourceLine, aryCode(n) & StringTable.ReadString(3272), EnvDTE.vsCMElement.vsCMElementOther, "", bIsComment, bStart, False, False, FormatCommand.PrintCurrentItem, _sortOrder, bMenu, _rtfParser)

                                ' Both bars are updated every tenth line, at n = 0, 10, 20 and so
                                ' on. The output bar is set to n.
                                If (n Mod 10 = 0) Then
                                    Logger.UpdateProgress(FormatCommand.BorderSide.CurrentFunction, 0, String.Format(FormatCommand.Messages.ResolveText(StringTable.ReadString(8455)), n, aryCode.Length))
                                    Logger.UpdateProgress(FormatCommand.BorderSide.Output, n, "")
                                End If
                            End If

                            ' On CancelRequested the method returns at once, so
                            ' ShowProgressBars is skipped, but Finally still calls ExitScope.
                            If (FormatCommand.CancelRequested) Then
                                Exit Sub
                            End If


                        Next

                        ' This is reached only when every line was emitted without a cancel.
                        Logger.ShowProgressBars(FormatCommand.BorderSide.Output)

                        strType = ""

                    Else

                        LoadFontStyle(CType(1, BelveNex.PrintPreview.enFonts))

                        Dim ro As C1.C1Preview.RenderObject

                        ' Two render objects are created, each followed by UpdateClosedOutline.
                        ' The first holds a resolved message, and the second is formatted with the
                        ' file name.
                        ro = CreateRenderObject(FormatCommand.Messages.ResolveText(StringTable.ReadString(12712)), _previewStyle)

                        UpdateClosedOutline()

                        CreateRenderObject(String.Format(StringTable.ReadString(12721), strFileName), _previewStyle)

                        UpdateClosedOutline()

                    End If
                End If
            End If

            oDefaults = Nothing

        Catch ex As Exception
            ' Exceptions are logged and not rethrown, so callers always see a normal return.
            FormatCommand.LogError(ex, strProc)

        Finally
            ' The logger is reset on every exit path, including the early Exit Sub on cancel and
            ' the Nothing item case.
            FormatCommand.Logger.Reset()
        End Try
    End Sub



#End Region ' VB 파일 출력


End Class
End Namespace
