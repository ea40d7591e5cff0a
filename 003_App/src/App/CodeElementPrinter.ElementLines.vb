' Renders a code element, or a run of lines when no element is given, into the print preview one
' source line at a time, passing each line to a renderer chosen by the project item's language.
' The method first resolves the project and language, reads the active configuration's names, and
' works out the line range and the common indent. It then walks the range, using the class fields
' _projectItemMembers (member entries keyed by source line) and _outlinesByLine (outlines keyed by
' source line) to track member kind, numbering, bookmarks, collapsed regions and page grouping.
' CurrentLine is passed by reference so a caller can resume after the last line handled.
Option Compare Text

Imports EnvDTE
Imports BelveNex.Outlines
Imports BelveNex.PrintPreview

Namespace App
Partial Friend Class CodeElementPrinter
    Implements IDisposable
#Region " Code Parsing "

    ''' <summary>
    ''' PrintImplementation is not read here; the render calls use
    ''' FormatCommand.Options.CollapseSettings.PrintImplementation instead.
    ''' </summary>
    Friend Sub PrintCodeElement(ByVal SelectedCodeElement As EnvDTE.CodeElement, _
                                ByRef CurrentLine As Integer, _
                                ByVal PrintImplementation As Boolean, _
                                ByVal CurrentPosEdPoint As EnvDTE.EditPoint, _
                                ByVal FollowVerticalPosition As Boolean)

        Dim FileLanguage As FormatCommand.ZoomLevel
        Dim ElementEndLine As Integer
        Dim MultiLine As Boolean
        ' True while the current line lies in a member picked up from _projectItemMembers; set on
        ' a member entry line and, except for C#, cleared on lines that have no entry.
        Dim InElement As Boolean
        ' Holds the kind of the most recent member entry and keeps it across the following lines,
        ' so the sort order, progress and page-group checks apply to the whole member body.
        Dim PrintCodeElType As vsCMElement
        Dim ErrorContext As String = ""
        Dim ProjectMissing As Boolean
        Dim ElementStartLine As Integer
        Dim MemberEntry As FormatCommand.CodeElementInfo
        Dim EndRowIndex As Integer
        Dim LineNumber As Integer
        ' Flips each time a line ends with the table string 8464, so it is True between an odd and
        ' the next even such line.
        Dim CommentBlockBegin As Boolean
        Dim StartRowIndex As Integer
        Dim ThisLine As String
        Dim MinIndent As Integer
        Dim LineOffset As Integer
        Dim LineIndex As Integer
        Dim StartLine As Integer
        Dim SelectedCodeElementLine As Integer
        Dim ActiveConfig As EnvDTE.Configuration
        Dim ConfigProperties As EnvDTE.Properties
        Dim ConfigValue As String
        Dim ConfigEntries As String()
        Dim ConfigEntry As String
        Dim EntryParts As String()
        Dim EntryIndex As Integer
        Dim TrimmedLine As String
        Dim TrimmedLower As String
        Dim CurrentElement As EnvDTE.CodeElement
        ' The source line before the member where per-member numbering last restarted; 0 while
        ' numbers follow the source lines.
        Dim LineNumberBase As Integer = 0

        Try
            FormatCommand.Logger.BeginAction(StringTable.ReadString(1242), StringTable.ReadString(8312), "")
            ThisLine = ""
            StartRowIndex = 0
            EndRowIndex = 0
            CommentBlockBegin = False
            ProjectMissing = False

            ' With no element, the project and project item already held in FormatCommand are used
            ' unchanged.
            If SelectedCodeElement IsNot Nothing Then
                FormatCommand.ActiveProjectItem = SelectedCodeElement.ProjectItem
                FormatCommand.CurrentProject = FormatCommand.GetContainingProject(FormatCommand.ActiveProjectItem)
                If FormatCommand.CurrentProject Is Nothing Then
                    FormatCommand.ShowMessage(String.Format(FormatCommand.Messages.ResolveText(StringTable.ReadString(5098)), FormatCommand.ActiveProjectItem.Name, FormatCommand.GetLanguageDisplayName(FormatCommand.ActiveProjectItem.Kind), FormatCommand.GetItemLanguage(FormatCommand.ActiveProjectItem).ToString), MsgBoxStyle.Exclamation)
                    ProjectMissing = True
                End If
            End If

            ' The rest runs only when a project was found; a missing project has already been
            ' reported to the user.
            If Not ProjectMissing Then

                FormatCommand.ActiveSolution = FormatCommand.CurrentProject.DTE.Solution

                ' A file of none of the four languages is reported, but the method goes on;
                ' FileLanguage then matches no branch below and no line is rendered.
                If FormatCommand.IsBasicFile(FormatCommand.ActiveProjectItem) Then
                    FileLanguage = FormatCommand.ZoomLevel.Basic
                ElseIf FormatCommand.IsCSharpFile(FormatCommand.ActiveProjectItem) Then
                    FileLanguage = FormatCommand.ZoomLevel.CSharp
                ElseIf FormatCommand.IsJSharpFile(FormatCommand.ActiveProjectItem) Then
                    FileLanguage = FormatCommand.ZoomLevel.JSharp
                ElseIf FormatCommand.IsCppFile(FormatCommand.ActiveProjectItem) Then
                    FileLanguage = FormatCommand.ZoomLevel.Cpp
                ElseIf FormatCommand.ActiveProjectItem IsNot Nothing Then
                    FormatCommand.ShowMessage(String.Format(FormatCommand.Messages.ResolveText(StringTable.ReadString(8347)), FormatCommand.GetProjectItemFileName(FormatCommand.ActiveProjectItem)), "", MsgBoxStyle.Critical)
                End If

                FormatCommand.OutputMode = FormatCommand.BorderStyle2.Source
                ' Resets the level left by an earlier call; it is raised again when a member entry
                ' is met.
                _sortOrder = FormatCommand.SortOrder.None2

                StartLine = CurrentLine
                If SelectedCodeElement IsNot Nothing Then
                    If CurrentLine > 0 And SelectedCodeElement.StartPoint.Line > 1 Then
                        StartLine = CurrentLine
                    Else
                        StartLine = SelectedCodeElement.StartPoint.Line
                    End If
                End If

                ' _isRendering is set when the DTE version does not start with the text found in
                ' StatusMessage after table string 8356 and before table string 1239.
                If Not FormatCommand.Dte.Version.StartsWith(FormatCommand.GetTextBefore(FormatCommand.GetTextAfter(FormatCommand.StatusMessage, StringTable.ReadString(8356)), StringTable.ReadString(1239))) Then
                    _isRendering = True
                End If

                ' Emptied first so names from an earlier project do not remain.
                _configurationNames.Clear()

                ' Configuration names are read into _configurationNames as a comma-separated list of
                ' name=value pairs, keeping only the names. A failure here is logged and printing
                ' goes on with whatever was added.
                Try

                    ActiveConfig = FormatCommand.CurrentProject.ConfigurationManager.ActiveConfiguration
                    ConfigProperties = ActiveConfig.Properties
                    If ConfigProperties Is Nothing = False Then
                        If Not ActiveConfig.Properties.Item(StringTable.ReadString(8373)) Is Nothing Then
                            ConfigValue = ActiveConfig.Properties.Item(StringTable.ReadString(8373)).Value.ToString
                            ConfigEntries = ConfigValue.Split(","c)
                            For EntryIndex = 0 To ConfigEntries.Length - 1
                                ConfigEntry = ConfigEntries(EntryIndex)
                                EntryParts = ConfigEntry.Split("="c)
                                If ConfigValue.Length > 1 Then
                                    _configurationNames.Add(EntryParts(0), EntryParts(0))
                                End If
                            Next
                        End If
                    End If
                Catch ex As Exception
                    FormatCommand.Logger.AppendLog(String.Format(StringTable.ReadString(8404), ex.ToString))
                End Try

                FormatCommand.CurrentSourceLine = StartLine
                FormatCommand.CurrentLineNumber = FormatCommand.CurrentSourceLine
                If SelectedCodeElement Is Nothing Then
                    LineNumber = CurrentLine + 1
                Else
                    LineNumber = SelectedCodeElement.EndPoint.Line + 1
                End If
                LineOffset = 1
                SelectedCodeElementLine = LineNumber - StartLine
                ' MinIndent becomes the smallest leading whitespace over non-empty lines, e.g. lines
                ' indented 8 and 12 give 8. Integer.MaxValue marks "no non-empty line seen" and is
                ' turned into 0.
                MinIndent = Integer.MaxValue
                ' The indent scan reads lines with -1, which presumably keeps their full leading
                ' whitespace, so the smallest indent can be measured before the real read at 181
                ' strips it.
                If FollowVerticalPosition Then
                    CurrentPosEdPoint = SelectedCodeElement.StartPoint.CreateEditPoint
                    For LineIndex = StartLine To LineNumber - 1
                        ThisLine = FormatCommand.GetLineWithoutIndent(CurrentPosEdPoint, LineIndex, -1)
                        ThisLine = ReplaceSpecialCharacters(ThisLine)
                        TrimmedLine = LTrim(ThisLine)
                        If ThisLine.Length > 0 Then
                            If (ThisLine.Length - TrimmedLine.Length) < MinIndent Then
                                MinIndent = ThisLine.Length - TrimmedLine.Length
                            End If
                        End If
                    Next
                    If MinIndent = Integer.MaxValue Then
                        MinIndent = 0
                    Else
                        If FormatCommand.TrimIndent Then
                            ' With TrimIndent on, the parser's horizontal offset takes the
                            ' stripped indent.
                            _rtfParser.OffsetX = MinIndent
                        End If
                    End If
                End If

                ' -1 marks that no member row group has started yet.
                StartRowIndex = -1
                FormatCommand.CurrentSourceLine = StartLine
                ' CurrentSourceLine walks the element's lines. The loop also stops as soon as a
                ' preview is showing.
                While (Not FormatCommand.CancelRequested) _
                    AndAlso (FormatCommand.CurrentSourceLine < LineNumber)
                    ' Checked before the increment, so progress is reported on the 10th, 20th,
                    ' 30th line and so on, not on every line.
                    If LineOffset Mod 10 = 0 Then
                        Logger.UpdateProgress(FormatCommand.BorderSide.Status, 0, String.Format(FormatCommand.Messages.ResolveText(StringTable.ReadString(8455)), LineOffset, SelectedCodeElementLine))
                    End If
                    LineOffset = LineOffset + 1
                    ' _outline is the outline starting at this line, or Nothing; the region
                    ' collapse and skip steps below read it.
                    If _outlinesByLine Is Nothing Then
                        _outline = Nothing
                    ElseIf _outlinesByLine.ContainsKey(FormatCommand.CurrentSourceLine) Then
                        _outline = CType(_outlinesByLine.Item(FormatCommand.CurrentSourceLine), Outline)
                    Else
                        _outline = Nothing
                    End If
                    If CurrentPosEdPoint Is Nothing Then
                        CurrentPosEdPoint = SelectedCodeElement.StartPoint.CreateEditPoint
                    End If
                    ' The line is read without the common indent found above, and then has special
                    ' characters replaced.
                    ThisLine = FormatCommand.GetLineWithoutIndent(CurrentPosEdPoint, FormatCommand.CurrentSourceLine, MinIndent)
                    ThisLine = ReplaceSpecialCharacters(ThisLine)

                    ' Puts the edit point back at the start of the line so the next read begins
                    ' from a known column.
                    CurrentPosEdPoint.MoveToLineAndOffset(FormatCommand.CurrentSourceLine, 1) ' set cursor to line start

                    If ThisLine.EndsWith(StringTable.ReadString(8464)) Then
                        If CommentBlockBegin Then
                            CommentBlockBegin = False
                        Else
                            CommentBlockBegin = True
                        End If
                    End If

                    ' Reset on every line; only a member entry on this line sets it again, while
                    ' ElementEndLine keeps the value of the last member.
                    ElementStartLine = -1
                    ' A member entry exists only on a member's first line, so kind, range and
                    ' progress are set there and carried on through the body.
                    If _projectItemMembers.Entries.ContainsKey(FormatCommand.CurrentSourceLine) Then
                        MemberEntry = CType(_projectItemMembers.Entries.Item(FormatCommand.CurrentSourceLine), FormatCommand.CodeElementInfo)
                        PrintCodeElType = MemberEntry.ElementKind

                        Select Case MemberEntry.ElementKind
                            Case vsCMElement.vsCMElementClass, vsCMElement.vsCMElementFunction, vsCMElement.vsCMElementModule, _
                                 vsCMElement.vsCMElementNamespace, vsCMElement.vsCMElementDelegate, vsCMElement.vsCMElementProperty
                                InElement = True
                                ElementStartLine = MemberEntry.StartLine
                                ElementEndLine = MemberEntry.EndLine
                                ' For methods and properties, the current row index marks where
                                ' the page group begins; it is closed at 306 when the member's
                                ' last line is reached.
                                If FormatCommand.Options.CollapseSettings.KeepMembersTogether Then
                                    Select Case MemberEntry.ElementKind
                                        Case vsCMElement.vsCMElementFunction, vsCMElement.vsCMElementProperty
                                            StartRowIndex = _renderSource.CurrentRowIndex
                                    End Select
                                End If
                        End Select

                        CurrentElement = SelectedCodeElement
                        If Not (CurrentElement Is Nothing) Then
                            If FileLanguage = FormatCommand.ZoomLevel.Basic Then
                                ' C++ gets no indent size here; it is set in the rendering branch
                                ' below.
                                _renderSource.IndentSize = FormatCommand.Options.BasicIndentSize
                            Else
                                If FileLanguage = FormatCommand.ZoomLevel.CSharp Then
                                    _renderSource.IndentSize = FormatCommand.Options.CSharpIndentSize
                                Else
                                    If FileLanguage = FormatCommand.ZoomLevel.JSharp Then
                                        _renderSource.IndentSize = FormatCommand.Options.JSharpIndentSize
                                    End If
                                End If
                            End If
                            Select Case PrintCodeElType
                                Case vsCMElement.vsCMElementNamespace
                                    _sortOrder = FormatCommand.SortOrder.NamespaceLevel
                                Case vsCMElement.vsCMElementClass, vsCMElement.vsCMElementModule
                                    _sortOrder = FormatCommand.SortOrder.TypeLevel
                                Case vsCMElement.vsCMElementFunction
                                    _sortOrder = FormatCommand.SortOrder.MethodLevel
                                Case vsCMElement.vsCMElementProperty
                                    _sortOrder = FormatCommand.SortOrder.PropertyLevel
                                    If FormatCommand.Options.LineNumbering.Enabled Then
                                        ' Only properties restart numbering at 1 in per-member
                                        ' mode; functions and other kinds keep the source-based
                                        ' number or the base set by an earlier property.
                                        If FormatCommand.Options.LineNumbering.RestartMode = FormatCommand.TextAlignment.PerMember Then
                                            FormatCommand.CurrentLineNumber = 1
                                            LineNumberBase = FormatCommand.CurrentSourceLine - 1
                                        End If
                                    End If
                            End Select
                            If PrintCodeElType = vsCMElement.vsCMElementFunction Or PrintCodeElType = vsCMElement.vsCMElementProperty Then
                                FormatCommand.MemberLevel = 1
                                Logger.StartProgress(FormatCommand.BorderSide.Member, ElementEndLine - ElementStartLine + 2, MemberEntry.Name)
                                Me.WriteLog(String.Format(StringTable.ReadString(8469), MemberEntry.Name))
                            End If
                        End If
                    Else
                        ' In C#, a line without a member entry leaves InElement as it was; other
                        ' languages clear it.
                        If FileLanguage = FormatCommand.ZoomLevel.CSharp Then
                        Else
                            InElement = False
                        End If
                    End If

                    TrimmedLower = ThisLine.Trim(FormatCommand.Separators).ToLower
                    ' Re-read for the current line, so the bookmark step uses this line's entry
                    ' rather than one kept from an earlier member line.
                    MemberEntry = CType(_projectItemMembers.Entries.Item(FormatCommand.CurrentSourceLine), FormatCommand.CodeElementInfo)

                    ' When regions are not expanded, a line starting with either of the two table
                    ' strings (compared in lower case) marks the outline starting here as
                    ' collapsed.
                    If Not FormatCommand.Options.CollapseSettings.ExpandRegions And _
                       (TrimmedLower.StartsWith(StringTable.ReadString(8494)) Or TrimmedLower.StartsWith(StringTable.ReadString(8591))) Then
                        If Not _outline Is Nothing Then
                            _outline.IsCollapsed = True
                        End If
                    End If

                    ' Applies the per-member base. With a base of 0 the printed number equals the
                    ' source line.
                    FormatCommand.CurrentLineNumber = FormatCommand.CurrentSourceLine - LineNumberBase

                    ' A bookmark goes onto the node of the member's signature, below an anchor for
                    ' the project item, so the preview can jump to that member.
                    If FormatCommand.Options.CollapseSettings.CreateBookmarks Then
                        If Not MemberEntry.Element Is Nothing Then
                            AddProjectItemAnchor(_printDocument, FormatCommand.ActiveProjectItem)
                            Me.AttachAnchorToNode(FormatCommand.ActiveProjectItem, FormatCommand.BuildMethodSignature(FormatCommand.CurrentProject, MemberEntry.Element), _renderSource.RenderAnchor())
                        End If
                    End If

                    If FileLanguage = FormatCommand.ZoomLevel.Basic Then
                        _renderSource.IndentSize = FormatCommand.Options.BasicIndentSize
                        ' Each language branch sets its indent size, runs ReplaceSpecialCharacters
                        ' again and appends table string 3272 before rendering. The end-of-comment
                        ' flag here is tested after that suffix is appended.
                        ThisLine = ReplaceSpecialCharacters(ThisLine) & StringTable.ReadString(3272)
                        _basicRenderer.RenderLine(ThisLine, PrintCodeElType, "", InElement, True, False, False, ThisLine.EndsWith(StringTable.ReadString(8464)), CommentBlockBegin, _
                                               _sortOrder, FormatCommand.Options.CollapseSettings.PrintImplementation, _rtfParser)
                    Else
                        If FileLanguage = FormatCommand.ZoomLevel.CSharp Then
                            _renderSource.IndentSize = FormatCommand.Options.CSharpIndentSize
                            ThisLine = ReplaceSpecialCharacters(ThisLine) & StringTable.ReadString(3272)
                            _basicSourceRenderer.RenderLine(Defaults.MarkupKind.CSharp, FormatCommand.CurrentSourceLine, ThisLine, PrintCodeElType, ThisLine, InElement, MultiLine, False, False, True, _
                                                  _sortOrder, FormatCommand.Options.CollapseSettings.PrintImplementation, _rtfParser)
                        Else
                            If FileLanguage = FormatCommand.ZoomLevel.JSharp Then
                                _renderSource.IndentSize = FormatCommand.Options.JSharpIndentSize
                                ThisLine = ReplaceSpecialCharacters(ThisLine) & StringTable.ReadString(3272)
                                _basicSourceRenderer.RenderLine(Defaults.MarkupKind.JSharp, FormatCommand.CurrentSourceLine, ThisLine, PrintCodeElType, ThisLine, InElement, MultiLine, False, False, True, _
                                                      _sortOrder, FormatCommand.Options.CollapseSettings.PrintImplementation, _rtfParser)
                            Else
                                If FileLanguage = FormatCommand.ZoomLevel.Cpp Then
                                    _renderSource.IndentSize = FormatCommand.Options.CppIndentSize
                                    ThisLine = ReplaceSpecialCharacters(ThisLine) & StringTable.ReadString(3272)
                                    _previewRenderer.EmitLine(Defaults.MarkupKind.Cpp, FormatCommand.CurrentSourceLine, ThisLine, PrintCodeElType, ThisLine, InElement, MultiLine, False, False, True, _
                                                                  _sortOrder, FormatCommand.Options.CollapseSettings.PrintImplementation, _rtfParser)
                                End If
                            End If
                        End If
                    End If

                    If IsOutlineCollapsed() And Not FormatCommand.Options.CollapseSettings.ShowCollapsedBodies Then
                        FormatCommand.CurrentSourceLine = _outline.EndLine
                    End If

                    ' Uses equality, so the group is closed only when the walk lands exactly on
                    ' the member's last line. StartRowIndex comes from the member's first line at
                    ' 208.
                    If (PrintCodeElType = vsCMElement.vsCMElementFunction Or PrintCodeElType = vsCMElement.vsCMElementProperty) And FormatCommand.CurrentSourceLine = ElementEndLine Then
                        If FormatCommand.Options.CollapseSettings.KeepMembersTogether Then
                            EndRowIndex = _renderSource.CurrentRowIndex
                            ' Rows StartRowIndex to EndRowIndex get split behaviour value 3
                            ' through SetRowGroupPageSplitBehaviour.
                            _renderSource.SetRowGroupPageSplitBehaviour(StartRowIndex, EndRowIndex, CType(3, C1.C1Preview.SplitBehaviorEnum))
                        End If
                    End If

                    ' Loads the Text font style after each line so the next line is not rendered
                    ' with a style left by this one.
                    LoadFontStyle(enFonts.Text)

                    FormatCommand.CurrentSourceLine = FormatCommand.CurrentSourceLine + 1
                    ' Overwritten at 265 on the next pass; it matters only for code that reads it
                    ' after the loop.
                    FormatCommand.CurrentLineNumber = FormatCommand.CurrentSourceLine
                End While

                ' Hands back the line after the last one handled, which also reflects a cancel or
                ' a collapsed-region jump, so the caller can continue from there.
                CurrentLine = FormatCommand.CurrentSourceLine

                ' Hides the member progress bar that was started at 244 when the printed element
                ' is a function or property.
                If TypeOf SelectedCodeElement Is EnvDTE.CodeFunction Or TypeOf SelectedCodeElement Is EnvDTE.CodeProperty Then
                    Logger.HideProgressBars(FormatCommand.BorderSide.Member)
                End If
            End If

        Catch ex As Exception
            ' Any failure in the steps above ends the method and is logged; ErrorContext stays
            ' empty in this method.
            FormatCommand.LogError(ex, ErrorContext)
        End Try
    End Sub

#End Region
End Class
End Namespace
