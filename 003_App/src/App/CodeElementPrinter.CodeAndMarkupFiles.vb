' Renders the text of a selected Visual Studio project item into the print preview. PrintCodeFile
' reads the file, splits it into lines and passes each line to _previewRenderer.EmitLine.
' PrintMarkupFile either hands a printable item to _cssRenderer.RenderProjectItem or reads the
' file and feeds its characters to _cssRenderer.RenderTokens until the end of the text. Before
' rendering, both methods set shared FormatCommand state: the active item, project and solution,
' the print counters and the export mode. They report progress through Logger and stop when
' CancelRequested is set. Option Compare Text makes Visual Basic string comparisons in this file,
' such as = and Like, ignore case.
Option Compare Text

Imports System.IO
Imports EnvDTE
Imports BelveNex.PrintPreview

Namespace App
Partial Class CodeElementPrinter
    Implements IDisposable



#Region "复杂对象声明部分"


#End Region

#Region "代码着色"

    ''' <summary>
    ''' 代码着色
    ''' </summary>
    ''' <param name="SelectedProjectItem"></param>
    ''' <remarks></remarks>
    Friend Sub PrintCodeFile(ByVal SelectedProjectItem As EnvDTE.ProjectItem)

        ' Passed to LogError as the method label when an exception is caught.
        Dim METHOD_NAME As String = ""

        ' An exception anywhere below is logged rather than thrown to the caller. Finally resets
        ' the logger on every exit, including the early Return on cancel.
        Try
            Dim isCompleted As Boolean
            Dim projectDefaults As Defaults
            Dim result As String

            FormatCommand.Logger.BeginAction(StringTable.ReadString(1242), StringTable.ReadString(12728), "")

            Dim CodeFilePath As String = ""
            Dim CodeText As String = "" '原始代码
            Dim projItemsMembers As New ArrayList()
            Dim s1RenderSource As String = ""

            FormatCommand.Logger.BeginAction(StringTable.ReadString(1242), StringTable.ReadString(12728), "")

            ' Output mode and memory stage are set before the progress update that reads the
            ' memory counter.
            FormatCommand.OutputMode = FormatCommand.BorderStyle2.Standard
            FormatCommand.AutoFreeMemoryStage = 1

            ' The count is reported before it is incremented, so each call reports the value that
            ' the previous call left.
            Logger.UpdateProgress(FormatCommand.BorderSide.AutoFreeMemory, FormatCommand.AutoFreeMemoryCount, "")
            FormatCommand.AutoFreeMemoryCount = FormatCommand.AutoFreeMemoryCount + 1

            ' _renderSource is a shared field, so its mode is set before any rendering;
            ' PrintMarkupFile sets it to True.
            _renderSource.ProcessingMarkupLanguage = False

            ' With no item, only a log line is written and nothing is rendered.
            If SelectedProjectItem Is Nothing Then
                FormatCommand.Logger.AppendLog(StringTable.ReadString(12777))
            Else
                result = ""
                Dim hasProcessedSuccess As Boolean = True

                '遍历项目结构 加载窗体 类 模块 的结构 
                FormatCommand.ActiveProjectItem = SelectedProjectItem
                ' If no containing project is found, a warning naming the item and its language is
                ' shown and nothing is printed.
                FormatCommand.CurrentProject = FormatCommand.GetContainingProject(FormatCommand.ActiveProjectItem)
                If FormatCommand.CurrentProject Is Nothing Then
                    Dim answer As MsgBoxResult = FormatCommand.ShowMessage(String.Format(FormatCommand.Messages.ResolveText(StringTable.ReadString(5098)), FormatCommand.ActiveProjectItem.Name, FormatCommand.GetLanguageDisplayName(FormatCommand.ActiveProjectItem.Kind).ToString(), FormatCommand.GetItemLanguage(FormatCommand.ActiveProjectItem)), MsgBoxStyle.Exclamation)
                Else

                    ' The solution is taken from the project's own DTE rather than from a separate
                    ' reference.
                    FormatCommand.ActiveSolution = FormatCommand.CurrentProject.DTE.Solution

                    ' Per-run print state is reset here, before any line is emitted, so counters
                    ' and the abort flag from an earlier run do not carry over.
                    FormatCommand.OutputMode = FormatCommand.BorderStyle2.Standard
                    FormatCommand.PrintAborted = False
                    FormatCommand.PrintedItemCount = 0
                    FormatCommand.IsAddInLoaded = True
                    FormatCommand.ExportOptions = Defaults.MarkupKind.Opening
                    FormatCommand.ViewOptions = FormatCommand.ImageSizeMode.Normal
                    isCompleted = False

                    ' LastMessage keeps the resolved path, including when the file turns out to be
                    ' missing.
                    CodeFilePath = FormatCommand.GetProjectItemFileName(SelectedProjectItem)
                    FormatCommand.LastMessage = CodeFilePath
                    If FormatCommand.FileExists(CodeFilePath) Then
                        ' The whole file is read into memory at once.
                        Dim reader As StreamReader = File.OpenText(CodeFilePath)
                        CodeText = reader.ReadToEnd
                        reader.Close()

                        ' The replacement runs before ExpandTabs, so tab expansion in Code mode
                        ' sees the normalized text.
                        CodeText = FormatCommand.ExpandTabs(CodeText.Replace(StringTable.ReadString(3822), StringTable.ReadString(3272)), 0, Defaults.MarkupKind.Code)

                        result = ""
                        Logger.Show()
                        Logger.BringToFront()

                        Dim codeStyleIndex As FormatCommand.GridLineStyle = FormatCommand.GridLineStyle.Plain

                        Dim mLen As Integer = CodeText.Length

                        Logger.StartProgress(FormatCommand.BorderSide.Overall, FormatCommand.TotalItemCount, Title)

                        ' Code uses the block indent size; markup uses MarkupIndentSize instead.
                        _renderSource.IndentSize = FormatCommand.Options.BlockIndentSize

                        ' Header and footer are applied before any content is emitted.
                        Call ApplyHeaderFooter(FormatCommand.BuildFooter(), FormatCommand.BuildHeader(), 0, False, False)

                        Call LoadFontStyle(CType(1, enFonts))
                        Dim srcLineIndex As Integer = 0
                        Dim cachedResultLine As String = ""

                        ' Splitting on vbCr alone gives N+1 entries for N carriage returns. For
                        ' example, "a" & vbCr & "b" & vbCr gives "a", "b" and an empty last entry,
                        ' and that empty entry is still emitted as a line.
                        Dim sourceLines As String() = CodeText.Split(vbCr)
                        ' Both flags live outside the loop and are passed on every EmitLine call,
                        ' so comment and code state can carry from one line to the next.
                        Dim isReadingCodeOneLineComment As Boolean = False
                        Dim isReadingCode As Boolean = False
                        ' The collapse setting is read once and used for the whole file.
                        Dim collapseRegions As Boolean = FormatCommand.Options.CollapseSettings.Enabled

                        Logger.ProjectItemText = SelectedProjectItem.Name
                        Logger.MemberText = ""

                        ' Both bars are sized by the number of lines, matching the loop index used
                        ' in the updates below.
                        Call Logger.StartProgress(FormatCommand.BorderSide.RenderSourceCodeInfo, sourceLines.Length, SelectedProjectItem.Name)
                        Call Logger.StartProgress(FormatCommand.BorderSide.RenderCode, sourceLines.Length, SelectedProjectItem.Name)

                        ' The result is stored in shared state. Unlike PrintMarkupFile, this path
                        ' renders the file text whatever the result is.
                        FormatCommand.ItemPrintable = FormatCommand.ShouldPrintItem(SelectedProjectItem, _rtfParser, Logger)

                        For i As Integer = 0 To sourceLines.Length - 1
                            FormatCommand.CurrentSourceLine = i + 1
                            FormatCommand.CurrentLineNumber = FormatCommand.CurrentSourceLine
                            ' Each line is emitted as Code with element kind Other, and the same
                            ' string-table text is appended to every line.
                            _previewRenderer.EmitLine(Defaults.MarkupKind.Code, FormatCommand.CurrentSourceLine, sourceLines(i) & StringTable.ReadString(3272), _
                                    vsCMElement.vsCMElementOther, "", isReadingCodeOneLineComment, isReadingCode, False, False, True, _sortOrder, collapseRegions, _rtfParser)

                            ' Progress is updated only on every tenth line. For 25 lines, updates
                            ' happen at 0, 10 and 20, so the bar does not reach the end inside the
                            ' loop.
                            If i Mod 10 = 0 Then
                                Logger.UpdateProgress(FormatCommand.BorderSide.RenderCode, 0, String.Format(FormatCommand.Messages.ResolveText(StringTable.ReadString(8455)), i, sourceLines.Length))
                                Logger.UpdateProgress(FormatCommand.BorderSide.RenderSourceCodeInfo, i, "")
                            End If

                            ' Cancelling leaves the lines already emitted in the preview. Finally
                            ' still resets the logger.
                            If FormatCommand.CancelRequested Then Return

                        Next

                        Call Logger.ShowProgressBars(FormatCommand.BorderSide.RenderSourceCodeInfo)
                        result = ""
                    Else

                        ' A missing file produces a title object and a second object with the path
                        ' formatted in, and each is followed by an outline update.
                        Call LoadFontStyle(CType(1, enFonts))
                        CreateRenderObject(FormatCommand.Messages.ResolveText(StringTable.ReadString(12712)), _previewStyle)
                        UpdateClosedOutline()
                        Dim renderObj As C1.C1Preview.RenderObject = CreateRenderObject(String.Format(StringTable.ReadString(12721), CodeFilePath), _previewStyle)
                        UpdateClosedOutline()

                    End If
                End If
            End If

            ' Cleared before leaving the Try; nothing else in this method reads it.
            projectDefaults = Nothing

        Catch ex As Exception
            ' The exception is not rethrown, so the caller sees an ordinary return.
            FormatCommand.LogError(ex, METHOD_NAME)
        Finally
            ' Runs after success, after an exception and after a cancel Return alike.
            FormatCommand.Logger.Reset()
        End Try


    End Sub

#End Region


#Region "标记语言着色"

    ''' <summary>
    ''' 标记语言着色
    ''' </summary>
    ''' <param name="SelectedProjectItem"></param>
    ''' <remarks></remarks>
    Friend Sub PrintMarkupFile(ByVal SelectedProjectItem As EnvDTE.ProjectItem)


        ' Prints a markup file, either through _cssRenderer for printable items or token by
        ' token from the file text. Missing items, projects and files are handled as in
        ' PrintCodeFile.
        Dim METHOD_NAME As String = ""

        Try
            Dim isCompleted As Boolean
            Dim projectDefaults As Defaults
            Dim result As String

            FormatCommand.Logger.BeginAction(StringTable.ReadString(1242), StringTable.ReadString(12822), "")

            Dim CodeFilePath As String = ""
            Dim CodeText As String = "" '原始代码
            Dim projItemsMembers As New ArrayList()
            Dim s1RenderSource As String = ""

            FormatCommand.Logger.BeginAction(StringTable.ReadString(1242), StringTable.ReadString(12822), "")

            FormatCommand.OutputMode = FormatCommand.BorderStyle2.Standard
            FormatCommand.AutoFreeMemoryStage = 1

            Logger.UpdateProgress(FormatCommand.BorderSide.AutoFreeMemory, FormatCommand.AutoFreeMemoryCount, "")
            FormatCommand.AutoFreeMemoryCount = FormatCommand.AutoFreeMemoryCount + 1

            ' Switches the shared _renderSource into markup mode before anything is rendered.
            _renderSource.ProcessingMarkupLanguage = True

            If SelectedProjectItem Is Nothing Then
                FormatCommand.Logger.AppendLog(StringTable.ReadString(12777))
            Else
                result = ""
                Dim hasProcessedSuccess As Boolean = True

                '遍历项目结构 加载窗体 类 模块 的结构 
                FormatCommand.ActiveProjectItem = SelectedProjectItem
                FormatCommand.CurrentProject = FormatCommand.GetContainingProject(FormatCommand.ActiveProjectItem)
                If FormatCommand.CurrentProject Is Nothing Then
                    Dim answer As MsgBoxResult = FormatCommand.ShowMessage(String.Format(FormatCommand.Messages.ResolveText(StringTable.ReadString(5098)), FormatCommand.ActiveProjectItem.Name, FormatCommand.GetLanguageDisplayName(FormatCommand.ActiveProjectItem.Kind).ToString(), FormatCommand.GetItemLanguage(FormatCommand.ActiveProjectItem)), MsgBoxStyle.Exclamation)
                Else

                    FormatCommand.ActiveSolution = FormatCommand.CurrentProject.DTE.Solution

                    FormatCommand.OutputMode = FormatCommand.BorderStyle2.Standard
                    FormatCommand.PrintAborted = False
                    FormatCommand.PrintedItemCount = 0
                    FormatCommand.IsAddInLoaded = True
                    ' Markup export mode here, where PrintCodeFile uses Opening.
                    FormatCommand.ExportOptions = Defaults.MarkupKind.Markup
                    FormatCommand.ViewOptions = FormatCommand.ImageSizeMode.Normal
                    isCompleted = False

                    ' The same printability check as in PrintCodeFile, but here it chooses the
                    ' rendering path.
                    FormatCommand.ItemPrintable = FormatCommand.ShouldPrintItem(SelectedProjectItem, _rtfParser, Logger)
                    If FormatCommand.ItemPrintable Then
                        _cssRenderer.RenderProjectItem(SelectedProjectItem, FormatCommand.Options.CollapseSettings.Enabled, _rtfParser, 1, _rtfParser.LineCount)
                    Else
                        CodeFilePath = FormatCommand.GetProjectItemFileName(SelectedProjectItem)
                        FormatCommand.LastMessage = CodeFilePath
                        ' This path checks with File.Exists, where PrintCodeFile uses
                        ' FormatCommand.FileExists.
                        If File.Exists(CodeFilePath) Then
                            Dim reader As StreamReader = File.OpenText(CodeFilePath)
                            CodeText = reader.ReadToEnd
                            reader.Close()

                            ' The second Replace runs after ExpandTabs, so it also covers text that
                            ' ExpandTabs produced.
                            CodeText = FormatCommand.ExpandTabs(CodeText.Replace(StringTable.ReadString(3822), StringTable.ReadString(3272)), 0, Defaults.MarkupKind.Text2).Replace(StringTable.ReadString(10511), StringTable.ReadString(3272))

                            result = ""
                            Logger.Show()
                            Logger.BringToFront()

                            Logger.StartProgress(FormatCommand.BorderSide.Overall, FormatCommand.TotalItemCount, Title)

                            Dim codeStyleIndex As FormatCommand.GridLineStyle = FormatCommand.GridLineStyle.Plain

                            Dim mLen As Integer = CodeText.Length

                            ' Markup indentation comes from MarkupIndentSize rather than
                            ' BlockIndentSize.
                            _renderSource.IndentSize = FormatCommand.Options.MarkupIndentSize

                            Call ApplyHeaderFooter(FormatCommand.BuildFooter(), FormatCommand.BuildHeader(), 0, False, False)

                            Call LoadFontStyle(CType(1, enFonts))

                            ' The token list starts as Nothing and the same variable is passed to
                            ' every RenderTokens call.
                            Dim tokens As List(Of IniScanner.Token) = Nothing
                            Dim isReadingCode As Boolean = True
                            Dim charIndex As Integer = 0
                            Dim codeChars As Char() = CodeText.ToCharArray()
                            ' mLen is reset to the character count, so progress here counts
                            ' characters, not lines.
                            mLen = codeChars.Length

                            Logger.ProjectItemText = SelectedProjectItem.Name
                            Logger.MemberText = ""

                            Call Logger.StartProgress(FormatCommand.BorderSide.RenderSourceCodeInfo, mLen, SelectedProjectItem.Name)

                            ' The loop ends only when charIndex reaches the array length, so each
                            ' RenderTokens call must move charIndex forward or the loop never
                            ' ends.
                            Do While charIndex < codeChars.Length
                                _cssRenderer.RenderTokens(codeChars, charIndex, tokens, FormatCommand.Options.CollapseSettings.Enabled)

                                ' The check uses charIndex after each call. Tokens advance it by
                                ' varying amounts, so updates are irregular: post-call values 7,
                                ' 15, 20 and 33 trigger an update only at 20.
                                If charIndex Mod 10 = 0 Then
                                    Logger.UpdateProgress(FormatCommand.BorderSide.RenderCode, 0, String.Format(FormatCommand.Messages.ResolveText(StringTable.ReadString(12863)), charIndex, mLen))
                                    Logger.UpdateProgress(FormatCommand.BorderSide.RenderSourceCodeInfo, charIndex, "")
                                End If

                                ' Cancelling returns with partial output, and Finally still resets
                                ' the logger.
                                If FormatCommand.CancelRequested Then Return
                            Loop

                            ' Final display of the progress bars once every character has been
                            ' consumed.
                            Call Logger.ShowProgressBars(FormatCommand.BorderSide.RenderSourceCodeInfo)
                            result = ""
                        Else

                            Call LoadFontStyle(CType(1, enFonts))
                            ' Same fallback as in PrintCodeFile: a title object, then an object
                            ' with the path, each followed by an outline update.
                            Dim titleObj As C1.C1Preview.RenderObject = CreateRenderObject(FormatCommand.Messages.ResolveText(StringTable.ReadString(12712)), _previewStyle)
                            UpdateClosedOutline()
                            Dim renderObj As C1.C1Preview.RenderObject = CreateRenderObject(String.Format(StringTable.ReadString(12721), CodeFilePath), _previewStyle)
                            UpdateClosedOutline()

                        End If
                    End If
                End If
            End If

            projectDefaults = Nothing

        Catch ex As Exception
            ' As in PrintCodeFile, the error is logged and not rethrown.
            FormatCommand.LogError(ex, METHOD_NAME)
        Finally
            ' Runs on every exit path, including the cancel Return inside the loop.
            FormatCommand.Logger.Reset()
        End Try


    End Sub

#End Region

End Class
End Namespace
