' Renders one Visual Studio project item's text into the print preview document, either as a
' preview (PreviewProjectItem) or as a print run (PrintTextFile). Both methods take the same path:
' start a logger action, store the item and its containing project in the shared FormatCommand
' state, get the text, rewrite tabs and some character sequences, then feed the text to a renderer
' while reporting progress and checking for cancellation. The preview reads the open editor buffer
' when it can and walks the text by character offset through _renderBasic. The print run reads the
' file from disk and renders one split line at a time through _textBuilder. Both render the whole
' item at once when FormatCommand.IsOutlineView is set, and both write two error render objects
' when the file on disk is missing.
Option Compare Text

#Region "Imports"

Imports EnvDTE
Imports C1.C1Preview
Imports BelveNex.PrintPreview
Imports System.IO

#End Region

Namespace App
    Partial Friend Class CodeElementPrinter

#Region "Utility"

#Region "Variables"

#End Region

        ''' <summary>
        ''' Builds the preview for one project item. It reads FormatCommand.IsOutlineView but never
        ''' sets it, so the last call that set the flag (PrintTextFile sets it through
        ''' ShouldPrintItem) decides between outline rendering and text rendering.
        ''' </summary>
        Private Sub PreviewProjectItem(pProjectItem As ProjectItem)
            ' CType(Nothing, ...) gives the enum's zero value, and the variable is only passed
            ' along to the renderers.
            Dim lConnectionMode As Defaults.ConnectionMode = CType(Nothing, Defaults.ConnectionMode)

            Dim lsErrorInfo As String = ""
            Try
                Call FormatCommand.Logger.BeginAction(StringTable.ReadString(1242), StringTable.ReadString(12899), "")

                Dim lShowPreview As Boolean = False
                Dim lsFilePath As String = ""
                Dim lsString As String = ""

                Dim lsLines As New ArrayList
                Dim lsTitle As String = ""
                Dim lsUserDocName As String = ""

                Call FormatCommand.Logger.BeginAction(StringTable.ReadString(1242), StringTable.ReadString(12899), "")

                FormatCommand.OutputMode = FormatCommand.BorderStyle2.Template
                FormatCommand.NumberOfPreviewPages = 1
                Logger.UpdateProgress(FormatCommand.BorderSide.Main, FormatCommand.ProgressCounter, "")

                FormatCommand.ProgressCounter = FormatCommand.ProgressCounter + 1

                ' A missing item is logged and the method returns, and the Finally block below
                ' still resets the logger.
                If pProjectItem Is Nothing Then
                    FormatCommand.Logger.AppendLog(StringTable.ReadString(12777))

                    Exit Sub
                End If

                Dim lProjItemFull As String = ""
                Dim lReadFromDisk As Boolean = True

                FormatCommand.ActiveProjectItem = pProjectItem
                FormatCommand.CurrentProject = FormatCommand.GetContainingProject(FormatCommand.ActiveProjectItem)

                ' Without a containing project the item is not rendered, so the user sees the item
                ' name, language display name and language, and the method stops.
                If FormatCommand.CurrentProject Is Nothing Then
                    Call FormatCommand.ShowMessage(String.Format(FormatCommand.Messages.ResolveText(StringTable.ReadString(5098)), FormatCommand.ActiveProjectItem.Name, FormatCommand.GetLanguageDisplayName(FormatCommand.ActiveProjectItem.Kind).ToString(), FormatCommand.GetItemLanguage(FormatCommand.ActiveProjectItem)), MsgBoxStyle.Exclamation)
                    Exit Sub
                End If

                FormatCommand.ActiveSolution = FormatCommand.CurrentProject.DTE.Solution
                FormatCommand.OutputMode = FormatCommand.BorderStyle2.Template
                FormatCommand.IsSkipped = False
                FormatCommand.IsAddInLoaded = True
                FormatCommand.LastMessage = lsFilePath

                Dim lIgnoredByProjectName As Boolean = False

                _renderSource.ProcessingMarkupLanguage = True

                ' Text is taken from the open document when there is one, so the preview shows the
                ' editor buffer, which may differ from the file saved on disk.
                If Not pProjectItem.Document Is Nothing Then
                    Dim lTextDocument As TextDocument = CType(pProjectItem.Document.Object(StringTable.ReadString(12602)), TextDocument)
                    If Not lTextDocument Is Nothing Then
                        Try
                            ' The edit point is moved to the start of the document, so GetText up
                            ' to EndPoint returns the whole text. Any failure is swallowed, which
                            ' leaves lReadFromDisk True so the disk file is used instead.
                            Dim lEditStart As EditPoint = lTextDocument.EndPoint.CreateEditPoint()
                            Dim lEditEnd As EditPoint = lTextDocument.StartPoint.CreateEditPoint()
                            lEditStart.StartOfDocument()
                            lEditEnd.EndOfDocument()
                            lsString = lEditStart.GetText(lTextDocument.EndPoint)
                            lReadFromDisk = False
                        Catch
                        End Try
                    End If
                End If

                Dim lIsLoadSuccess As Boolean = True

                ' lsFilePath is only filled on this disk path, so it stays empty when the text
                ' came from the editor.
                If lReadFromDisk Then
                    lsFilePath = FormatCommand.GetProjectItemFileName(pProjectItem)
                    If File.Exists(lsFilePath) Then
                        Dim sr As StreamReader = File.OpenText(lsFilePath)
                        lsString = sr.ReadToEnd()
                        sr.Close()
                    Else
                        ' A missing file is the only case that makes lIsLoadSuccess False and
                        ' sends control to the error branch below.
                        lIsLoadSuccess = False
                    End If
                End If

                If lIsLoadSuccess Then
                    ' Tabs are expanded first, then two different sequences are both replaced with
                    ' the same string, and that string is appended once more so the text always
                    ' ends with it.
                    lsString = FormatCommand.ExpandTabs(lsString, 0, Defaults.MarkupKind.Text2).Replace(StringTable.ReadString(3822), StringTable.ReadString(3272)).Replace(StringTable.ReadString(10511), StringTable.ReadString(3272)) & StringTable.ReadString(3272)
                    Dim lRowCount As Integer = lsString.Length

                    lProjItemFull = ""
                    _renderSource.IndentSize = FormatCommand.Options.IndentSize
                    _renderSource.ProcessingMarkupLanguage = True

                    ' Outlines are loaded into the shared _outlinesByLine before the print
                    ' document is built and before any line is rendered.
                    Call LoadOutlines(FormatCommand.ActiveProjectItem.Document, _outlinesByLine)
                    Call BuildDocument(_printDocument, _renderSource)

                    Call ApplyHeaderFooter(FormatCommand.BuildFooter(), FormatCommand.BuildHeader(), 0, False, False)

                    Call LoadFontStyle(enFonts.cgFontName)

                    Dim lPrintItems As List(Of Defaults.PrintItem) = Nothing

                    Dim lNeedCreateNewParent As Boolean = True
                    Dim lLineStart As Integer = 0
                    Dim lChars() As Char = BasPrintPreviewMain.ToChars(lsString)
                    ' lRowCount is recounted from the char array, so the progress total is in
                    ' characters, not lines.
                    lRowCount = lChars.Length

                    Logger.ProjectItemText = pProjectItem.Name
                    Logger.MemberText = ""

                    Logger.StartProgress(FormatCommand.BorderSide.Detail, lRowCount, pProjectItem.Name)

                    ' Html is the fallback and stays in place for any language other than Css and
                    ' Xml.
                    Dim lCodeItemType As Defaults.MarkupKind = Defaults.MarkupKind.Html

                    If Not pProjectItem Is Nothing Then
                        FormatCommand.CurrentLanguage = FormatCommand.GetItemLanguage(pProjectItem)

                        Select Case FormatCommand.CurrentLanguage
                            Case FormatCommand.LanguageKind.Html
                                lCodeItemType = Defaults.MarkupKind.Html
                            Case FormatCommand.LanguageKind.Css
                                lCodeItemType = Defaults.MarkupKind.Css
                            Case FormatCommand.LanguageKind.Xml
                                lCodeItemType = Defaults.MarkupKind.Xml
                        End Select
                    End If

                    ' Outline view hands the whole item to RenderProjectItem in one call, together
                    ' with the parser, its line count and FormatCommand.CurrentLineNumber, instead
                    ' of walking lChars here.
                    If FormatCommand.IsOutlineView Then ' outliner view
                        _renderBasic.RenderProjectItem(pProjectItem, lLineStart, lProjItemFull, lConnectionMode, True, lPrintItems, lCodeItemType, FormatCommand.Options.CollapseSettings.CollapseRegions, _rtfParser, FormatCommand.CurrentLineNumber, _rtfParser.LineCount)

                        Call UpdateClosedOutline()
                        Logger.UpdateProgress(FormatCommand.BorderSide.Detail, lRowCount, "")
                        Logger.ShowProgressBars(FormatCommand.BorderSide.Detail)
                        lProjItemFull = ""
                    Else
                        ' text view
                        FormatCommand.CurrentLineNumber = 1
                        ' _renderSource.CurrentLineNumber takes the value 1 here, and FormatCommand.CurrentLineNumber moves on to 2
                        ' only afterwards.
                        _renderSource.CurrentLineNumber = FormatCommand.CurrentLineNumber
                        FormatCommand.CurrentLineNumber = 2

                        ' This loop ends only when RenderLine moves lLineStart to the end of
                        ' lChars, because nothing else in the body changes it.
                        Do While lLineStart < lChars.Length
                            _renderBasic.RenderLine(lChars, lLineStart, lProjItemFull, lConnectionMode, True, lPrintItems, lCodeItemType, FormatCommand.Options.CollapseSettings.CollapseRegions)

                            ' Show feed back
                            If lLineStart Mod 50 = 0 Then ' Mỗi 50 dòng mới show thông tin progess ra để tăng hiệu suất.
                                Logger.UpdateProgress(FormatCommand.BorderSide.Status, 0, String.Format(FormatCommand.Messages.ResolveText(StringTable.ReadString(12863)), lLineStart, lRowCount))
                                Logger.UpdateProgress(FormatCommand.BorderSide.Detail, lLineStart, "")
                            End If

                            ' Cancelling exits at once without UpdateClosedOutline or the final
                            ' progress update, and only the Finally reset runs.
                            If FormatCommand.CancelRequested Then
                                Exit Sub
                            End If
                        Loop

                        ' After the loop the detail bar is set to its full total, whatever the
                        ' last in-loop update showed.
                        Call UpdateClosedOutline()
                        Logger.UpdateProgress(FormatCommand.BorderSide.Detail, lRowCount, "")
                        Logger.ShowProgressBars(FormatCommand.BorderSide.Detail)
                        lProjItemFull = ""
                    End If
                Else
                    ' -- Load file error --
                    Call LoadFontStyle(enFonts.cgFontName)
                    ' The error branch writes a general message and then the path, each as its own
                    ' render object followed by UpdateClosedOutline.
                    CreateRenderObject(FormatCommand.Messages.ResolveText(StringTable.ReadString(12712)), _previewStyle)
                    Call UpdateClosedOutline()

                    ' lsFilePath holds the path that was looked up, so the message names the file
                    ' that could not be found.
                    CreateRenderObject(String.Format(StringTable.ReadString(12721), lsFilePath), _previewStyle)
                    Call UpdateClosedOutline()
                End If

            Catch ex As Exception
                ' Any exception is logged and not rethrown, so a failure on this item does not
                ' reach the caller.
                Call FormatCommand.LogError(ex, lsErrorInfo)
            Finally
                ' Runs on every exit, including the early Exit Sub returns and cancellation, so
                ' the logger is always reset.
                Call FormatCommand.Logger.Reset()
            End Try
        End Sub

        ''' <summary>
        ''' Prints one project item's text. Unlike the preview, it decides outline view itself, and
        ''' for plain text it always reads the saved file from disk, never the editor buffer.
        ''' </summary>
        Friend Sub PrintTextFile(pProjectItem As ProjectItem)
            Dim lsErrorInfo As String = ""

            Try
                Call FormatCommand.Logger.BeginAction(StringTable.ReadString(1242), StringTable.ReadString(12822), "")

                Dim lsFilePath As String = ""
                Dim lsString As String = ""

                Call FormatCommand.Logger.BeginAction(StringTable.ReadString(1242), StringTable.ReadString(12822), "")

                FormatCommand.OutputMode = FormatCommand.BorderStyle2.Template
                FormatCommand.NumberOfPreviewPages = 1
                Logger.UpdateProgress(FormatCommand.BorderSide.Main, FormatCommand.ProgressCounter, "")

                FormatCommand.ProgressCounter = FormatCommand.ProgressCounter + 1

                If pProjectItem Is Nothing Then
                    FormatCommand.Logger.AppendLog(StringTable.ReadString(12777))

                    Exit Sub
                End If

                Dim lReadFromDisk As Boolean = True

                FormatCommand.ActiveProjectItem = pProjectItem
                FormatCommand.CurrentProject = FormatCommand.GetContainingProject(FormatCommand.ActiveProjectItem)

                If FormatCommand.CurrentProject Is Nothing Then
                    Call FormatCommand.ShowMessage(String.Format(FormatCommand.Messages.ResolveText(StringTable.ReadString(5098)), FormatCommand.ActiveProjectItem.Name, FormatCommand.GetLanguageDisplayName(FormatCommand.ActiveProjectItem.Kind).ToString(), FormatCommand.GetItemLanguage(FormatCommand.ActiveProjectItem)), MsgBoxStyle.Exclamation)
                    Exit Sub
                End If

                FormatCommand.ActiveSolution = FormatCommand.CurrentProject.DTE.Solution
                FormatCommand.OutputMode = FormatCommand.BorderStyle2.Template
                FormatCommand.IsSkipped = False
                FormatCommand.IsAddInLoaded = True

                ' ShouldPrintItem sets the shared IsOutlineView flag, which PreviewProjectItem
                ' also reads on later calls.
                FormatCommand.IsOutlineView = FormatCommand.ShouldPrintItem(pProjectItem, _rtfParser, Logger)

                ' Load file để đọc nội dung file
                If FormatCommand.IsOutlineView Then
                    ' In outline view the whole item goes to _textBuilder.RenderItem with the
                    ' parser, and no file is read here.
                    _textBuilder.RenderItem(pProjectItem, _rtfParser)
                Else
                    lsFilePath = FormatCommand.GetProjectItemFileName(pProjectItem)

                    ' LastMessage gets the path before the existence check, so it holds the path
                    ' even when the file is missing.
                    FormatCommand.LastMessage = lsFilePath

                    If File.Exists(lsFilePath) Then
                        Dim sr As StreamReader = File.OpenText(lsFilePath)
                        lsString = sr.ReadToEnd()
                        sr.Close()

                        ' Unlike the preview path, the first replacement runs before ExpandTabs and
                        ' the second after, and nothing is appended at the end.
                        lsString = FormatCommand.ExpandTabs(lsString.Replace(StringTable.ReadString(3822), StringTable.ReadString(3272)), 0, Defaults.MarkupKind.Text2) _
                            .Replace(StringTable.ReadString(10511), StringTable.ReadString(3272))
                        Call Logger.Show()
                        Call Logger.BringToFront()
                        ' The total bar spans FormatCommand.TotalItemCount items for the whole
                        ' run, while the detail bar started below spans only this file's lines.
                        Call Logger.StartProgress(FormatCommand.BorderSide.Total, FormatCommand.TotalItemCount, Title)

                        Call ApplyHeaderFooter(FormatCommand.BuildFooter(), FormatCommand.BuildHeader(), 0, False, False)

                        ' Splitting on carriage return gives one element per piece. Empty text
                        ' still yields one empty element, so RenderPage is called at least once.
                        Dim lLines() As String = lsString.Split(ControlChars.Cr)

                        Call LoadFontStyle(enFonts.cgFontName)

                        Logger.ProjectItemText = pProjectItem.Name
                        Logger.MemberText = ""
                        Logger.StartProgress(FormatCommand.BorderSide.Detail, lLines.Length, pProjectItem.Name)

                        ' CurrentSourceLine counts the lines rendered, so it must start at zero
                        ' before the loop.
                        FormatCommand.CurrentSourceLine = 0

                        Dim lIntCount As Integer
                        For lIntCount = 0 To lLines.Length - 1 Step 1
                            Dim lLine As String = lLines(lIntCount)
                            ' RenderPage is called once per split element, in order, with the same
                            ' parser each time.
                            _textBuilder.RenderPage(lLine, False, _rtfParser)

                            ' Show progress
                            FormatCommand.CurrentSourceLine = FormatCommand.CurrentSourceLine + 1
                            ' Progress here uses the line index, so it reports at indexes 0, 10,
                            ' 20 and so on. With 25 lines, the last in-loop update is at index 20.
                            If lIntCount Mod 10 = 0 Then ' mỗi 10 dòng mới show thông tin progess ra để tăng hiệu suất.
                                Logger.UpdateProgress(FormatCommand.BorderSide.Status, 0, String.Format(FormatCommand.Messages.ResolveText(StringTable.ReadString(12863)), lIntCount, lLines.Length))
                                Logger.UpdateProgress(FormatCommand.BorderSide.Detail, lIntCount, "")
                            End If

                            ' Cancelling leaves CurrentSourceLine at the number of lines rendered
                            ' so far and skips ShowProgressBars, and the Finally reset still runs.
                            If FormatCommand.CancelRequested Then
                                Exit Sub
                            End If
                        Next
                        Logger.ShowProgressBars(FormatCommand.BorderSide.Detail)
                    Else
                        ' A missing file gives the same output as in the preview: a general
                        ' message, then the path, each closed with UpdateClosedOutline.
                        Call LoadFontStyle(enFonts.cgFontName)
                        CreateRenderObject(FormatCommand.Messages.ResolveText(StringTable.ReadString(12712)), _previewStyle)
                        Call UpdateClosedOutline()

                        CreateRenderObject(String.Format(StringTable.ReadString(12721), lsFilePath), _previewStyle)
                        Call UpdateClosedOutline()

                    End If
                End If

            Catch ex As Exception
                ' Exceptions are logged and not rethrown, and the Finally reset runs on every exit
                ' path, including cancellation and the early returns.
                Call FormatCommand.LogError(ex, lsErrorInfo)
            Finally
                Call FormatCommand.Logger.Reset()
            End Try
        End Sub

#End Region

    End Class
End Namespace
