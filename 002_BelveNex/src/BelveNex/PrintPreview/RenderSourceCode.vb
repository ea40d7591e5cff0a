' Lays out source code for print preview as one RenderTable per block. Each block has a spacer
' column, a line-number column, an outline-icon column, an optional connecting-lines column, a run
' of indent-wide code columns, a leftover column and a line-end divider column. Callers append
' text with AppendText, which wraps text that would overflow and sets the outline marker on the
' first fragment of each line. NewLine or AddCodeLine then commits the line, drawing connecting
' lines by indent level and writing its number, and each source line takes a pair of table rows.
' FinaliseSourceCodeLines adds the finished table to the document body and starts a fresh block.
' OutlinesByStartLineNumber must be set before text is appended, because the outline lookups read
' it.
Imports C1.C1Preview
Imports System.Drawing
Imports BelveNex.Outlines
Imports MessageComposer

Namespace BelveNex.PrintPreview
''' <summary>Class the manages the rendering of source code and provides the facility to include line numbers and details of Outlines/TOC.</summary>
Public Class S1RenderSourceCode
    Implements IDisposable

#Region "Declarations"

    ''' <summary>
    ''' Module name passed to each trace log entry written by this class.
    ''' </summary>
    Const msModuleName As String = "S1RenderSourceCode"
    ''' <summary>
    ''' Width in twips of the line-end divider column. CreateBlockText adds it to the fixed indent
    ''' total and subtracts it again from the code width, so the code area loses it twice; 240 twips
    ''' is one sixth of an inch.
    ''' </summary>
    Const sglMinimumDividerSpace As Double = 240

    ''' <summary>
    ''' Document that receives the finished block tables and supplies styles and text measurement.
    ''' </summary>
    Private mPrintDoc As S1PrintDocument
    Private mvarAlternativeLineColor As Color
    Private miAlternativeLineColorAlphaBlend As Int32
    Private mdblAvailablePageWidth As Double
    ''' <summary>
    ''' Character width for the style of the most recent AppendText; CheckForLineWrap reads it, so
    ''' it is 0 until text has been appended.
    ''' </summary>
    Private mdblCharWidth As Double
    ''' <summary>
    ''' Column indexes are set by CreateBlockText, where -1 marks a column the current layout does
    ''' not have, such as the connecting-lines column in markup mode.
    ''' </summary>
    Private miConnectionLinesColumnIndex As Integer
    Private miOutlineStatusColumnIndex As Integer
    Private miCodePageSpacerCol As Integer
    Private miLineNumberColumnIndex As Integer
    Private miIconColumnIndex As Integer
    Private miCodeTextColumnIndex As Integer
    Private mvarConnectingLinesColor As Color
    Private mstyTextStyle As C1.C1Preview.Style
    Private mvarConnectingLinesThickness As Long
    Private miCurrentIndentLevel As Integer
    Private mvarCurrentLineConnectionType As BasPrintPreviewMain.LineConnectionType
    ''' <summary>
    ''' Source line number of the line being built; -1 means the line gets no number.
    ''' </summary>
    Private miCurrentLineNumber As Integer
    ''' <summary>
    ''' Table row of the line being built. Each line uses this row and the next, so the value steps
    ''' by 2 and is 3 for the first line of a fresh block.
    ''' </summary>
    Private miCurrentRow As Integer
    Private mvarCurrentOutlineKind As BasPrintPreviewMain.enOutlineKind
    Private mblnDrawConnectingLines As Boolean
    Private miConnectingLinesColumnWidth As Integer
    Private mblnIndentLeft As Boolean
    Private collLineConnectionRows As List(Of Integer)
    Private miIndentSize As Integer
    ''' <summary>
    ''' Width in twips of one indent column, measured in CreateBlockText from IndentSize characters.
    ''' </summary>
    Private msglIndentSize As Double
    Private mblnIsClosedOutline As Boolean
    Private mblnLabelConnectingLines As Boolean
    Private mimgOutlineIcon As Image
    Private miLineNumber As Integer
    Private sglLineNumberSizeInTwips As Double
    Private miLineNumberDigits As Integer
    Private mdecLineNumberIncrement As Decimal
    Private mLineNumberStyle As C1.C1Preview.Style
    Private tBlockText As C1.C1Preview.RenderTable
    ''' <summary>
    ''' Column count of the current block table; the last column, miTableColCount - 1, holds the
    ''' line-end divider cell and bounds each code cell's span.
    ''' </summary>
    Private miTableColCount As Integer
    Private miMaximumDrawnConnectingLineLevel As Integer
    Private miIconColSize As Integer
    Private mimgOutlineMarkerImage As Image
    Private mblnOutputLineNumbers As Boolean
    Private mdblPageWidth As Double
    ''' <summary>
    ''' Set when AppendText wraps. While set, AddCodeLine writes no line number and outline markers
    ''' on new lines become connection markers; only Initialise and the ContinuationLine property
    ''' clear it.
    ''' </summary>
    Private mblnContinuationLine As Boolean
    Private mblnProcessingMarkupLanguage As Boolean
    Private rndConnectingLines As S1RenderDivider
    Private mblnResetLineNumber As Boolean
    Private rndColSpacer As Long
    Private rndIcon As C1.C1Preview.RenderPolygon
    Private rndConnectingLine As C1.C1Preview.RenderPolygon
    Private rndIconOther As C1.C1Preview.RenderPolygon
    Private rndOutlineMarkerIsClosed As C1.C1Preview.RenderPolygon
    Private rndOutlineMarkerEndOutline As C1.C1Preview.RenderPolygon
    Private rndOutlineMarkerConnection As C1.C1Preview.RenderPolygon
    Private rndOutlineMarker As C1.C1Preview.RenderPolygon
    Private rndDivider As C1.C1Preview.RenderPolygon
    Private objRenderParagraph As C1.C1Preview.RenderParagraph
    Private mblnShowGrid As Boolean
    ''' <summary>
    ''' Cells of the line being built, reassigned by PrepareNextLine for each row pair, except
    ''' tCode, which MergeTextColumns assigns when the line is committed.
    ''' </summary>
    Private tLineEnd As C1.C1Preview.TableCell
    Private tLineNumber As C1.C1Preview.TableCell
    Private tCode As C1.C1Preview.TableCell
    Private tIcon As C1.C1Preview.TableCell
    Private tTOCAnchor As C1.C1Preview.TableCell
    Private mvarBodyTextStyle As C1.C1Preview.Style
    Private mblnOutputtedConnectingLine As Boolean
    ''' <summary>
    ''' Sum in twips of the fixed columns left of the code plus the divider space;
    ''' ContinuationLineIndentation builds on it.
    ''' </summary>
    Private msglCurrentIndentSize As Double
    Private mblnNeedToWrap As Boolean
    ''' <summary>
    ''' True from PrepareNextLine until the first AppendText of the line, so the outline state and
    ''' marker are worked out once per line.
    ''' </summary>
    Private mblnNewLineStarted As Boolean
    'updated by the Outline marker rendering function.
    Private miOpenOutlineLine As Integer
    ''' <summary>
    ''' Outlines keyed by end line, rebuilt whenever OutlinesByStartLineNumber is set; only the
    ''' first outline per end line is kept.
    ''' </summary>
    Private saOutlinesByEndLineNumber As SortedList
    Private saOutlinesByStartLineNumber As SortedList
    Private mblnTextRendered As Boolean
    Private disposedValue As Boolean

#End Region

#Region "Constructors"

    ''' <summary>
    ''' Builds an instance with no print document, so members that use mPrintDoc need the other
    ''' constructor.
    ''' </summary>
    Public Sub New()
        rndColSpacer = 0
    End Sub

    Public Sub New(PrintDocument As S1PrintDocument)
        rndColSpacer = 0
        mPrintDoc = PrintDocument
        ' The body, code and line-number styles are each created as a new child of the document's
        ' root style.
        mstyTextStyle = mPrintDoc.Style.Children.Add()

        miCurrentIndentLevel = 1
        mvarCurrentLineConnectionType = BasPrintPreviewMain.LineConnectionType.None
        miCurrentRow = 0
        miIndentSize = 1
        miLineNumber = 1
        miLineNumberDigits = 5
        mdecLineNumberIncrement = 1D
        mLineNumberStyle = PrintDocument.Style.Children.Add()
        mblnOutputLineNumbers = True
        rndConnectingLines = New S1RenderDivider
        mblnResetLineNumber = False
        mvarBodyTextStyle = mPrintDoc.Style.Children.Add
        rndIcon = Nothing
        rndDivider = Nothing
        rndConnectingLine = Nothing
        rndIconOther = Nothing
        mblnShowGrid = False
        collLineConnectionRows = New List(Of Integer)

        mPrintDoc.TagOpenParen = "(*"
        mPrintDoc.TagCloseParen = "*)"
        mvarCurrentOutlineKind = BasPrintPreviewMain.enOutlineKind.None
        mblnLabelConnectingLines = False
        mblnContinuationLine = False
        ' Widths are worked in twips: for example a 12240-twip page with 1440-twip left and right
        ' margins gives an AvailablePageWidth of 9360, while PageWidth keeps 12240.
        Dim width As Double = mPrintDoc.PageLayout.PageSettings.Width.ConvertUnit(UnitTypeEnum.Twip)
        width = width - mPrintDoc.PageLayout.PageSettings.LeftMargin.ConvertUnit(UnitTypeEnum.Twip)
        width = width - mPrintDoc.PageLayout.PageSettings.RightMargin.ConvertUnit(UnitTypeEnum.Twip)
        AvailablePageWidth = width
        PageWidth = mPrintDoc.PageLayout.PageSettings.Width.ConvertUnit(UnitTypeEnum.Twip)
    End Sub

#End Region

#Region "Public Properties and methods"

    Public ReadOnly Property Printers As Collection
        Get
            Return mPrintDoc.Printers
        End Get
    End Property

    ''' <summary>Returns one of the standard styles.</summary>
    Public Overloads Function getStyle(ByVal objFontItem As clsFontItem, ByVal ColorMode As Boolean) As C1.C1Preview.Style
        Return mPrintDoc.getStyle(objFontItem, ColorMode)
    End Function


    ''' <summary>Returns one of the standard styles.</summary>
    Public Overloads Function getStyle(ByVal StyleId As enFonts) As C1.C1Preview.Style
        Return mPrintDoc.getStyle(StyleId)
    End Function

    ''' <summary>Returns or sets the alternative line color.</summary>
    Public Property AlternativeLineColor As Color
        Get
            Return mvarAlternativeLineColor
        End Get
        Set(value As Color)
            mvarAlternativeLineColor = value
        End Set
    End Property

    ''' <summary>
    ''' The value is stored in an Int32 field, so a fraction is rounded. PrepareNextLine uses it as
    ''' the alpha of the alternate line color, where a value outside 0 to 255 makes Color.FromArgb
    ''' throw.
    ''' </summary>
    Public Property AlternativeLineColorAlphaBlend As Decimal
        Get
            Return miAlternativeLineColorAlphaBlend
        End Get
        Set(value As Decimal)
            miAlternativeLineColorAlphaBlend = value
        End Set
    End Property

    ''' <summary>Returns page width after margins have been subtracted.</summary>
    <System.ComponentModel.Description("Returns page width after margins have been subtracted.")> _
    Public Property AvailablePageWidth As Double
        Get
            Return mdblAvailablePageWidth
        End Get
        Set(value As Double)
            ' CreateBlockText and AppendText size the code area against this value, so a change
            ' affects only blocks built afterwards and later wrap checks.
            mdblAvailablePageWidth = value
        End Set
    End Property

    ''' <summary>Returns or sets the color for connecting lines.</summary>
    <System.ComponentModel.Description("Returns or sets the color for connecting lines.")> _
    Public Property ConnectingLinesColor As Color
        Get
            Return mvarConnectingLinesColor
        End Get
        Set(value As Color)
            mvarConnectingLinesColor = value
        End Set
    End Property

    ''' <summary>Returns or sets the line thickness for connecting lines.</summary>
    <System.ComponentModel.Description("Returns or sets the line thickness for connecting lines.")> _
    Public Property ConnectingLinesThickness As Long
        Get
            Return mvarConnectingLinesThickness
        End Get
        Set(value As Long)
            mvarConnectingLinesThickness = value
        End Set
    End Property

    ''' <summary>Get set current indent level</summary>
    <System.ComponentModel.Description("Get set current indent level")>
    Public Property CurrentIndentLevel As Integer
        Get
            Return miCurrentIndentLevel
        End Get
        Set(value As Integer)
            ' In markup mode the level is forced to 0, so code always starts in the first code
            ' column; otherwise negatives clamp to 0.
            If ProcessingMarkupLanguage Then
                miCurrentIndentLevel = 0
            Else
                miCurrentIndentLevel = value
                If miCurrentIndentLevel < 0 Then miCurrentIndentLevel = 0
            End If
        End Set
    End Property

    ''' <summary>Get set the type of connecting line for the current line</summary>
    <System.ComponentModel.Description("Get set the type of connecting line for the current line")>
    Public Property CurrentLineConnectionType As BasPrintPreviewMain.LineConnectionType
        Get
            Return mvarCurrentLineConnectionType
        End Get
        Set(value As BasPrintPreviewMain.LineConnectionType)
            mvarCurrentLineConnectionType = value
        End Set
    End Property

    ''' <summary>
    ''' Set by the caller for each line before its text is appended. UpdateOutlineState looks
    ''' outlines up by it and AddCodeLine copies it into LineNumber, with -1 leaving the number cell
    ''' empty.
    ''' </summary>
    Public Property CurrentLineNumber As Integer
        Get
            Return miCurrentLineNumber
        End Get
        Set(value As Integer)
            miCurrentLineNumber = value
        End Set
    End Property

    ''' <summary>Set and returns the Source code's current Outline kind.</summary>
    Public Property CurrentOutlineKind As BasPrintPreviewMain.enOutlineKind
        Get
            Return mvarCurrentOutlineKind
        End Get
        Set(value As BasPrintPreviewMain.enOutlineKind)
            mvarCurrentOutlineKind = value
        End Set
    End Property

    Public ReadOnly Property CurrentRowIndex As Integer
        Get
            Return miCurrentRow
        End Get
    End Property

    Public ReadOnly Property Divider As S1RenderDivider
        Get
            Return rndConnectingLines
        End Get
    End Property

    ''' <summary>Returns or sets is connecting lines are to be drawn.</summary>
    <System.ComponentModel.Description("Returns or sets is connecting lines are to be drawn.")> _
    Public Property DrawConnectingLines As Boolean
        Get
            Return mblnDrawConnectingLines
        End Get
        Set(value As Boolean)
            ' Read by CreateBlockText, which adds the connecting-lines column, and by AddCodeLine
            ' at each commit.
            mblnDrawConnectingLines = value
        End Set
    End Property

    Public WriteOnly Property IndentLeft As Boolean
        Set(value As Boolean)
            ' Read by MergeTextColumns to start the code cell one column further left.
            ' CreateBlockText clears it, so it must be set again after each new block table.
            mblnIndentLeft = value
        End Set
    End Property

    Public Property IndentSize As Integer
        Get
            Return miIndentSize
        End Get
        Set(value As Integer)
            ' Capped at 5 and used at the next CreateBlockText, which measures that many 'F'
            ' characters as the indent width. A value of 0 measures as zero width and falls back
            ' to 32 twips there; a negative value makes PadLeft throw.
            If value > 5 Then
                value = 5
            End If

            miIndentSize = value
        End Set
    End Property

    ''' <summary>Get/set indent size in twips</summary>
    <System.ComponentModel.Description("Get/set indent size in twips")>
    Private Property sglIndentSize As Double
        Get
            Return msglIndentSize
        End Get
        Set(value As Double)
            msglIndentSize = value
        End Set
    End Property

    ''' <summary>Returns or sets is the current line is a closed Outline.</summary>
    <System.ComponentModel.Description("Returns or sets is the current line is a closed Outline.")> _
    Public Property isClosedOutline As Boolean
        Get
            Return mblnIsClosedOutline
        End Get
        Set(value As Boolean)
            mblnIsClosedOutline = value
        End Set
    End Property

    ''' <summary>
    ''' Reports whether the number cell of the current line holds a render object; PrepareNextLine
    ''' moves tLineNumber to the next row pair, so the answer refers only to the line being built.
    ''' </summary>
    Public ReadOnly Property isLineNumberRendered As Boolean
        Get
            If tLineNumber Is Nothing Then Return False
            If tLineNumber.RenderObject Is Nothing Then Return False

            Return True
        End Get
    End Property

    Public Property LabelConnectingLines As Boolean
        Get
            Return mblnLabelConnectingLines
        End Get
        Set(value As Boolean)
            mblnLabelConnectingLines = value
        End Set
    End Property

    Public Property LineNumber As Integer
        Get
            Return miLineNumber
        End Get
        Set(value As Integer)
            miLineNumber = value
        End Set
    End Property

    Public Property LineNumberDigits As Integer
        Get
            Return miLineNumberDigits
        End Get
        Set(value As Integer)
            miLineNumberDigits = value
        End Set
    End Property

    ''' <summary>
    ''' Only line numbers divisible by this step are printed (see AddCodeLine). It must not be 0,
    ''' because Decimal Mod by zero throws.
    ''' </summary>
    Public Property LineNumberIncrement As Decimal
        Get
            Return mdecLineNumberIncrement
        End Get
        Set(value As Decimal)
            mdecLineNumberIncrement = value
        End Set
    End Property

    ''' <summary>Returns or sets the text color used for line numbers</summary>
    <System.ComponentModel.Browsable(False)> _
    <System.ComponentModel.Description("Returns or sets the text color used for line numbers")> _
    Public Property LineNumberStyle As C1.C1Preview.Style
        Get
            Return mLineNumberStyle
        End Get
        Set(value As C1.C1Preview.Style)
            mLineNumberStyle = value
        End Set
    End Property

    ''' <summary>Sets the image to be used for rendering the Outlines.</summary>
    <System.ComponentModel.Description("Sets the image to be used for rendering the Outlines.")> _
    Public WriteOnly Property OutlineMarkerImage As Image
        Set(value As Image)
            mimgOutlineMarkerImage = value
        End Set
    End Property

    Public Property OutputLineNumbers As Boolean
        Get
            Return mblnOutputLineNumbers
        End Get
        Set(value As Boolean)
            ' Read when a block table is built: when False the line-number column shrinks to 1
            ' twip and FinaliseSourceCodeLines draws no border for it.
            mblnOutputLineNumbers = value
        End Set
    End Property

    ''' <summary>Returns page width after margins have been subtracted.</summary>
    <System.ComponentModel.Description("Returns page width after margins have been subtracted.")> _
    Public Property PageWidth As Double
        Get
            Return mdblPageWidth
        End Get
        Set(value As Double)
            ' The constructor sets this to the full page width in twips, margins included.
            mdblPageWidth = value
        End Set
    End Property

    Public Overloads Function getStyle(ByVal Foreground As String, ByVal Background As String, ByVal Bold As Boolean, ByVal ColorMode As Boolean) As C1.C1Preview.Style
        Return mPrintDoc.getStyle(Foreground, Background, Bold, ColorMode)
    End Function

    ''' <summary>
    ''' Loads the image from the file and adds it, wrapped in its own area, straight to the document
    ''' body. The pending block table joins the body only in FinaliseSourceCodeLines, so the image
    ''' appears before that block. A missing file makes Image.FromFile throw, and this method does
    ''' not catch it.
    ''' </summary>
    Public Sub RenderImage(ByVal imgFileName As String, ByVal Alignment As C1.C1Preview.FlowAlignEnum)
        Dim img As C1.C1Preview.RenderImage
        Dim ra As New C1.C1Preview.RenderArea

        img = New C1.C1Preview.RenderImage
        img.Image = Image.FromFile(imgFileName)
        img.Style.FlowAlign = Alignment

        ra.Children.Add(img)
        mPrintDoc.Body.Children.Add(ra)
    End Sub

    ''' <summary>Return and sets if the indenting is controlled using columns.</summary>
    <System.ComponentModel.Description("Return and sets if the indenting is controlled using columns.")> _
    Public Property ProcessingMarkupLanguage As Boolean
        Get
            Return mblnProcessingMarkupLanguage
        End Get
        Set(value As Boolean)
            ' Used at the next CreateBlockText: markup mode builds no connecting-lines column and
            ' no indent columns, and CurrentIndentLevel stays 0 while it is set.
            mblnProcessingMarkupLanguage = value
        End Set
    End Property

    Public Property ResetLineNumber As Boolean
        Get
            Return mblnResetLineNumber
        End Get
        Set(value As Boolean)
            mblnResetLineNumber = value
        End Set
    End Property

    Public WriteOnly Property ShowGrid As Boolean
        Set(value As Boolean)
            mblnShowGrid = value
        End Set
    End Property

    ''' <summary>
    ''' Setting the style also calls CreateIcons, which builds the outline markers only the first
    ''' time, so the repeated sets from AppendText stay cheap. AppendText(String) and AppendText()
    ''' use this style, so they inherit whatever the last two-argument call set.
    ''' </summary>
    Public Property TextStyle As C1.C1Preview.Style
        Get
            Return mvarBodyTextStyle
        End Get
        Set(value As C1.C1Preview.Style)
            mvarBodyTextStyle = value
            CreateIcons()
        End Set
    End Property

    Public WriteOnly Property Trace As Boolean
        Set(value As Boolean)
            BasPrintPreviewMain.TraceLog.Enabled = value
        End Set
    End Property

#End Region

#Region "Public functions"

    ''' <summary>Adds a code line to the document.</summary>
    Public Sub AddCodeLine(text As C1.C1Preview.RenderParagraph)
        ' Commits the line being built: updates the connecting-line stack, sets the code cell,
        ' places the current paragraph, writes the line number, then moves to the next row pair.
        Dim iLastIndentLevel As Integer

        'Output connecting lines
        If DrawConnectingLines Then
            ' collLineConnectionRows holds, per indent level, the last row seen at that level; its
            ' count minus one is the previous line's level. With an empty list the level is -1, so
            ' the first line always pushes.
            ' A level that jumps or drops by more than one is reached one level at a time, so each
            ' level passed is pushed, or closed with its own line.
            Do
            ' Example with levels 1, 2, 1 on rows 3, 5, 7: row 3 pushes twice to give [3, 3], row
            ' 5 pushes to [3, 3, 5], and row 7 pops to [3, 3], draws a level-2 line from row 4 to
            ' row 7, then stores [3, 7].
            iLastIndentLevel = collLineConnectionRows.Count - 1
            If CurrentIndentLevel > iLastIndentLevel Then
                'Starting a new child
                collLineConnectionRows.Add(miCurrentRow)
            ElseIf CurrentIndentLevel < iLastIndentLevel Then
                'We have an ending line
                collLineConnectionRows.RemoveAt(collLineConnectionRows.Count - 1)
                ' The entry now on top is the last row at the level being returned to, so the line
                ' starts on the row after it and ends on the current row.
                Dim LastRowAtThisLevel As Integer = collLineConnectionRows(collLineConnectionRows.Count - 1)
                RenderConnectionLine(LastRowAtThisLevel + 1, miCurrentRow, iLastIndentLevel)
                ' The current row becomes the latest line at the level returned to, so a later
                ' close of a deeper level starts below it.
                collLineConnectionRows(collLineConnectionRows.Count - 1) = miCurrentRow
            Else
                collLineConnectionRows(collLineConnectionRows.Count - 1) = miCurrentRow
            End If

            ' Records the deepest level seen in this block, which FinaliseSourceCodeLines uses to
            ' decide how many label cells to place.
            If iLastIndentLevel > miMaximumDrawnConnectingLineLevel Then
                miMaximumDrawnConnectingLineLevel = iLastIndentLevel
            End If
            Loop Until collLineConnectionRows.Count - 1 = CurrentIndentLevel
        End If

        ' MergeTextColumns points tCode at this line's code cell, so it must run before the
        ' paragraph is placed.
        MergeTextColumns()

        tCode.RenderObject = objRenderParagraph

        ' Wrapped continuation rows keep the number cell untouched, so only the first row pair of
        ' a source line carries a number.
        If Not mblnContinuationLine Then
            If CurrentLineNumber = -1 Then
                tLineNumber.RenderObject = Nothing
            Else
                LineNumber = CurrentLineNumber

                If LineNumber Mod LineNumberIncrement = 0 Then
                    tLineNumber.RenderObject = New RenderText(LineNumber.ToString(StringTable.ReadString(1071)), mLineNumberStyle)
                Else
                    tLineNumber.RenderObject = New RenderEmpty
                End If

                mPrintDoc.roLineNumber = tLineNumber.RenderObject
            End If
        End If

        ' Moves to the next row pair and starts a new paragraph; the paragraph just placed stays
        ' in its cell.
        PrepareNextLine()
    End Sub

    ''' <summary>
    ''' Places one S1RenderConnectionLine in the cell at column Level + miIconColumnIndex, spanning
    ''' FromRow through ToRow. Level 1 falls in the connecting-lines column when that column exists
    ''' and deeper levels fall in the indent columns to its right; for example FromRow 4 and ToRow 7
    ''' give SpanRows 4.
    ''' </summary>
    Private Sub RenderConnectionLine(FromRow As Integer, ToRow As Integer, Level As Integer)

        Dim myColor As System.Drawing.Color = ConnectingLinesColor
        Dim rndLine As S1RenderConnectionLine
        Dim newColor As String
        Dim RGB As String = myColor.ToString
        Dim strPrefix As String = StringTable.ReadString(15699)

        ' The color's text form is cut down to the part between two string-table markers. When
        ' that part starts with a third marker, it is rebuilt from the A, R, G and B values joined
        ' by a string-table separator.
        Dim Colour As String = BasPrintPreviewMain.SubstringAfter(RGB, strPrefix)
        Dim strSuffix As String = StringTable.ReadString(15714)

        newColor = BasPrintPreviewMain.SubstringBefore(Colour, strSuffix)

        If newColor.StartsWith(StringTable.ReadString(15717)) Then
            newColor = myColor.A.ToString & StringTable.ReadString(15519) & myColor.R.ToString & StringTable.ReadString(15519) & myColor.G.ToString & StringTable.ReadString(15519) & myColor.B.ToString
        End If

        rndLine = New S1RenderConnectionLine
        With rndLine
            .Width = Unit.Empty
            .Height = Unit.Empty

            ' S1RenderConnectionLine.DrawShape reads the thickness and color from this
            ' "thickness color" text.
            .UserData = String.Format("{0} {1}", ConnectingLinesThickness, newColor)

            ' SplitIfNeeded lets a long connecting line continue across a page break.
            .SplitVertBehavior = SplitBehaviorEnum.SplitIfNeeded
        End With

        With tBlockText.Cells(FromRow, Level + miIconColumnIndex)
            .SpanRows = ToRow - FromRow + 1
            .RenderObject = rndLine
        End With
    End Sub

    ''' <summary>Renders anchor for TOC and Outlines</summary>
    <System.ComponentModel.Description("Renders anchor for TOC and Outlines")> _
    Public Function RenderAnchor() As C1.C1Preview.RenderObject
        ' Builds the block table on first use, then places an empty render object in the spacer
        ' cell of the current line and returns it; each call replaces the previous object in that
        ' cell.
        If tBlockText Is Nothing Then
            Initialise()
        End If

        tTOCAnchor.RenderObject = New RenderEmpty

        Return tTOCAnchor.RenderObject
    End Function

    ''' <summary>Appends an empty string at the end of current line.</summary>
    <System.ComponentModel.Description("Appends an empty string at the end of current line.")> _
    Public Function AppendText() As C1.C1Preview.RenderObject
        ' Appending an empty string still runs the first-fragment work in AppendText, so a line
        ' with no text still gets its outline marker.
        Return AppendText("", mvarBodyTextStyle)
    End Function

    Public Sub RenderBlankLine()
        ' Moves on to the next row pair without AddCodeLine, so the rows left behind get no
        ' number, code cell or connecting-line update.
        PrepareNextLine()
    End Sub

    ''' <summary>Appends the specified text to the end of current line.</summary>
    <System.ComponentModel.Description("Appends the specified text to the end of current line.")> _
    Public Function AppendText(txtCharsToRender As String, style As C1.C1Preview.Style) As C1.C1Preview.RenderObject
        ' Adds text to the current line and wraps when the line plus the new text would exceed
        ' iCharsPerLine. Text that fits on a line by itself moves whole to a new continuation
        ' line, and longer text is appended one character at a time. Returns the paragraph current
        ' at the end, which after a wrap is the new line's paragraph. Errors are shown in a dialog
        ' and the paragraph is still returned.
        Dim strProcedure As String = ""
        Dim text As C1.C1Preview.ParagraphText
        Dim dblTextWidth As Double
        Dim iCharsPerLine As Integer
        Dim strRenderedText As String
        Dim dblIndentation As Double
        Dim chars() As Char
        Dim iChar As Integer

        Try
            BasPrintPreviewMain.TraceLog.Log(msModuleName, "AppendText", "")

            dblTextWidth = 0
            dblIndentation = 0
            If tBlockText Is Nothing Then
                Initialise()
            End If

            ' This also makes the style the default for the one-argument overload, so the
            ' recursive calls below keep it.
            TextStyle = style

            ' Lets the UI process pending messages while long listings render.
            System.Windows.Forms.Application.DoEvents()

            strRenderedText = objRenderParagraph.Text
            dblIndentation = ContinuationLineIndentation()

            dblTextWidth = CalcText(strRenderedText + txtCharsToRender, style)

            mdblCharWidth = CharWidth(style)

            ' Example: available width 9360, indentation 2341 and character width 120 give 58.49,
            ' and at indent level 2 CInt(56.49) is 56 characters.
            iCharsPerLine = CInt((AvailablePageWidth - dblIndentation) / mdblCharWidth - miCurrentIndentLevel)

            strRenderedText = objRenderParagraph.Text

            ' Outline state and marker are set only on the first fragment of a line, since later
            ' fragments share the same icon cell.
            If mblnNewLineStarted Then
                UpdateOutlineState()
                If CurrentOutlineKind <> BasPrintPreviewMain.enOutlineKind.None Then
                    ' On a wrapped line any outline kind becomes Connection, so open, closed and
                    ' end markers appear only on the first row pair of a source line.
                    If mblnContinuationLine Then CurrentOutlineKind = BasPrintPreviewMain.enOutlineKind.Connection
                End If
                RenderOutlineMarker()
            End If
            mblnNewLineStarted = False

            ' The check counts characters against iCharsPerLine rather than comparing measured
            ' widths.
            If (strRenderedText + txtCharsToRender).Length <= iCharsPerLine Then
                text = New C1.C1Preview.ParagraphText(txtCharsToRender)
                text.Style.AmbientParent = style
                text.Style.BackColor = style.BackColor
                objRenderParagraph.Content.Add(text)
            Else
                ' Puts a divider shape in the line-end cell to mark that the line continues on the
                ' next row pair.
                tLineEnd.RenderObject = rndDivider.Clone()

                ' The test is strictly shorter, so text of exactly iCharsPerLine characters is
                ' split into single characters instead of moving whole.
                If txtCharsToRender.Length < iCharsPerLine Then
                    NewLine()
                    mblnContinuationLine = True
                    AppendText(txtCharsToRender)
                Else
                    tLineEnd.RenderObject = rndDivider.Clone()
                    chars = txtCharsToRender.ToCharArray()
                    For iChar = 0 To chars.Length - 1
                        ' Each character runs the same check, so the line fills to its limit and
                        ' then wraps, repeating for as long as the text runs.
                        AppendText(CStr(chars(iChar)))
                    Next
                End If
            End If
        Catch ex As Exception
            BasPrintPreviewMain.ShowErrorDialog(ex, strProcedure)
        End Try

        Return objRenderParagraph
    End Function

    ''' <summary>Appends the specifies text at the end of current line.</summary>
    <System.ComponentModel.Description("Appends the specifies text at the end of current line.")> _
    Public Function AppendText(Value As String) As C1.C1Preview.RenderObject
        Return AppendText(Value, mvarBodyTextStyle)
    End Function

    ''' <summary>Returns the height a string in twips.</summary>
    <System.ComponentModel.Description("Returns the height a string in twips.")> _
    Public Function CalcHeight(Text As String, TextStyle As C1.C1Preview.Style) As Double
        ' Measures by attaching a RenderText to the body, calling CalcSize, and removing it again,
        ' so the body ends up with the same children as before.
        Dim drnString As StringFormat
        Dim rndText As New RenderText(Text, TextStyle)
        Dim szSize As C1.C1Preview.SizeD
        Dim dbSize As Double

        drnString = System.Drawing.StringFormat.GenericTypographic

        mPrintDoc.Body.Children.Add(rndText)

        szSize = rndText.CalcSize(0, 0)

        mPrintDoc.Body.Children.Remove(rndText)

        dbSize = szSize.Height
        rndText = Nothing
        Return dbSize
    End Function

    ''' <summary>Returns the width of a string in twips.</summary>
    <System.ComponentModel.Description("Returns the width of a string in twips.")> _
    Public Function CalcText(Text As String, TextStyle As C1.C1Preview.Style) As Double
        Return mPrintDoc.CalcText(Text, TextStyle)
    End Function

    ''' <summary>Returns the width of a string in twips.</summary>
    <System.ComponentModel.Description("Returns the width of a string in twips.")> _
    Public Function CharWidth(TextStyle As C1.C1Preview.Style) As Double
        Return mPrintDoc.CharWidth(TextStyle)
    End Function

    ''' <summary>Calculate effect of a string on line length and need for lien wrap.</summary>
    Public Sub CheckForLineWrap(txtToRender As String)
        ' Sets mblnNeedToWrap when indentation, measured text width and one more character would
        ' pass AvailablePageWidth. Example: 2341 + 6900 + 120 = 9361 exceeds 9360, so a wrap is
        ' needed; a total of exactly 9360 is not. PrepareNextLine clears the flag for each line.
        Dim strProcedure As String = ""

        Try
            BasPrintPreviewMain.TraceLog.Log(msModuleName, "CheckForLineWrap", "")

            Dim dblTextWidth As Double = 0
            Dim dblIndentation As Double = 0

            If tBlockText Is Nothing Then
                Initialise()
            End If

            dblIndentation = ContinuationLineIndentation()

            dblTextWidth = CalcText(txtToRender, TextStyle)

            mblnNeedToWrap = (dblIndentation + dblTextWidth + mdblCharWidth * 1) > AvailablePageWidth
        Catch ex As Exception
            BasPrintPreviewMain.ShowErrorDialog(ex, strProcedure)
        End Try
    End Sub

#End Region

#Region "Private functions"

    ''' <summary>Create table to manage lines.</summary>
    <System.ComponentModel.Description("Create table to manage lines.")> _
    Private Function CreateBlockText(Optional AllowAddBlankLine As Boolean = True) As C1.C1Preview.RenderTable
        ' Builds the empty block table column by column, left to right, keeping a running total of
        ' the fixed widths in msglCurrentIndentSize. The code area then gets as many indent-wide
        ' columns as fit, a leftover column and the divider column. It also resets per-block
        ' state: column indexes, IndentLeft, the starting row, the deepest connecting-line level
        ' and the paragraph.
        Dim strProcedure As String = ""
        Dim tReturnValue As New C1.C1Preview.RenderTable
        Dim iCodeTextSizeInTwips As Integer
        Dim x As Integer
        Dim spacer As C1.C1Preview.Unit
        Dim remainingWidthInTwips As Integer

        Try
            spacer = New C1.C1Preview.Unit(1, UnitTypeEnum.Twip)

            ' Each index starts at -1 and only the columns this layout builds get a real value.
            miLineNumberColumnIndex = -1
            miIconColumnIndex = -1
            miConnectionLinesColumnIndex = -1
            miCodeTextColumnIndex = -1
            miOutlineStatusColumnIndex = -1

            msglCurrentIndentSize = 0
            mblnIndentLeft = False
            mblnShowGrid = False
            miConnectingLinesColumnWidth = 1
            miIconColSize = 240
            ' The connecting-lines column is sized to seven digits in the line-number style.
            miConnectingLinesColumnWidth = CalcText("9999999", mLineNumberStyle)

            With tReturnValue
                ' Column 0 is a 1-twip spacer, which PrepareNextLine uses as the anchor cell of
                ' each line.
                miCodePageSpacerCol = 0
                With .Cols(miCodePageSpacerCol)
                    .Width = New C1.C1Preview.Unit(1, UnitTypeEnum.Twip)
                    .SizingMode = TableSizingModeEnum.Fixed
                    .CellStyle.WordWrap = False
                    .CellStyle.TextAlignHorz = C1.C1Preview.AlignHorzEnum.Right
                    .CellStyle.Padding.Left = 0
                End With

                'Add spacer column width to the indent
                msglCurrentIndentSize += spacer.Value
                miLineNumberColumnIndex = miCodePageSpacerCol + 1 'Line number column

                If mblnOutputLineNumbers Then
                    ' With line numbers off the column still exists at 1 twip, so the indexes of
                    ' the columns after it do not move.
                    sglLineNumberSizeInTwips = CalcText(" 999999 ", mLineNumberStyle)
                Else
                    sglLineNumberSizeInTwips = 1
                End If

                With .Cols(miLineNumberColumnIndex)
                    .Width = New C1.C1Preview.Unit(sglLineNumberSizeInTwips, UnitTypeEnum.Twip)
                    .SizingMode = TableSizingModeEnum.Fixed
                    .CellStyle.WordWrap = False
                    .CellStyle.TextAlignHorz = C1.C1Preview.AlignHorzEnum.Right
                    .CellStyle.Padding.Left = 0
                    .CellStyle.Padding.Right = StringTable.ReadString(15846)
                End With

                'Add line number column width to the indent
                msglCurrentIndentSize += sglLineNumberSizeInTwips
                miIconColumnIndex = miLineNumberColumnIndex + 1 'outline column

                With .Cols(miIconColumnIndex)
                    .Width = New C1.C1Preview.Unit(miIconColSize, UnitTypeEnum.Twip)
                    .SizingMode = TableSizingModeEnum.Fixed
                End With

                msglCurrentIndentSize += miIconColSize
                miCodeTextColumnIndex = miIconColumnIndex + 1

                ' Markup mode never gets a connecting-lines column, so the code starts right after
                ' the icon column.
                If Not ProcessingMarkupLanguage Then
                    If mblnDrawConnectingLines Then
                        miConnectionLinesColumnIndex = miIconColumnIndex + 1 'Connecting lines margin column index
                        miCodeTextColumnIndex = miConnectionLinesColumnIndex + 1

                        With .Cols(miConnectionLinesColumnIndex)
                            .Width = New C1.C1Preview.Unit(miConnectingLinesColumnWidth, UnitTypeEnum.Twip)
                            .SizingMode = TableSizingModeEnum.Fixed
                        End With

                        msglCurrentIndentSize += miConnectingLinesColumnWidth
                    End If
                End If

                msglCurrentIndentSize += sglMinimumDividerSpace

                iCodeTextSizeInTwips = AvailablePageWidth - msglCurrentIndentSize - sglMinimumDividerSpace
                sglIndentSize = CalcText("".PadLeft(miIndentSize, "F"c), mLineNumberStyle)
                ' A zero measured width, as when IndentSize is 0, falls back to 32 twips, so the
                ' integer division below never divides by zero.
                If sglIndentSize <= 0 Then sglIndentSize = 32

                Dim iNumberOfSpacesForCode As Integer
                If ProcessingMarkupLanguage Then
                    ' Markup mode reserves two indent widths. With the code column at 3 the loop
                    ' below does not run, so the leftover column is column 3 and the divider
                    ' column is column 4.
                    iNumberOfSpacesForCode = 2
                Else
                    ' Integer division: 7139 \ 120 gives 59 indent columns, leaving 7139 - 59 *
                    ' 120 = 59 twips for the leftover column.
                    iNumberOfSpacesForCode = iCodeTextSizeInTwips \ sglIndentSize
                End If

                remainingWidthInTwips = iCodeTextSizeInTwips - sglIndentSize * iNumberOfSpacesForCode

                isClosedOutline = False
                ' Row 1 plus the first PrepareNextLine step of 2 puts the first line on row 3,
                ' leaving row 0 for the label header that FinaliseSourceCodeLines can add.
                If AllowAddBlankLine Then miCurrentRow = 1

                .Style.Spacing.All = StringTable.ReadString(15853)
                .Style.TextAlignVert = AlignVertEnum.Center
                .Style.Padding.All = StringTable.ReadString(15853)
                .CellStyle.Spacing.All = StringTable.ReadString(15853)
                .CellStyle.Spacing.All = StringTable.ReadString(15853)
                .Style.WordWrap = True
                .Style.LineSpacing = 100
                .RowsSplitBehavior = SplitBehaviorEnum.SplitIfLarge

                mblnShowGrid = False
                If mblnShowGrid Then
                    .Style.GridLines.All = New LineDef(New C1.C1Preview.Unit(0.25, UnitTypeEnum.Point), System.Drawing.Color.LightGray)
                End If

                ' The For loop ends with x one past its bound, so the next two columns follow the
                ' indent columns directly; when the loop does not run, x keeps its start value.
                For x = miCodeTextColumnIndex To iNumberOfSpacesForCode
                    With .Cols(x)
                        .Width = New C1.C1Preview.Unit(sglIndentSize, UnitTypeEnum.Twip)
                        .SizingMode = TableSizingModeEnum.Auto
                    End With
                Next

                With .Cols(x)
                    .Width = New C1.C1Preview.Unit(remainingWidthInTwips, UnitTypeEnum.Twip)
                    .SizingMode = TableSizingModeEnum.Auto
                End With

                With .Cols(x + 1)
                    .Width = New C1.C1Preview.Unit(sglMinimumDividerSpace, UnitTypeEnum.Twip)
                    .SizingMode = TableSizingModeEnum.Auto
                End With
            End With

            ' Taken after all columns are set, so miTableColCount - 1 is the divider column used
            ' for tLineEnd and as the end of each code cell's span.
            miTableColCount = tReturnValue.Cols.Count

            miMaximumDrawnConnectingLineLevel = 0

            'Prepare for the first line
            objRenderParagraph = New C1.C1Preview.RenderParagraph
        Catch ex As Exception
            BasPrintPreviewMain.ShowErrorDialog(ex, strProcedure)
        End Try

        Return tReturnValue
    End Function

    ''' <summary>
    ''' Builds the template for the line-end divider as a closed, filled polygon in the
    ''' connecting-lines color, from points read from the string table. Initialise calls this, so
    ''' the color current at that point is used until the next Initialise, and AppendText places
    ''' clones of it.
    ''' </summary>
    Private Sub CreateDivider()
        rndDivider = New C1.C1Preview.RenderPolygon
        With rndDivider
            .Width = Unit.Empty
            .Height = Unit.Empty

            With .Line
                .Points = {New C1.C1Preview.UnitPoint(CType(StringTable.ReadString(15860), Unit), CType(StringTable.ReadString(15883), Unit)), _
                           New C1.C1Preview.UnitPoint(CType(StringTable.ReadString(15902), Unit), CType(StringTable.ReadString(15923), Unit)), _
                           New C1.C1Preview.UnitPoint(CType(StringTable.ReadString(15948), Unit), CType(StringTable.ReadString(15923), Unit)), _
                           New C1.C1Preview.UnitPoint(CType(StringTable.ReadString(15948), Unit), CType(StringTable.ReadString(15985), Unit)), _
                           New C1.C1Preview.UnitPoint(CType(StringTable.ReadString(16008), Unit), CType(StringTable.ReadString(15923), Unit)), _
                           New C1.C1Preview.UnitPoint(CType(StringTable.ReadString(15948), Unit), CType(StringTable.ReadString(16045), Unit)), _
                           New C1.C1Preview.UnitPoint(CType(StringTable.ReadString(15948), Unit), CType(StringTable.ReadString(15923), Unit)), _
                           New C1.C1Preview.UnitPoint(CType(StringTable.ReadString(15860), Unit), CType(StringTable.ReadString(15923), Unit)), _
                           New C1.C1Preview.UnitPoint(CType(StringTable.ReadString(15860), Unit), CType(StringTable.ReadString(15883), Unit))}
            End With

            .Style.BackColor = Color.Transparent
            .Style.ShapeLine = New C1.C1Preview.LineDef(New C1.C1Preview.Unit(2, UnitTypeEnum.Point), ConnectingLinesColor)
            .Line.Closed = True
            .Style.ShapeFillColor = ConnectingLinesColor
            .SplitVertBehavior = SplitBehaviorEnum.SplitIfLarge
        End With
    End Sub

    ''' <summary>
    ''' Builds the four outline marker templates once; later calls do nothing because
    ''' rndOutlineMarker is already set. The open marker is a square with a horizontal stroke at
    ''' height sIconHalfSize. The closed marker adds a vertical stroke as well, the end marker is a
    ''' vertical stroke that turns right, and the connection marker is a vertical stroke alone.
    ''' </summary>
    Private Sub CreateIcons()
        Dim sIconMargin As Double
        Dim sIconSize As Double
        Dim sIconHalfSize As Double
        Dim sIconTop As Double

        If rndOutlineMarker Is Nothing Then
            ' Each measure is read as a length and kept in twips, so a corner is the sum of two lengths.
            sIconSize = CType(StringTable.ReadString(16058), Unit).ConvertUnit(UnitTypeEnum.Twip)
            sIconHalfSize = CType(StringTable.ReadString(16069), Unit).ConvertUnit(UnitTypeEnum.Twip)
            sIconMargin = CType(StringTable.ReadString(15846), Unit).ConvertUnit(UnitTypeEnum.Twip)
            sIconTop = CType(StringTable.ReadString(16080), Unit).ConvertUnit(UnitTypeEnum.Twip)

            rndOutlineMarker = New C1.C1Preview.RenderPolygon

            'The icon consists of two rectangles
            With rndOutlineMarker
                .Width = Unit.Empty
                .Height = Unit.Empty
                With .Line
                    .Points = {New C1.C1Preview.UnitPoint(CType(sIconMargin, Unit), CType(sIconTop, Unit)), _
                               New C1.C1Preview.UnitPoint(CType(sIconMargin + sIconSize, Unit), CType(sIconTop, Unit)), _
                               New C1.C1Preview.UnitPoint(CType(sIconMargin + sIconSize, Unit), CType(sIconTop + sIconSize, Unit)), _
                               New C1.C1Preview.UnitPoint(CType(sIconMargin, Unit), CType(sIconTop + sIconSize, Unit)), _
                               New C1.C1Preview.UnitPoint(CType(sIconMargin, Unit), CType(sIconTop, Unit)), _
                               New C1.C1Preview.UnitPoint(CType(sIconMargin, Unit), CType(sIconTop + sIconHalfSize, Unit)), _
                               New C1.C1Preview.UnitPoint(CType(sIconMargin + sIconSize, Unit), CType(sIconTop + sIconHalfSize, Unit))}
                End With
                .Style.BackColor = Color.Transparent
                .Style.ShapeLine = New C1.C1Preview.LineDef(CType(StringTable.ReadString(16117), Unit), Color.DimGray)
                .Line.Closed = False
                .SplitVertBehavior = SplitBehaviorEnum.SplitIfLarge
            End With

            'New icon for the end of an Outline
            rndOutlineMarkerEndOutline = New C1.C1Preview.RenderPolygon()

            With rndOutlineMarkerEndOutline
                .Width = Unit.Empty
                .Height = Unit.Empty

                'midpoint
                .Line.Points = {New C1.C1Preview.UnitPoint(CType(sIconMargin + sIconHalfSize, Unit), CType(0, Unit)), _
                                New C1.C1Preview.UnitPoint(CType(sIconMargin + sIconHalfSize, Unit), CType(StringTable.ReadString(16045), Unit)), _
                                New C1.C1Preview.UnitPoint(CType(sIconMargin + sIconSize, Unit), CType(StringTable.ReadString(16045), Unit))}

                .Style.BackColor = Color.Transparent
                .Style.ShapeLine = New C1.C1Preview.LineDef(CType(StringTable.ReadString(16117), Unit), Color.DimGray)

                .Line.Closed = False

                .SplitVertBehavior = SplitBehaviorEnum.SplitIfLarge
            End With

            'New icon for closed Outline
            rndOutlineMarkerIsClosed = New C1.C1Preview.RenderPolygon()

            With rndOutlineMarkerIsClosed
                .Width = Unit.Empty
                .Height = Unit.Empty

                .Line.Points = {New C1.C1Preview.UnitPoint(CType(sIconMargin, Unit), CType(sIconTop, Unit)), _
                                New C1.C1Preview.UnitPoint(CType(sIconMargin + sIconSize, Unit), CType(sIconTop, Unit)), _
                                New C1.C1Preview.UnitPoint(CType(sIconMargin + sIconSize, Unit), CType(sIconTop + sIconSize, Unit)), _
                                New C1.C1Preview.UnitPoint(CType(sIconMargin, Unit), CType(sIconTop + sIconSize, Unit)), _
                                New C1.C1Preview.UnitPoint(CType(sIconMargin, Unit), CType(sIconTop, Unit)), _
                                New C1.C1Preview.UnitPoint(CType(sIconMargin + sIconHalfSize, Unit), CType(sIconTop, Unit)), _
                                New C1.C1Preview.UnitPoint(CType(sIconMargin + sIconHalfSize, Unit), CType(sIconTop + sIconSize, Unit)), _
                                New C1.C1Preview.UnitPoint(CType(sIconMargin, Unit), CType(sIconTop + sIconSize, Unit)), _
                                New C1.C1Preview.UnitPoint(CType(sIconMargin, Unit), CType(sIconTop + sIconHalfSize, Unit)), _
                                New C1.C1Preview.UnitPoint(CType(sIconMargin + sIconSize, Unit), CType(sIconTop + sIconHalfSize, Unit))}

                .Style.BackColor = Color.Transparent
                .Style.ShapeLine = New C1.C1Preview.LineDef(New C1.C1Preview.Unit(2, UnitTypeEnum.Twip), Color.SlateGray)

                .Line.Closed = False

                .SplitVertBehavior = SplitBehaviorEnum.SplitIfLarge
            End With

            'New icon for a connecting line
            rndOutlineMarkerConnection = New C1.C1Preview.RenderPolygon
            With rndOutlineMarkerConnection
                .Width = Unit.Empty
                .Height = Unit.Empty

                .Line.Points = {New C1.C1Preview.UnitPoint(CType(sIconMargin + sIconHalfSize, Unit), CType(0, Unit)), _
                                New C1.C1Preview.UnitPoint(CType(sIconMargin + sIconHalfSize, Unit), CType(StringTable.ReadString(16045), Unit))}

                .Style.BackColor = Color.Transparent
                .Style.ShapeLine = New C1.C1Preview.LineDef(New C1.C1Preview.Unit(2, UnitTypeEnum.Twip), Color.SlateGray)

                .Line.Closed = False

                .SplitVertBehavior = SplitBehaviorEnum.SplitIfLarge
            End With
        End If
    End Sub

#End Region

#Region "region TOC and Outline functions"

    ''' <summary>Returns if the code of the Outline is not to be output.</summary>
    Friend Function IsOutlineHidden(objOutline As Outline) As Boolean
        ' An outline is hidden only when it is collapsed and OutputCodeInClosedOutlines is off; a
        ' Nothing outline is never hidden.
        Dim blnHidden As Boolean = False

        If Not objOutline Is Nothing Then
            If objOutline.IsCollapsed And Not OutputCodeInClosedOutlines Then blnHidden = True
        End If

        Return blnHidden
    End Function

    ''' <summary>Sets the Outline kind of the current line.</summary>
    Friend Sub UpdateOutlineState()
        Dim iLine As Integer = CurrentLineNumber
        ' OutlinesByStartLineNumber must be set first, since this lookup throws on a missing list
        ' and AppendText then reports the error; a SortedList returns Nothing for a line number
        ' that is not a key.
        Dim objOutline As Outline = CType(saOutlinesByStartLineNumber(CurrentLineNumber), Outline)
        Dim varOutlineKind As BasPrintPreviewMain.enOutlineKind
        Dim iIndex As Integer
        Dim objOtherOutline As Outline

        ' Only a line that starts an outline updates isClosedOutline here; RenderOutlineMarker
        ' sets it again from the kind.
        If Not objOutline Is Nothing Then isClosedOutline = IsOutlineHidden(objOutline)

        varOutlineKind = BasPrintPreviewMain.enOutlineKind.None

        If objOutline Is Nothing Then
            If Not saOutlinesByEndLineNumber Is Nothing Then
                If saOutlinesByEndLineNumber.ContainsKey(CurrentLineNumber) Then
                    varOutlineKind = BasPrintPreviewMain.enOutlineKind.End
                ElseIf CurrentLineNumber > 0 And CurrentLineNumber < miOpenOutlineLine + 1 Then
                    varOutlineKind = BasPrintPreviewMain.enOutlineKind.Connection
                End If
            End If
        ElseIf objOutline.IsCollapsed Then
            varOutlineKind = BasPrintPreviewMain.enOutlineKind.Closed
            ' miOpenOutlineLine only grows, so it holds the furthest end line among the outlines
            ' started so far.
            If objOutline.EndLine > miOpenOutlineLine Then miOpenOutlineLine = objOutline.EndLine
        ElseIf Not objOutline.IsCollapsed Then
            varOutlineKind = BasPrintPreviewMain.enOutlineKind.Open
            If objOutline.EndLine > miOpenOutlineLine Then miOpenOutlineLine = objOutline.EndLine
        End If

        If varOutlineKind = BasPrintPreviewMain.enOutlineKind.None Then
            ' Fallback scan over every outline in start-line order that stops at the first one
            ' strictly containing the line; the outline's own start and end lines do not count.
            For iIndex = 0 To saOutlinesByStartLineNumber.Count - 1
                objOtherOutline = CType(saOutlinesByStartLineNumber.GetByIndex(iIndex), Outline)
                If Not objOtherOutline Is Nothing Then
                    If iLine > objOtherOutline.StartLine And iLine < objOtherOutline.EndLine Then
                        varOutlineKind = BasPrintPreviewMain.enOutlineKind.Connection
                        Exit For
                    End If
                End If
            Next
        End If

        CurrentOutlineKind = varOutlineKind
        If varOutlineKind = BasPrintPreviewMain.enOutlineKind.End Then varOutlineKind = BasPrintPreviewMain.enOutlineKind.None
    End Sub

    ''' <summary>Returns or sets the Outlines keyed by their start line; setting it also indexes them by their end line.</summary>
    Public Property OutlinesByStartLineNumber As SortedList
        Get
            Return saOutlinesByStartLineNumber
        End Get
        Set(value As SortedList)
            saOutlinesByStartLineNumber = value

            Dim iIndex As Integer
            Dim objOutline As Outline

            ' The end-line index is rebuilt each time the list is set, and the value must not be
            ' Nothing. For outlines that share an end line, the one met first in start-line order
            ' is kept.
            If saOutlinesByEndLineNumber Is Nothing Then
                saOutlinesByEndLineNumber = New SortedList()
            Else
                saOutlinesByEndLineNumber.Clear()
            End If

            For iIndex = 0 To saOutlinesByStartLineNumber.Count - 1
                objOutline = CType(saOutlinesByStartLineNumber.GetByIndex(iIndex), Outline)
                If Not saOutlinesByEndLineNumber.ContainsKey(objOutline.EndLine) Then saOutlinesByEndLineNumber.Add(objOutline.EndLine, objOutline)
            Next
        End Set
    End Property

    ''' <summary>
    ''' Splits the text on '|' into left, centre and right cells of a one-row table. Only exactly
    ''' three parts fill and style the table: "Title|Page 1|Draft" fills all three, while
    ''' "Title|Page 1" returns the table empty and unstyled.
    ''' </summary>
    Public Function CreatePageFooter(ByVal FooterText As String, ByVal style As C1.C1Preview.Style) As RenderTable
        'Split footertext into cells
        Dim MyTable As C1.C1Preview.RenderTable
        Dim Cells() As String

        MyTable = New RenderTable(1, 3)

        Cells = FooterText.Split("|"c)

        If Cells.Length = 3 Then
            MyTable.Cells(0, 0).Text = Cells(0)
            MyTable.Cells(0, 1).Text = Cells(1)
            MyTable.Cells(0, 2).Text = Cells(2)

            MyTable.Cells(0, 0).Style.TextAlignHorz = C1.C1Preview.AlignHorzEnum.Left
            MyTable.Cells(0, 1).Style.TextAlignHorz = C1.C1Preview.AlignHorzEnum.Center
            MyTable.Cells(0, 2).Style.TextAlignHorz = C1.C1Preview.AlignHorzEnum.Right

            MyTable.Style.Parent = style
            MyTable.Style.AmbientParent = style


            If FooterText.Trim = vbNullString Then
                'create an empty table to pass back
            Else
                MyTable.Style.Borders.Top = New LineDef(15, Color.DarkGray)
                MyTable.Style.Spacing.Top = 30
            End If
        End If

        Return MyTable
    End Function

    ''' <summary>
    ''' Uses the same three-part split as the footer, but draws a border and spacing below instead
    ''' of above; text without exactly three parts returns the table unfilled.
    ''' </summary>
    Public Function CreatePageHeader(ByVal HeaderText As String, ByVal style As C1.C1Preview.Style) As RenderTable
        'Split headertext into cells
        Dim MyTable As New C1.C1Preview.RenderTable(1, 3)

        Dim Cells() As String

        MyTable = New RenderTable(1, 2)

        Cells = HeaderText.Split("|"c)

        If Cells.Length = 3 Then
            MyTable.Cells(0, 0).Text = Cells(0)
            MyTable.Cells(0, 1).Text = Cells(1)
            MyTable.Cells(0, 2).Text = Cells(2)

            MyTable.Cells(0, 0).Style.TextAlignHorz = C1.C1Preview.AlignHorzEnum.Left
            MyTable.Cells(0, 1).Style.TextAlignHorz = C1.C1Preview.AlignHorzEnum.Center
            MyTable.Cells(0, 2).Style.TextAlignHorz = C1.C1Preview.AlignHorzEnum.Right

            MyTable.Style.Parent = style
            MyTable.Style.AmbientParent = style

            MyTable.Style.Borders.Bottom = New LineDef(15, Color.DarkGray)
            MyTable.Style.Spacing.Bottom = 30
        End If

        Return MyTable
    End Function

    ''' <summary>Draws a line across the drawing area to show that a page is complete.</summary>
    Public Sub DrawDividerLine(color As Color, Thickness As Int16)
        ' Thickness is raised to at least 1 and passed as a twip length, so 0 or -3 both draw a
        ' 1-twip line. The border goes on top of the paragraph of the line being built; before any
        ' paragraph exists nothing is drawn.
        If Thickness <= 0 Then Thickness = 1

        If Not objRenderParagraph Is Nothing Then
            objRenderParagraph.Style.Borders.Top = New LineDef((Thickness.ToString) + "twips", color)
        End If
    End Sub

    ''' <summary>
    ''' Closes the current block: borders the line-number column, adds label rows when both
    ''' labelling and connecting lines are on, adds the table to the body, then starts a new block
    ''' whose first line is on row 3. With no block yet it does nothing.
    ''' </summary>
    Public Sub FinaliseSourceCodeLines()

        If tBlockText Is Nothing Then Exit Sub

        'Draw a border on the line number column.
        If mblnOutputLineNumbers Then
            With tBlockText.Cols(miLineNumberColumnIndex)
                .Style.Borders.Right = New LineDef("1", mLineNumberStyle.TextColor)
                .Style.TextAlignHorz = C1.C1Preview.AlignHorzEnum.Right
            End With
        End If

        ' Row 0 becomes a page header row group and the row of the pending next line a page footer
        ' row group, each of height 90, so the label rows repeat on each page the table spans.
        ' Labels run from the column before the code through miMaximumDrawnConnectingLineLevel +
        ' 2.
        If LabelConnectingLines And DrawConnectingLines Then
            With tBlockText.RowGroups(0, 1)
                .PageHeader = True
                .Style.Font = New Font("Courier New", 6, FontStyle.Bold)
            End With

            tBlockText.Rows(0).Height = "90"


            With tBlockText.RowGroups(miCurrentRow, 1)
                .PageFooter = True
                .Style.Font = New Font("Courier New", 6, FontStyle.Bold)
            End With

            tBlockText.Rows(miCurrentRow).Height = "90"

            tBlockText.Cells(0, 0).Style.Borders.Right = New LineDef("1", Color.Transparent)
            tBlockText.Cells(miCurrentRow, 0).Style.Borders.Right = New LineDef("1", Color.Transparent)

            For x As Integer = miCodeTextColumnIndex - 1 To miMaximumDrawnConnectingLineLevel + 2
                tBlockText.Cells(0, x).RenderObject = New S1RenderConnectionLineLabel()
                tBlockText.Cells(miCurrentRow, x).RenderObject = New S1RenderConnectionLineLabel()
            Next
        End If

        ' The table joins the body only here, so anything added to the body directly beforehand,
        ' such as page breaks and images, comes before the whole block. The lines after this start
        ' a new block, so appending can go on without calling Initialise.
        mPrintDoc.Body.Children.Add(tBlockText)

        'Now prepare for the next block of code
        tBlockText = CreateBlockText()
        'Prepare for starting next line
        PrepareNextLine()
    End Sub

    Public Sub Generate(doc As Object)
        FinaliseSourceCodeLines()
    End Sub

    ''' <summary>Returns the X offset for all render text which is simply msglCurrentIndentSize + sglIndentSize * (miCurrentIndentLevel + 1).</summary>
    Private Function ContinuationLineIndentation() As Double
        ' Example: indent total 1981, indent width 120 and level 2 give 1981 + 120 * 3 = 2341
        ' twips. sglIndentSize is 0 until the first block table is built.
        Return msglCurrentIndentSize + sglIndentSize * (miCurrentIndentLevel + 1)
    End Function

    ''' <summary>Initializes the block and sets up appropriate styles.</summary>
    Public Sub Initialise()
        ' The table must exist before PrepareNextLine, which takes the line's cells from it, and
        ' the divider takes the connecting-line color current at this point. Calling this again
        ' replaces the pending block without adding it to the body.
        tBlockText = CreateBlockText()
        CreateIcons()
        CreateDivider()
        PrepareNextLine()
        mblnContinuationLine = False
    End Sub

    <System.ComponentModel.Description("Get the last rendered paragraph object into the text part of the line.")> _
    Public Function LastRenderedObject() As C1.C1Preview.RenderObject
        ' Returns the object RenderAnchor placed in the spacer cell of the current line; before
        ' Initialise tTOCAnchor is Nothing and this throws.
        Return tTOCAnchor.RenderObject
    End Function

    ''' <summary>Merges row columns that contain the line text.</summary>
    <System.ComponentModel.Description("Merges row columns that contain the line text.")> _
    Public Sub MergeTextColumns()
        ' Starts the line's code cell at the column for its indent level and spans it to the
        ' column before the divider, over both rows of the line. Example: code column 4, level 2
        ' and 70 columns put the cell at column 6 with a span of 70 - 1 - 6 = 63, up to column 68.
        ' IndentLeft starts the cell one column earlier and widens the span by one.
        Dim ExtraCol As Integer
        Dim strProcedure As String = ""

        BasPrintPreviewMain.TraceLog.Log(msModuleName, "MergeTextColumns", "")
        ExtraCol = 0
        If mblnIndentLeft Then ExtraCol = 1

        Try
            ' When one column or fewer would remain, the span is left as it is.
            If miTableColCount - 1 - (miCurrentIndentLevel + miCodeTextColumnIndex) > 1 Then
                With tBlockText.Cells(miCurrentRow, miCurrentIndentLevel + miCodeTextColumnIndex - ExtraCol)
                    .SpanCols = miTableColCount - 1 - (miCurrentIndentLevel + miCodeTextColumnIndex - ExtraCol)
                End With
            End If

            tCode = tBlockText.Cells(miCurrentRow, miCurrentIndentLevel + miCodeTextColumnIndex - ExtraCol)
            ' A span of two rows covers the row pair that PrepareNextLine reserved for this line.
            tCode.SpanRows = 2
        Catch ex As Exception
            BasPrintPreviewMain.ShowErrorDialog(ex, strProcedure)
        End Try
    End Sub

    ''' <summary>Flushes the current contents of the current line and prepares the next line.</summary>
    <System.ComponentModel.Description("Flushes the current contents of the current line and prepares the next line.")> _
    Public Sub NewLine()
        AddCodeLine(objRenderParagraph)
    End Sub

    ''' <summary>Add new page to the document.</summary>
    <System.ComponentModel.Description("Add new page to the document.")> _
    Public Sub NewPage()
        ' Adds an empty object with a page break before it straight to the body, and only once a
        ' block table exists, because miCurrentRow stays 0 until then. The block table joins the
        ' body later, in FinaliseSourceCodeLines, so the break lands before the whole pending
        ' block rather than at the current line.
        Dim strProcedure As String = ""

        Try
            BasPrintPreviewMain.TraceLog.Log(msModuleName, "NewPage", "")
            If miCurrentRow > 0 Then
                Dim emp As New RenderEmpty
                emp.BreakBefore = BreakEnum.Page
                mPrintDoc.Body.Children.Add(emp)
            End If
        Catch ex As Exception
            BasPrintPreviewMain.ShowErrorDialog(ex, strProcedure)
        End Try
    End Sub

    ''' <summary>Prepare next line.</summary>
    <System.ComponentModel.Description("Prepare next line.")> _
    Private Sub PrepareNextLine()
        ' Moves to the next row pair and points the anchor, number, icon and line-end cells at it,
        ' each spanning both rows, then starts an empty paragraph and clears the wrap and closed
        ' flags.
        Dim strProcedure As String = ""

        Try
            BasPrintPreviewMain.TraceLog.Log(msModuleName, "PrepareNextLine", "")

            mblnNewLineStarted = True
            miCurrentRow += 2
            'Set the TOC anchor to the code line
            tTOCAnchor = tBlockText.Cells(miCurrentRow, miCodePageSpacerCol)
            tTOCAnchor.SpanRows = 2
            tLineNumber = tBlockText.Cells(miCurrentRow, miLineNumberColumnIndex)
            tLineNumber.SpanRows = 2
            tIcon = tBlockText.Cells(miCurrentRow, miIconColumnIndex)
            tIcon.SpanRows = 2
            tLineEnd = tBlockText.Cells(miCurrentRow, miTableColCount - 1)
            tLineEnd.SpanRows = 2

            With tBlockText.Rows(miCurrentRow)
                .Style.TextAlignVert = AlignVertEnum.Top
            End With

            ' Shading: rows where (row - 1) Mod 4 = 0, such as 5 and 9, get a faint white, while
            ' rows 3, 7 and 11 get AlternativeLineColor at the set alpha, so shading alternates
            ' line by line. Choosing Transparent or White turns shading off.
            If AlternativeLineColor = Color.Transparent Or AlternativeLineColor = Color.White Then
                tBlockText.Rows(miCurrentRow).Style.BackColor = System.Drawing.Color.Transparent
                tBlockText.Rows(miCurrentRow + 1).Style.BackColor = System.Drawing.Color.Transparent
            Else
                If (miCurrentRow - 1) Mod 4 = 0 Then
                    tBlockText.Rows(miCurrentRow).Style.BackColor = Color.FromArgb(30, Color.White)
                    tBlockText.Rows(miCurrentRow + 1).Style.BackColor = Color.FromArgb(30, Color.White)
                Else
                    tBlockText.Rows(miCurrentRow).Style.BackColor = Color.FromArgb(AlternativeLineColorAlphaBlend, AlternativeLineColor)
                    tBlockText.Rows(miCurrentRow + 1).Style.BackColor = Color.FromArgb(AlternativeLineColorAlphaBlend, AlternativeLineColor)
                End If
            End If

            objRenderParagraph = New C1.C1Preview.RenderParagraph()
            mblnNeedToWrap = False
            mblnIsClosedOutline = False
        Catch ex As Exception
            BasPrintPreviewMain.ShowErrorDialog(ex, strProcedure)
        End Try
    End Sub

    ''' <summary>Inserts a rendered image into the page.</summary>
    Public Sub RenderImageInTextArea(ByVal Filename As String)
        ' Replaces the content of tCode, the code cell of the line most recently committed by
        ' AddCodeLine, with the image. If no line has been committed yet, tCode is Nothing and the
        ' error goes to the dialog.
        Dim strProcedure As String = ""

        Try
            BasPrintPreviewMain.TraceLog.Log(msModuleName, "RenderImage", "")
            Dim ra As New C1.C1Preview.RenderArea
            Dim img As New C1.C1Preview.RenderImage

            img.Image = Image.FromFile(Filename)
            img.Style.FlowAlignChildren = C1.C1Preview.FlowAlignEnum.Far
            ra.Children.Add(img)
            tCode.RenderObject = ra
        Catch ex As Exception
            BasPrintPreviewMain.ShowErrorDialog(ex, strProcedure)
        End Try
    End Sub

    Public Sub RenderOutlineMarker()
        ' Uses the kind that UpdateOutlineState stored for the current line.
        RenderOutlineMarker(CurrentOutlineKind)
    End Sub

    ''' <summary>Render Outline marker.</summary>
    <System.ComponentModel.Description("Render Outline marker.")> _
    Public Sub RenderOutlineMarker(ByVal OutlineKind As BasPrintPreviewMain.enOutlineKind)
        ' Places a clone of the matching template in the icon cell, so each line has its own
        ' object; None leaves the cell untouched. isClosedOutline follows the kind and is True
        ' only for Closed.
        Dim strProcedure As String = ""

        Try
            BasPrintPreviewMain.TraceLog.Log(msModuleName, "RenderOutlineMarker", "")
            If rndOutlineMarkerIsClosed Is Nothing Then
                CreateIcons()
            End If

            'Need to render an Outline marker here
            Select Case OutlineKind
                Case BasPrintPreviewMain.enOutlineKind.Connection
                    tIcon.RenderObject = rndOutlineMarkerConnection.Clone()
                    isClosedOutline = False

                Case BasPrintPreviewMain.enOutlineKind.Open
                    tIcon.RenderObject = rndOutlineMarker.Clone()
                    isClosedOutline = False

                Case BasPrintPreviewMain.enOutlineKind.Closed
                    tIcon.RenderObject = rndOutlineMarkerIsClosed.Clone()
                    isClosedOutline = True

                Case BasPrintPreviewMain.enOutlineKind.End
                    tIcon.RenderObject = rndOutlineMarkerEndOutline.Clone()
                    isClosedOutline = False

                Case BasPrintPreviewMain.enOutlineKind.None

            End Select
        Catch ex As Exception
            BasPrintPreviewMain.ShowErrorDialog(ex, strProcedure)
        End Try
    End Sub

    Public Sub SetRowGroupPageSplitBehaviour(ByVal StartRowIndex As Integer, ByVal EndRowIndex As Integer, ByVal SplitBehaviour As C1.C1Preview.SplitBehaviorEnum)
        ' The group covers EndRowIndex - StartRowIndex - 1 rows from StartRowIndex, so 3 and 9
        ' give rows 3 to 7. Nothing happens when no block exists or when EndRowIndex exceeds the
        ' row count.
        If Not tBlockText Is Nothing Then
            If EndRowIndex <= tBlockText.Rows.Count Then
                tBlockText.RowGroups(StartRowIndex, EndRowIndex - StartRowIndex - 1).SplitBehavior = SplitBehaviour
            End If
        End If
    End Sub

    ''' <summary>On returning from this routine, the next line rendered from the source
    ''' code file will be rendered on a new, empty page.</summary>
    Public Sub StartCurrentTextOnNewPage()
        ' Builds the block if needed, then flags the current paragraph to start a page; the flag
        ' travels with the paragraph into its code cell when the line is committed.
        If objRenderParagraph Is Nothing Then
            Initialise()
        End If

        objRenderParagraph.BreakBefore = BreakEnum.Page
    End Sub

    ''' <summary>VB method to ensure that the memory used by the rendered pages is immediately
    ''' released back to the operating system.</summary>
    Public Overloads Sub Dispose() Implements IDisposable.Dispose
        ' Runs the release once and tells the garbage collector no finalizer call is needed for
        ' this object.
        Dispose(True)

        GC.SuppressFinalize(Me)
    End Sub

    ''' <summary>Release the memory used in objects that are referenced by this class.</summary>
    Protected Overridable Overloads Sub Dispose(ByVal disposing As Boolean)
        ' disposedValue makes later calls skip the release.
        If Not Me.disposedValue Then
            If disposing Then
                rndConnectingLines = Nothing
            End If
        End If

        Me.disposedValue = True
    End Sub

#End Region

    Public Property ContinuationLine As Boolean
        Get
            Return mblnContinuationLine
        End Get
        Set(value As Boolean)
            ' Lets callers clear the continuation flag that AppendText sets on a wrap; AddCodeLine
            ' does not clear it.
            mblnContinuationLine = value
        End Set
    End Property

#Region "Options for RenderSourceCode"

    '''<summary>Whether to display code hidden in outline collapses or not.</summary>
    Private mblnOutputCodeInClosedOutlines As Boolean

    ''' <summary>Whether to display code hidden in outline collapses or not.</summary>
    Public Property OutputCodeInClosedOutlines As Boolean
        Get
            ' Read by IsOutlineHidden; when True, collapsed outlines are never treated as hidden.
            Return mblnOutputCodeInClosedOutlines
        End Get
        Set(value As Boolean)
            mblnOutputCodeInClosedOutlines = value
        End Set
    End Property

#End Region

End Class 'S1RenderSourceCode
End Namespace
