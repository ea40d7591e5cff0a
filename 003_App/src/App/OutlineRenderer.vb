' Feeds styled text, outline dividers, a header line and line numbers into a print-preview
' source-code renderer, and reads items one at a time from a list of print nodes. Most methods
' check FormatCommand.CancelRequested first, so a cancelled run stops adding output and text calls
' return an empty render object. State is shared through FormatCommand's options and counters and
' through the renderer passed to the constructor, which every method depends on. Outline
' visibility uses each outline's expanded or collapsed state and the setting for showing code in
' closed outlines.
Option Compare Text
Option Explicit On

Imports C1.C1Preview
Imports BelveNex.Outlines

Namespace App
Friend Class OutlineRenderer

    Const ConstModuleName As String = "clsRenderBase"

    ''' <summary>
    ''' The same outline list goes to the renderer and to the end-line field. The field is set
    ''' directly, so the start-line list is not built here.
    ''' </summary>
    Friend Sub New(ByRef pS1RenderSourceCode As BelveNex.PrintPreview.S1RenderSourceCode,
                   ByRef pProgressForm As ProgressForm,
                   ByVal pOutlines As SortedList)
        Me.S1RenderSourceCode = pS1RenderSourceCode
        S1RenderSourceCode.OutlinesByStartLineNumber = pOutlines
        Me.m_ProgressForm = pProgressForm
        Me.m_OutlinesByEndingLineNumber = pOutlines
        Me.ContinuationLine = False

        ' The closed-outline setting is copied once, so changing the option later does not reach
        ' this renderer.
        S1RenderSourceCode.OutputCodeInClosedOutlines = FormatCommand.Options.CollapseSettings.OutputCodeInClosedOutlines

    End Sub


    Private NewStyle As Style
    Friend Property TextStyle() As Style
        Get
            Return NewStyle
        End Get
        Set(ByVal value As Style)
            NewStyle = value
        End Set
    End Property


    Private m_ProgressForm As ProgressForm
    Private S1RenderSourceCode As BelveNex.PrintPreview.S1RenderSourceCode

    Private CurrentLineNumber As Integer

    Private OutlinesByStartingLineNumber As SortedList
    Private m_OutlinesByEndingLineNumber As SortedList
    Private ContinuationLine As Boolean

    ''' <summary>
    ''' The setter also rebuilds OutlinesByStartingLineNumber, keyed by each outline's EndLine. Only
    ''' the first outline found for a key is kept, so a later outline with the same EndLine is
    ''' skipped and Add cannot throw on a duplicate key.
    ''' </summary>
    Public Property OutlinesByEndLine As SortedList
        Get
            Return m_OutlinesByEndingLineNumber
        End Get
        Set(value As SortedList)
            m_OutlinesByEndingLineNumber = value

            Dim i As Integer
            Dim Outline As Outline

            If OutlinesByStartingLineNumber Is Nothing Then
                OutlinesByStartingLineNumber = New SortedList
            Else
                OutlinesByStartingLineNumber.Clear()
            End If

            For i = 0 To m_OutlinesByEndingLineNumber.Count - 1
                Outline = m_OutlinesByEndingLineNumber.GetByIndex(i)
                If Not (OutlinesByStartingLineNumber.ContainsKey(Outline.EndLine)) Then
                    OutlinesByStartingLineNumber.Add(Outline.EndLine, Outline)
                End If
            Next
        End Set
    End Property

    ''' <summary>
    ''' An empty string appends through the argument-free AppendText even when cancelled. Other text
    ''' uses the current TextStyle, and a cancelled call returns the RenderEmpty set first.
    ''' </summary>
    Friend Function RenderText(ByVal pText As String) As RenderObject

        RenderText = New RenderEmpty

        If pText = "" Then
            Return S1RenderSourceCode.AppendText()
        End If

        If Not FormatCommand.CancelRequested Then
            RenderText = S1RenderSourceCode.AppendText(pText, NewStyle)
        End If

    End Function

    ''' <summary>
    ''' The result stays a RenderEmpty when cancelled, so callers always get a render object back.
    ''' </summary>
    Friend Function RenderText(ByVal pText As String, ByVal pNewStyle As Style) As RenderObject

        RenderText = New RenderEmpty

        If Not FormatCommand.CancelRequested Then
            RenderText = S1RenderSourceCode.AppendText(pText, pNewStyle)
        End If

    End Function

    ''' <summary>
    ''' Pumps pending Windows messages so the UI can respond during a long render. Event handlers
    ''' can run inside this call.
    ''' </summary>
    Friend Sub ProcessMessages()

        System.Windows.Forms.Application.DoEvents()

    End Sub

    ''' <summary>
    ''' pLineType is ByRef and is set to None2 after a draw or a skip. It keeps its value only when
    ''' cancellation exits early or an exception is caught.
    ''' </summary>
    Friend Sub DrawOutlineDivider(ByRef pLineType As FormatCommand.SortOrder,
                                  ByVal pBorder As Integer,
                                  ByRef Outline As BelveNex.Outlines.Outline)

        Dim PROCEDURE_NAME As String = ""

        Try

            Dim LineType As String = ""
            Dim drawDivider As Boolean

            drawDivider = False

            FormatCommand.Logger.BeginAction(StringTable.ReadString(72308), StringTable.ReadString(72335), "")

            ' A divider is drawn when there is no outline or the outline is expanded.
            If Outline Is Nothing Then
                drawDivider = True
            Else
                If Outline.IsExpanded = False Then
                    drawDivider = False
                Else
                    drawDivider = True
                End If
            End If

            If drawDivider = True Then

                If FormatCommand.CancelRequested Then
                    Exit Sub
                Else

                    LineType = StringTable.ReadString(72366)

                    Dim thickness As Short
                    Dim lineColor As System.Drawing.Color

                    ' The pen width is stored in a Short, so a fractional width is rounded to a
                    ' whole number.
                    thickness = FormatCommand.Options.Entries(pLineType).Pen.Width

                    ' With colour mode off, every divider is black whatever pen colour is
                    ' configured.
                    If FormatCommand.Options.Fonts.ColorMode = False Then
                        lineColor = System.Drawing.Color.Black
                    Else
                        lineColor = FormatCommand.Options.Entries(pLineType).Pen.Color
                    End If

                    S1RenderSourceCode.DrawDividerLine(lineColor, thickness)

                End If

            End If

            pLineType = FormatCommand.SortOrder.None2

        Catch ex As Exception
            FormatCommand.LogError(ex, PROCEDURE_NAME)
        End Try

    End Sub

    ''' <summary>
    ''' The new line is added only when pRenderFooter is True, and the renderer's continuation flag
    ''' is cleared either way. When cancelled, nothing happens.
    ''' </summary>
    Friend Sub WriteHeaderLine(pRenderFooter As Boolean)

        If Not (FormatCommand.CancelRequested) Then
            RenderText(StringTable.ReadString(465), GetStyle3(BelveNex.PrintPreview.enFonts.regular))
            If pRenderFooter Then S1RenderSourceCode.NewLine()
            S1RenderSourceCode.ContinuationLine = False
        End If

    End Sub

    ''' <summary>
    ''' pLineIndex is increased before it is read, so a caller that starts at -1 gets item 0. With 3
    ''' items and index 2, the index becomes 3 and a Directive node with an empty title is returned.
    ''' Later calls keep returning that node.
    ''' </summary>
    Friend Function FetchNextItem(ByVal plstLines As ArrayList, ByRef pLineIndex As Integer) As FormatCommand.PrintNode
        Dim PROCEDURE_NAME As String = ""
        Try

            FormatCommand.Logger.BeginAction(StringTable.ReadString(72308), StringTable.ReadString(72369), "")
            pLineIndex = pLineIndex + 1
            If pLineIndex >= plstLines.Count Then
                FetchNextItem = New FormatCommand.PrintNode(FormatCommand.ItemKind.Directive, "", False, False)
            Else
                FetchNextItem = CType(plstLines.Item(pLineIndex), FormatCommand.PrintNode)
            End If

        Catch ex As Exception
            ' Any failure, such as a null list or an item that is not a PrintNode, gives a Tab
            ' node instead. The log line below still runs.
            FetchNextItem = New FormatCommand.PrintNode(FormatCommand.ItemKind.Tab, "", False, False)
        End Try

        FormatCommand.Logger.AppendLog(String.Format(StringTable.ReadString(72394), FetchNextItem.Title, FetchNextItem.ItemKind))

    End Function

    ''' <summary>
    ''' The three GetStyle overloads each pass straight to the matching getStyle overload on the
    ''' renderer.
    ''' </summary>
    Friend Function GetStyle2(ByVal pstrStyle As String, ByVal pstrFont As String, ByVal pbBold As Boolean, ByVal pbItalic As Boolean) As C1.C1Preview.Style
        Return S1RenderSourceCode.getStyle(pstrStyle, pstrFont, pbBold, pbItalic)
    End Function

    Friend Function GetStyle4(ByVal pFont As BelveNex.PrintPreview.clsFontItem, ByVal pbItalic As Boolean) As C1.C1Preview.Style
        Return S1RenderSourceCode.getStyle(pFont, pbItalic)
    End Function

    Friend Function GetStyle3(ByVal pFont As BelveNex.PrintPreview.enFonts) As C1.C1Preview.Style
        Return S1RenderSourceCode.getStyle(pFont)
    End Function

    ''' <summary>
    ''' Returns True only for a non-null, collapsed outline when code in closed outlines is not
    ''' shown. Expanded outlines and Nothing always give False.
    ''' </summary>
    Friend Function ShouldHideOutline(ByVal pOutline As Outline) As Boolean
        ShouldHideOutline = False
        If Not pOutline Is Nothing Then
            If pOutline.IsCollapsed And Not (FormatCommand.Options.CollapseSettings.OutputCodeInClosedOutlines) Then
                ShouldHideOutline = True
            End If
        End If
    End Function

    ''' <summary>
    ''' Runs at most once per line, guarded by the renderer's isLineNumberRendered flag. A repeat
    ''' call does nothing, including advancing the counters.
    ''' </summary>
    Friend Sub RenderLineNumber(Optional ByVal reportProgress As Boolean = True)

        Dim PROCEDURE_NAME As String = ""

        Try

            FormatCommand.Logger.BeginAction(StringTable.ReadString(72308), StringTable.ReadString(72453), "")

            If Not (S1RenderSourceCode.isLineNumberRendered) Then

                ' A width of zero is changed to 1 in the shared options, so the change lasts for
                ' later lines too.
                If FormatCommand.Options.LineNumbering.LineNumberWidth = 0 Then FormatCommand.Options.LineNumbering.LineNumberWidth = 1

                If FormatCommand.Options.LineNumbering.isLineNumberRendered Then

                    S1RenderSourceCode.LineNumberStyle = GetStyle3(BelveNex.PrintPreview.enFonts.line_number)
                    S1RenderSourceCode.CurrentLineNumber = FormatCommand.CurrentLineNumber

                Else
                    ' -1 tells the renderer to show no number for this line.
                    S1RenderSourceCode.CurrentLineNumber = -1

                End If

                FormatCommand.Logger.AppendLog(String.Format("LineNumber = {0}", FormatCommand.CurrentLineNumber))

                ' The counters advance whether or not numbering is shown. If CurrentLineNumber is
                ' 10, the renderer gets 10 and FormatCommand moves to 11.
                FormatCommand.CurrentLineNumber = FormatCommand.CurrentLineNumber + 1
                FormatCommand.CodeSegmentLineNumber = FormatCommand.CodeSegmentLineNumber + 1
                FormatCommand.CurrentlyDimmedColumn = FormatCommand.CurrentlyDimmedColumn + 1

                ' Progress is reported only when a form was given and reportProgress is True, with
                ' the two counters sent to the left and right sides.
                If Not Me.m_ProgressForm Is Nothing Then
                    If reportProgress Then
                        m_ProgressForm.UpdateProgress(FormatCommand.BorderSide.Left, FormatCommand.CodeSegmentLineNumber, "")
                        m_ProgressForm.UpdateProgress(FormatCommand.BorderSide.Right, FormatCommand.CurrentlyDimmedColumn, "")
                    End If
                End If

            End If

        Catch ex As Exception
            FormatCommand.LogError(ex, PROCEDURE_NAME)
        End Try

    End Sub

    ''' <summary>
    ''' Sends the text that follows to a new page through the renderer.
    ''' </summary>
    Friend Sub BeginNewPage()
        S1RenderSourceCode.StartCurrentTextOnNewPage()
    End Sub

End Class
End Namespace
