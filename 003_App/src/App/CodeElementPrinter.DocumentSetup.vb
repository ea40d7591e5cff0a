Option Compare Text

Imports BelveNex.PrintPreview
Imports C1.C1Preview
Imports BelveNex.Outlines


Namespace App
Partial Friend Class CodeElementPrinter
    Implements IDisposable

#Region "Members"

#End Region

#Region "Generate Print Code"
    ''' <summary>
    ''' Binds the document and render source, sets line-number, connecting-line and alternate-line
    ''' options on the render source, then builds the seven renderers. All seven receive the same
    ''' render source, member entries, index builder and _outlinesByLine list, so _renderSource must
    ''' be assigned before any renderer is constructed. Exceptions are logged and not rethrown, so a
    ''' failure part way leaves the later renderers unset.
    ''' </summary>
    Friend Sub BuildDocument(ByVal doc As S1PrintDocument, ByVal sourceCode As S1RenderSourceCode)
        Dim ErrorMsg As String = ""
        Dim columnStyle As Style
        Try
            FormatCommand.Logger.BeginAction(StringTable.ReadString(1242), StringTable.ReadString(1077), "")
            FormatCommand.Logger.AppendLog(String.Format(StringTable.ReadString(3314), ""))

            _printDocument = doc
            _renderSource = sourceCode
            _isPrinting = False

            With _renderSource
                ' The Column font item's style is both the parent and the ambient parent of the
                ' line-number style, so line numbers inherit its font and colour.
                columnStyle = _printDocument.getStyle(enFonts.Column)
                .OutputLineNumbers = FormatCommand.Options.LineNumbering.Enabled
                .LineNumberIncrement = FormatCommand.Options.LineNumbering.Interval
                .LineNumberStyle.Parent = columnStyle
                .LineNumberStyle.AmbientParent = columnStyle

                .DrawConnectingLines = FormatCommand.Options.ConnectingLines.Enabled
                .LabelConnectingLines = FormatCommand.Options.ConnectingLines.PrintAll
                ' IIf returns Object and evaluates both branches; with colour mode off, connecting
                ' lines are always black whatever pen colour is configured.
                .ConnectingLinesColor = IIf(FormatCommand.Options.Fonts.ColorMode, FormatCommand.Options.ConnectingLines.Pen.Color, Color.Black)
                .ConnectingLinesThickness = FormatCommand.Options.ConnectingLines.Pen.Width

                .CurrentIndentLevel = 0

                .ResetLineNumber = True

                ' When alternate lines are disabled, the band colour becomes white but the
                ' intensity is still copied, so the bands blend with white.
                If FormatCommand.Options.AlternateLines.IsEnabled Then
                    .AlternativeLineColor = FormatCommand.Options.AlternateLines.Color
                    .AlternativeLineColorAlphaBlend = FormatCommand.Options.AlternateLines.Intensity
                Else
                    .AlternativeLineColor = Color.White
                    .AlternativeLineColorAlphaBlend = FormatCommand.Options.AlternateLines.Intensity
                End If
            End With

            FormatCommand.Logger.AppendLog(String.Format(StringTable.ReadString(3359), ""))

            ' Each renderer holds references to the shared collections, so later changes to
            ' _outlinesByLine or the member entries are seen by all of them without rebuilding.
            _basicRenderer = New BasicRenderer(Logger, _renderSource, _projectItemMembers.Entries, _indexBuilder, _outlinesByLine)

            FormatCommand.Logger.AppendLog(String.Format(StringTable.ReadString(3416), ""))

            _basicSourceRenderer = New BasicSourceRenderer(Logger, _renderSource, _projectItemMembers.Entries, _indexBuilder, _outlinesByLine)

            FormatCommand.Logger.AppendLog(String.Format(StringTable.ReadString(3473), ""))

            _sourceCodeRenderer = New SourceCodeRenderer(Logger, _renderSource, _projectItemMembers.Entries, _indexBuilder, _outlinesByLine)

            FormatCommand.Logger.AppendLog(String.Format(StringTable.ReadString(3534), ""))

            _previewRenderer = New PreviewRenderer(Logger, _renderSource, _projectItemMembers.Entries, _indexBuilder, _outlinesByLine)

            FormatCommand.Logger.AppendLog(String.Format(StringTable.ReadString(3587), ""))

            _renderBasic = New RenderBasic(Logger, _renderSource, _projectItemMembers.Entries, _indexBuilder, _outlinesByLine)

            FormatCommand.Logger.AppendLog(String.Format(StringTable.ReadString(3664), ""))

            _cssRenderer = New CssPreviewRenderer(Logger, _renderSource, _projectItemMembers.Entries, _indexBuilder, _outlinesByLine)

            FormatCommand.Logger.AppendLog(String.Format(StringTable.ReadString(3717), ""))

            _textBuilder = New RenderTextBuilder(Logger, _renderSource, _projectItemMembers.Entries, _indexBuilder, _outlinesByLine)

        Catch ex As Exception
            FormatCommand.LogError(ex, ErrorMsg)
        End Try

    End Sub

#End Region

#Region "Form Event handler"

    ''' <summary>
    ''' Runs on DocumentEnded together with CompleteGeneration, and both set IsBusy back to True; it
    ''' releases the form that OnGenerationStarted created for this generation.
    ''' </summary>
    Private Sub OnProgressFormClosed(ByVal sender As Object, ByVal e As System.EventArgs) Handles _multiDocument.DocumentEnded
        _generateProgressForm.Dispose()
        _generateProgressForm = Nothing
        FormatCommand.IsBusy = True
    End Sub
    ''' <summary>
    ''' A fresh progress form is created for each generation, with the status message shown in its
    ''' version label.
    ''' </summary>
    Private Sub OnGenerationStarted(ByVal sender As Object, ByVal e As System.EventArgs) Handles _multiDocument.DocumentStarting
        _generateProgressForm = New VScodePrint.frmGenerateProgress
        _generateProgressForm.ProductVersionLabel.Text = FormatCommand.StatusMessage
        _generateProgressForm.Show()
        _generateProgressForm.BringToFront()
    End Sub
    ''' <summary>
    ''' Progress is forwarded only while the multi-document is generating. For example, e.Complete =
    ''' 0.5 is formatted into _progressTextFormat and passed as 0.5 to the bar. A cancel on the form
    ''' sets Cancel on the multi-document, which stops generation.
    ''' </summary>
    Private Sub OnLongOperationProgress(ByVal sender As Object, ByVal e As C1.C1Preview.LongOperationEventArgs) Handles _multiDocument.LongOperation
        If CType(_multiDocument, C1MultiDocument).BusyState = BusyStateEnum.Generating Then
            If Not _generateProgressForm Is Nothing Then
                ' IsBusy stays False while progress events arrive and is set True again when the
                ' document ends.
                FormatCommand.IsBusy = False
                If Not FormatCommand.Messages Is Nothing Then _generateProgressForm.SetProgress(String.Format(_progressTextFormat, e.Complete), Convert.ToSingle(CDec(e.Complete)))
                If _generateProgressForm.Cancelled Then
                    CType(_multiDocument, C1MultiDocument).Cancel = True
                End If
            End If
        End If

    End Sub

#End Region

#Region "Utilities"

    ''' <summary>
    ''' Hides the progress bars and disposes the Logger, then sets it to Nothing. The AboutBox is
    ''' shown only when a project is current and printing is not supported.
    ''' </summary>
    Private Sub CompleteGeneration() Handles _multiDocument.DocumentEnded
        FormatCommand.IsBusy = True
        Dim aboutForm As AboutBox
        If Not Logger Is Nothing Then
            Logger.ShowProgressBars(FormatCommand.BorderSide.None)
            Logger.Dispose()
        End If
        Logger = Nothing
        If Not FormatCommand.CurrentProject Is Nothing Then
            If Not FormatCommand.IsPrintSupported Then
                aboutForm = New AboutBox
                Dim result As DialogResult = aboutForm.ShowDialog()
                aboutForm.Dispose()
                aboutForm = Nothing
            End If
        End If
    End Sub
    ''' <summary>
    ''' Returns False when no outline is set, so UpdateClosedOutline marks the line as not inside a
    ''' closed outline.
    ''' </summary>
    Private Function IsOutlineCollapsed() As Boolean
        Dim rvalue As Boolean = False

        If Not _outline Is Nothing Then
            If _outline.IsCollapsed Then rvalue = True
        End If
        Return rvalue
    End Function

    ''' <summary>
    ''' Tells the render source whether the outline at the current line is a closed one.
    ''' </summary>
    Private Sub UpdateClosedOutline()
        _renderSource.isClosedOutline = IsOutlineCollapsed()
    End Sub

    ''' <summary>
    ''' Fills outlines, in place, with the document's folding regions keyed by start line: every
    ''' region when outlining is printed, only the collapsed ones otherwise. The renderers hold this
    ''' same list, so it is cleared and refilled rather than replaced. A document that is not open
    ''' has no regions.
    ''' </summary>
    Private Sub LoadOutlines(ByVal document As EnvDTE.Document, ByVal outlines As SortedList)
        ' Regions are copied by index from the reader's SortedList, so outlines receives them in
        ' ascending start-line order.
        Dim reader As New BelveNex.Outlines.Outlines
        Dim regions As SortedList
        outlines.Clear()
        If document Is Nothing Then Return
        If FormatCommand.UseOutlining Then
            regions = reader.GetOutlinedRegions(document.FullName, FormatCommand.Dte)
        Else
            regions = reader.GetCollapsedRegions(document.FullName, FormatCommand.Dte)
        End If
        For i As Integer = 0 To regions.Count - 1
            outlines.Add(regions.GetKey(i), regions.GetByIndex(i))
        Next
    End Sub

    ''' <summary>
    ''' Splits TokenLine at "-", prefixes the first part with string 3772 and converts it to Long. A
    ''' conversion failure is swallowed and leaves dblTokenLine at 0. A match needs that number to
    ''' equal one of ListenPorts and parts 1 to 3 to be non-empty. The result is returned and also
    ''' written to tokenTpye as Licensed or Unlicensed.
    ''' </summary>
    Private Function TryMatchSection(ByVal title As String, ByVal TokenLine As String, ByRef tokenTpye As ValidationConstants.ResultCode) As Boolean
        Dim dblTokenLine As Long
        Dim i As Integer
        Dim validator As LicenseValidator = New LicenseValidator
        Dim tokenParts() As String = Nothing
        Dim found As Boolean = False

        Try
            tokenParts = TokenLine.Split("-"c)
            dblTokenLine = CLng(StringTable.ReadString(3772) & tokenParts(0))

        Catch ex As Exception
        End Try

        For i = 0 To FormatCommand.ListenPorts.Length - 1
            ' And evaluates every operand, so whenever ListenPorts is not empty, tokenParts must
            ' hold at least four parts.
            If (dblTokenLine = FormatCommand.ListenPorts(i)) And (tokenParts(1) <> "") And (tokenParts(2) <> "") And (tokenParts(3) <> "") Then
                found = True
                Exit For
            End If
        Next

        If found Then
            tokenTpye = ValidationConstants.ResultCode.Licensed
        Else
            tokenTpye = ValidationConstants.ResultCode.Unlicensed
        End If

        Return found
    End Function

    ''' <summary>
    ''' Recursively marks searchNode and every node below it as selected. Each call has its own Try,
    ''' so an error in one subtree is logged and its sibling nodes are still visited.
    ''' </summary>
    Private Sub MarkTreeNodes(ByVal searchNode As TreeNode)
        Dim tcNode As TreeNode
        Dim treenodetag As FormatCommand.ControlProperties
        Dim ErrorMsg As String = ""

        Try
            FormatCommand.Logger.BeginAction(StringTable.ReadString(1242), StringTable.ReadString(3777), "")
            '-------------------------------------------------------------------------------------------------------------
            If searchNode IsNot Nothing Then
                With searchNode
                    ' The tag is cast, changed and assigned back to Tag, which keeps the change
                    ' even if ControlProperties is a value type.
                    treenodetag = CType(.Tag, FormatCommand.ControlProperties)
                    treenodetag.IsSelected = True
                    .Tag = treenodetag
                End With
            End If
            '-------------------------------------------------------------------------------------------------------------
            If searchNode.Nodes IsNot Nothing Then
                For Each tcNode In searchNode.Nodes
                    MarkTreeNodes(tcNode)

                Next
            End If
        Catch ex As Exception
            FormatCommand.LogError(ex, ErrorMsg)
        End Try
    End Sub


    ''' <summary>
    ''' Applies the same replacement of string 3822 by string 3272 that the file printers apply
    ''' before ExpandTabs.
    ''' </summary>
    Private Function ReplaceSpecialCharacters(ByVal s_VBline As String) As String
        Dim rvalue As String = ""

        rvalue = s_VBline
        rvalue = rvalue.Replace(StringTable.ReadString(3822), StringTable.ReadString(3272))

        Return rvalue
    End Function
    ''' <summary>
    ''' Caches the progress text format before the run so that OnLongOperationProgress can format
    ''' each update. It then forces PrintWhat to CustomSelection, which overwrites the user's choice
    ''' for every later run, and starts RunPrintPreview.
    ''' </summary>
    Friend Sub GeneratePages(ByVal scope As FormatCommand.ScopeKind, ByVal loader As SolutionTreeLoader)
        _progressTextFormat = FormatCommand.Messages.ResolveText(StringTable.ReadString(3827))

        Dim ErrorMsg As String = ""
        Try
            FormatCommand.Logger.BeginAction(StringTable.ReadString(1242), StringTable.ReadString(3836), "")
            FormatCommand.Options.CollapseSettings.PrintWhat = FormatCommand.PrintTag.CustomSelection
            RunPrintPreview(scope, loader, True)

        Catch ex As Exception
            FormatCommand.LogError(ex, ErrorMsg)
        End Try
    End Sub

#End Region

End Class
End Namespace
