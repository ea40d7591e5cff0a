' Builds a printable document on the C1 preview engine, sets its page defaults and keeps caches of
' text styles made from font settings. The constructors fix paper, margins, units and tag
' brackets. The two-argument constructor also builds the style caches through SetStyles. SetStyles
' and AddStyle fill two keyed collections: one by font role and one by a font, size, colour and
' weight key. The getStyle overloads read these caches, so styles must be loaded before header,
' footer or text code asks for them. TranslateColor turns the colour strings of the font items
' into colours for every style built here.
Imports System.Windows.Forms
Imports System.Drawing
Imports System.Drawing.Printing
Imports C1.C1Preview

Imports BelveNex.Outlines

Namespace BelveNex.PrintPreview
    ''' <summary>
    ''' Represents a Star printing object
    ''' </summary>
    Public Class S1PrintDocument
        Inherits C1PrintDocument

#Region " members "

        Private _IsEmpty As Boolean
        Private _Printer As String
        Private _Reserved As Boolean
        Private _roLineNumber As C1.C1Preview.RenderObject

#End Region


#Region " constructors "

        ''' <summary>
        ''' Sets up a document with default page settings and no styles. Call SetStyles before any
        ''' getStyle lookup, or each lookup returns Nothing.
        ''' </summary>
        Public Sub New()
            MyBase.New()
            ' Each margin gets a Unit built from the number 2000, written as 1000 * 2, with no
            ' unit type named in the call.
            With MyBase.PageLayouts.Default.PageSettings
                .Color = True
                .Landscape = False
                .PaperKind = Printing.PaperKind.Letter
                .BottomMargin = New C1.C1Preview.Unit(1000 * 2)
                .LeftMargin = New C1.C1Preview.Unit(1000 * 2)
                .RightMargin = New C1.C1Preview.Unit(1000 * 2)
                .TopMargin = New C1.C1Preview.Unit(1000 * 2)
            End With

            MyBase.AllowNonReflowableDocs = True
            MyBase.PageLayouts.PrintFooterOnFirstPage = True
            MyBase.PageLayouts.PrintHeaderOnFirstPage = True

            ' Square brackets become the tag delimiters, so header and footer text can carry tags
            ' written inside [ and ].
            MyBase.TagOpenParen = "["
            MyBase.TagCloseParen = "]"
            MyBase.ResolvedUnit = UnitTypeEnum.Twip
            MyBase.DefaultUnit = UnitTypeEnum.Twip
            ' These two settings are Shared members of C1PrintDocument, so assigning them here
            ' changes them for every document in the process, not only this one.
            C1.C1Preview.C1PrintDocument.UsePrinterForDefaultPageSettings = True
            C1.C1Preview.C1PrintDocument.MeasurementDevice = C1.C1Preview.MeasurementDeviceEnum.Screen
            ' Only the IsEmpty property reads this flag, and nothing else in this class changes it
            ' after construction.
            Me.IsEmpty = True
        End Sub

        ''' <summary>
        ''' Matches the parameterless constructor and then builds the style caches from Fonts. When
        ''' StartOnOddPage is set, it puts a placeholder page at the front of the body.
        ''' </summary>
        Public Sub New(Fonts As clsFonts, StartOnOddPage As Boolean)
            MyBase.New()
            With MyBase.PageLayouts.Default.PageSettings
                .Color = True
                .Landscape = False
                .PaperKind = Printing.PaperKind.Letter
                .BottomMargin = New C1.C1Preview.Unit(1000 * 2)
                .LeftMargin = New C1.C1Preview.Unit(1000 * 2)
                .RightMargin = New C1.C1Preview.Unit(1000 * 2)
                .TopMargin = New C1.C1Preview.Unit(1000 * 2)
            End With

            MyBase.AllowNonReflowableDocs = True
            MyBase.PageLayouts.PrintFooterOnFirstPage = True
            MyBase.PageLayouts.PrintHeaderOnFirstPage = True

            MyBase.TagOpenParen = "["
            MyBase.TagCloseParen = "]"
            MyBase.ResolvedUnit = UnitTypeEnum.Twip
            MyBase.DefaultUnit = UnitTypeEnum.Twip
            C1.C1Preview.C1PrintDocument.UsePrinterForDefaultPageSettings = True
            C1.C1Preview.C1PrintDocument.MeasurementDevice = C1.C1Preview.MeasurementDeviceEnum.Screen
            ' The styles are built before the placeholder page is inserted, and before any caller
            ' can ask for a header or footer style.
            SetStyles(Fonts)
            Me.IsEmpty = True
            If StartOnOddPage Then CreateEmptyPage()
        End Sub

#End Region

#Region " private/local methods "
        ''' <summary>
        ''' Puts two objects at the front of the body, ahead of anything already there. Each Insert
        ''' uses index 0, so roText ends up first and the plain RenderEmpty second.
        ''' </summary>
        Private Sub CreateEmptyPage()
            Dim roText As RenderEmpty

            roText = New RenderEmpty
            ' Stores the marker string as this object's resolved script; the empty object itself
            ' draws nothing.
            roText.ObjectResolvedScript = "EMPTY_PAGE_PLACE_HOLDER"


            MyBase.Body.Children.Insert(0, New RenderEmpty)
            MyBase.Body.Children.Insert(0, roText)
        End Sub


#End Region

#Region " public properties and methods "

        <System.ComponentModel.Description("Returns or sets the color mode on color printers.")> _
        Public Property ColorMode() As Boolean
            Get
                Return MyBase.PageLayout.PageSettings.Color
            End Get
            Set(value As Boolean)
                MyBase.PageLayout.PageSettings.Color = value
            End Set
        End Property

        <System.ComponentModel.Description("Returns the width of a string in twips.")> _
        Public Function CharWidth(ByVal TextStyle As Style) As Double
            Dim renCharMetrix As C1.C1Preview.RenderText
            Dim sizCharMetrix As C1.C1Preview.SizeD
            Dim moStringFormat As System.Drawing.StringFormat

            moStringFormat = StringFormat.GenericTypographic
            Try
                renCharMetrix = New C1.C1Preview.RenderText("W", TextStyle)

                ' The text object is added to the body for the measurement so that it takes its
                ' style from the document. It is removed at once so that it never prints.
                MyBase.Body.Children.Add(renCharMetrix)

                sizCharMetrix = renCharMetrix.CalcSize(New C1.C1Preview.Unit("1in"), New C1.C1Preview.Unit("1in"))

                MyBase.Body.Children.Remove(renCharMetrix)

                renCharMetrix = Nothing

                CharWidth = sizCharMetrix.Width

            Catch ex As Exception
                MsgBox("PrintDocument.CharWidth: " & ex.ToString, MsgBoxStyle.Exclamation)
            End Try

        End Function

        <System.ComponentModel.Description("Returns the width of a string in twips.")> _
        Public Function CalcText(ByVal Text As String, ByVal TextStyle As Style) As Double
            Dim renWord As C1.C1Preview.RenderText
            Dim renCharMetrix As C1.C1Preview.RenderText
            Dim sizWord As C1.C1Preview.SizeD
            Dim sizCharMetrix As C1.C1Preview.SizeD
            Dim moStringFormat As System.Drawing.StringFormat

            moStringFormat = StringFormat.GenericTypographic
            Try
                renWord = New C1.C1Preview.RenderText(Text, TextStyle)
                renCharMetrix = New C1.C1Preview.RenderText("W", TextStyle)

                MyBase.Body.Children.Add(renWord)
                MyBase.Body.Children.Add(renCharMetrix)

                sizWord = renWord.CalcSize(New C1.C1Preview.Unit("1in"), New C1.C1Preview.Unit("1in"))
                sizCharMetrix = renCharMetrix.CalcSize(New C1.C1Preview.Unit("1in"), New C1.C1Preview.Unit("1in"))

                MyBase.Body.Children.Remove(renWord)
                MyBase.Body.Children.Remove(renCharMetrix)

                renWord = Nothing
                renCharMetrix = Nothing

                CalcText = sizWord.Width

            Catch ex As Exception
                MsgBox("PrintDocument.CalcText: " & Text & vbCrLf & ex.ToString, MsgBoxStyle.Exclamation)
            End Try

        End Function


        ''' <summary>
        ''' Holds a flag that both constructors set to True. No other code in this class reads or
        ''' changes it.
        ''' </summary>
        Public Property IsEmpty() As Boolean
            Get
                Return _IsEmpty
            End Get
            Set(value As Boolean)
                _IsEmpty = value
            End Set
        End Property

        <System.ComponentModel.Browsable(False)> _
        <System.ComponentModel.Description("Returns or sets the paper orientation.")> _
        <System.ComponentModel.DefaultValue(False)> _
        Public Property Landscape() As Boolean
            Get
                Return MyBase.PageLayout.PageSettings.Landscape
            End Get
            Set(value As Boolean)
                MyBase.PageLayout.PageSettings.Landscape = value
            End Set
        End Property

        <System.ComponentModel.Description("Returns or sets the Bottom margin, in twips.")> _
        Public Property MarginBottom() As C1.C1Preview.Unit
            Get
                Return MyBase.PageLayout.PageSettings.BottomMargin
            End Get
            Set(value As C1.C1Preview.Unit)
                MyBase.PageLayout.PageSettings.BottomMargin = value
            End Set
        End Property

        <System.ComponentModel.Description("Returns or sets the left margin, in twips.")> _
        Public Property MarginLeft() As C1.C1Preview.Unit
            Get
                Return MyBase.PageLayout.PageSettings.LeftMargin
            End Get
            Set(value As C1.C1Preview.Unit)
                MyBase.PageLayout.PageSettings.LeftMargin = value
            End Set
        End Property
        <System.ComponentModel.Description("Returns or sets the right margin, in twips.")> _
        Public Property MarginRight() As C1.C1Preview.Unit
            Get
                Return MyBase.PageLayout.PageSettings.RightMargin
            End Get
            Set(value As C1.C1Preview.Unit)
                MyBase.PageLayout.PageSettings.RightMargin = value
            End Set
        End Property
        <System.ComponentModel.Description("Returns or sets the Top margin, in twips.")> _
        Public Property MarginTop() As C1.C1Preview.Unit
            Get
                Return MyBase.PageLayout.PageSettings.TopMargin
            End Get
            Set(value As C1.C1Preview.Unit)
                MyBase.PageLayout.PageSettings.TopMargin = value
            End Set
        End Property

        <System.ComponentModel.Description("Returns whether a given page size is available on the current printer.")> _
        Public Property PaperKind() As Printing.PaperKind
            Get
                Return MyBase.PageLayout.PageSettings.PaperKind
            End Get
            Set(value As Printing.PaperKind)
                MyBase.PageLayout.PageSettings.PaperKind = value
            End Set
        End Property

        <System.ComponentModel.Description("Get/set the name of the current printer.")> _
        Public Property Printer() As String
            Get
                Return _Printer
            End Get
            Set(value As String)
                _Printer = value
            End Set
        End Property

        <System.ComponentModel.Description("Returns a list of installed printers.")> _
        Public ReadOnly Property Printers() As Collection
            Get
                Dim colPrinters As Collection
                Dim intIndex As Integer
                Dim strPrinter As String

                colPrinters = New Collection

                For intIndex = 0 To System.Drawing.Printing.PrinterSettings.InstalledPrinters.Count - 1
                    strPrinter = System.Drawing.Printing.PrinterSettings.InstalledPrinters(intIndex)
                    colPrinters.Add(strPrinter, strPrinter)
                Next

                Return colPrinters
            End Get
        End Property

        <System.ComponentModel.Description("Returns true if c1Printer is ready for use.")> _
        Public ReadOnly Property Ready() As Boolean
            Get
                ' True only while the engine reports Dormant, which means it is not busy
                ' generating the document.
                Return MyBase.BusyState = BusyStateEnum.Dormant
            End Get
        End Property

        Public Property Reserved() As Boolean
            Get
                Return _Reserved
            End Get
            Set(value As Boolean)
                _Reserved = value
            End Set
        End Property

        Public Property roLineNumber() As C1.C1Preview.RenderObject
            Get
                Return _roLineNumber
            End Get
            Set(value As C1.C1Preview.RenderObject)
                _roLineNumber = value
            End Set
        End Property

        <System.ComponentModel.Description("Returns or sets the color used to print text.")> _
        Public Property TextColor() As Drawing.Color
            Get
                Return MyBase.Style.TextColor
            End Get
            Set(value As Drawing.Color)
                MyBase.Style.TextColor = value
            End Set
        End Property

        ''' <summary>
        ''' Maps a font role name, such as a token name from the font settings, to its style.
        ''' AddStyle replaces an existing entry with the same role, and getStyle(enFonts) reads it.
        ''' VB Collection keys ignore case, so upper-case lookups find mixed-case keys.
        ''' </summary>
        Friend _fontStyles As New Collection
        ''' <summary>
        ''' Maps an upper-cased appearance key of font name, size, text colour name, back colour
        ''' name and bold flag to a style. Only the first style that produces a given key is kept.
        ''' For example, Arial at size 9, black on transparent, not bold, gives
        ''' "ARIAL|9|BLACK|TRANSPARENT|FALSE".
        ''' </summary>
        Dim colStyles As New Collection

        ''' <summary>
        ''' Loads the file only when no dictionary entry has this key, so the first image registered
        ''' under a key wins.
        ''' </summary>
        Public Sub AddImage(key As String, ByVal filename As String)
            ' verify filename and image exist
            If MyBase.Dictionary.IndexOfName(key) < 0 Then
                MyBase.Dictionary.Add( _
                    New C1.C1Preview.DictionaryImage(key, Image.FromFile(filename)))
            End If
        End Sub

        ''' <summary>
        ''' Same rule as the file overload: a key that is already present keeps its image, and the
        ''' image passed in is ignored.
        ''' </summary>
        Public Sub AddImage(key As String, ByVal image As Image)
            If MyBase.Dictionary.IndexOfName(key) < 0 Then
                MyBase.Dictionary.Add( _
                      New DictionaryImage(key, image))
            End If
        End Sub

        ''' <summary>
        ''' Creates a new child style from one font item and registers it under the item's role and
        ''' its appearance key. Each call adds a child style, even when both keys already exist.
        ''' </summary>
        Public Sub AddStyle(ByVal objFontItem As clsFontItem, ByVal ColorMode As Boolean)

            Dim strFunction As String = ""

            Dim sty As C1.C1Preview.Style
            Dim strStyle As String
            Try

                sty = MyBase.Style.Children.Add
                With sty
                    .FontName = objFontItem.Name
                    .FontSize = objFontItem.Size
                    .FontItalic = objFontItem.Italic
                    .FontBold = objFontItem.Bold
                    .FontUnderline = objFontItem.Underline

                    ' Only the exact string "Transparent" skips TranslateColor; any other
                    ' background string goes through it.
                    If objFontItem.Background = "Transparent" Then
                        .BackColor = Color.Transparent
                    Else
                        .BackColor = TranslateColor(objFontItem.Background)
                    End If
                    .TextColor = TranslateColor(objFontItem.Foreground)

                    ' White and transparent backgrounds share one cache key, because white is
                    ' always stored as transparent. Monochrome mode then overrides both colours.
                    If .BackColor = Color.White Then .BackColor = Color.Transparent
                    If ColorMode = False Then
                        .TextColor = Color.Black
                        .BackColor = Color.Transparent
                    End If
                End With

                ' A role registered again points to the newest style, while colStyles below keeps
                ' the older style for an appearance key it already has.
                If _fontStyles.Contains(objFontItem.FontFor) Then
                    _fontStyles.Remove(objFontItem.FontFor)
                End If
                _fontStyles.Add(sty, objFontItem.FontFor)

                strStyle = String.Format("{0}|{1}|{2}|{3}|{4}", sty.FontName, sty.FontSize, sty.TextColor.Name, sty.BackColor.Name, sty.FontBold).ToUpper()

                If Not colStyles.Contains(strStyle) Then
                    colStyles.Add(sty, strStyle)
                End If

            Catch ex As Exception
                BasPrintPreviewMain.ShowErrorDialog(ex, strFunction)
            End Try
        End Sub

        ''' <summary>
        ''' Splits Text on '|' into left, centre and right cells, for example "Left|Middle|Right".
        ''' Text that does not split into exactly three parts gives an empty one-row, three-column
        ''' table with no footer style.
        ''' </summary>
        Private Function createFooter(ByVal Text As String, ByVal cssFooter As Style) As RenderTable
            Dim Table As New C1.C1Preview.RenderTable(1, 3)
            Dim value As String() = Text.Split(New Char() {"|"c})

            If value.Length = 3 Then
                Table.Cells(0, 0).Text = value(0)
                Table.Cells(0, 1).Text = value(1)
                Table.Cells(0, 2).Text = value(2)

                Table.Cells(0, 0).Style.TextAlignHorz = C1.C1Preview.AlignHorzEnum.Left
                Table.Cells(0, 1).Style.TextAlignHorz = C1.C1Preview.AlignHorzEnum.Center
                Table.Cells(0, 2).Style.TextAlignHorz = C1.C1Preview.AlignHorzEnum.Right

                Table.Style.Parent = cssFooter
                Table.Style.AmbientParent = cssFooter

                ' When all three parts are empty, as with "||", the footer gets no rule line above
                ' it and no extra spacing.
                If Text.Trim() = "||" Then
                Else
                    Table.Style.Borders.Top = New _
                        LineDef(New Unit("2pt"), Color.DarkGray)
                    Table.Style.Spacing.Top = New Unit("0.3cm")
                End If
            End If

            createFooter = Table

        End Function

        ''' <summary>
        ''' Uses the same three-part '|' format as createFooter. With exactly three parts it applies
        ''' the header style and always draws a 2pt dark grey rule below, with 0.3 cm spacing.
        ''' </summary>
        Private Function createHeader(ByVal Text As String, ByVal cssHeader As Style) As RenderTable
            Dim Table As New C1.C1Preview.RenderTable(1, 3)
            Table = New C1.C1Preview.RenderTable(1, 2)
            Dim value As String() = Text.Split(New Char() {"|"c})

            If value.Length = 3 Then
                Table.Cells(0, 0).Text = value(0)
                Table.Cells(0, 1).Text = value(1)
                Table.Cells(0, 2).Text = value(2)

                Table.Cells(0, 0).Style.TextAlignHorz = C1.C1Preview.AlignHorzEnum.Left
                Table.Cells(0, 1).Style.TextAlignHorz = C1.C1Preview.AlignHorzEnum.Center
                Table.Cells(0, 2).Style.TextAlignHorz = C1.C1Preview.AlignHorzEnum.Right

                Table.Style.Parent = cssHeader
                Table.Style.AmbientParent = cssHeader

                Table.Style.Borders.Bottom = New _
                    LineDef(New Unit("2pt"), Color.DarkGray)
                Table.Style.Spacing.Bottom = New Unit("0.3cm")
            End If

            createHeader = Table

        End Function
        ''' <summary>
        ''' Finds a cached style by colours and weight alone. The colour strings go through the same
        ''' white-to-transparent rule as AddStyle. It returns Nothing when no cached style matches
        ''' and creates no style.
        ''' </summary>
        Public Function getStyle(ByVal Foreground As String, ByVal Background As String, ByVal Bold As Boolean, ByVal ColorMode As Boolean) As C1.C1Preview.Style
            Dim strFunction As String = ""

            getStyle = Nothing
            Try
                Dim strStyle As String

                ' In monochrome mode the colours passed in are ignored, so every lookup becomes
                ' black on transparent.
                If Not ColorMode Then
                    Foreground = System.Drawing.Color.Black.Name
                    Background = System.Drawing.Color.Transparent.Name
                End If

                If Background = "Default" Then
                    Background = "Transparent"
                End If

                ' The cache keys name the colours as TranslateColor gives them, with a white
                ' background stored as transparent.
                Dim clrBack As Color = TranslateColor(Background)
                If clrBack = Color.White Then clrBack = Color.Transparent
                Foreground = TranslateColor(Foreground).Name
                Background = clrBack.Name

                strStyle = String.Format("{0}|{1}|{2}", Foreground, Background, Bold).ToUpper.Replace("#", "")

                strFunction = String.Format("getStyle({0}) ", strStyle)
                ' The cache keys begin with a font and a size, which this overload is not given: the
                ' first cached style with these colours and weight supplies them.
                For Each sty As C1.C1Preview.Style In colStyles
                    ' The test compares this style's colours and weight with the three-part key.
                    ' For example, "BLUE|TRANSPARENT|FALSE" matching an Arial 9 style becomes
                    ' "ARIAL|9|BLUE|TRANSPARENT|FALSE". With no match the key stays three-part,
                    ' and the Contains test below fails.
                    If String.Format("{0}|{1}|{2}", sty.TextColor.Name, sty.BackColor.Name, sty.FontBold).ToUpper() = strStyle Then
                        strStyle = String.Format("{0}|{1}|{2}", sty.FontName, sty.FontSize, strStyle).ToUpper()
                        Exit For
                    End If
                Next
                If colStyles.Contains(strStyle) Then
                    getStyle = colStyles(strStyle)
                End If

            Catch ex As Exception
                BasPrintPreviewMain.ShowErrorDialog(ex, strFunction)

            End Try

        End Function

        ''' <summary>
        ''' Builds the full five-part key for a font item, returns the cached style, and adds one
        ''' through AddStyle on a miss. In monochrome mode it overwrites the caller's Foreground and
        ''' Background with black and transparent before building the key.
        ''' </summary>
        Public Function getStyle(ByVal objFontItem As clsFontItem, ByVal ColorMode As Boolean) As C1.C1Preview.Style
            Dim strFunction As String = ""

            getStyle = Nothing
            Try
                Dim strStyle As String

                If Not ColorMode Then
                    objFontItem.Foreground = System.Drawing.Color.Black.Name
                    objFontItem.Background = System.Drawing.Color.Transparent.Name
                End If

                Dim clrFore As Color = TranslateColor(objFontItem.Foreground)
                Dim clrBack As Color = Color.Transparent
                ' A background of exactly "Transparent" stays transparent, and a white one also
                ' becomes transparent, which matches the key AddStyle stores.
                If objFontItem.Background <> "Transparent" Then clrBack = TranslateColor(objFontItem.Background)
                If clrBack = Color.White Then clrBack = Color.Transparent

                strStyle = String.Format("{0}|{1}|{2}|{3}|{4}", objFontItem.Name, objFontItem.Size, clrFore.Name, clrBack.Name, objFontItem.Bold).ToUpper.Replace("#", "")

                strFunction = String.Format("getStyle({0}) ", strStyle)
                If colStyles.Contains(strStyle) Then
                    getStyle = colStyles(strStyle)
                Else
                    AddStyle(objFontItem, ColorMode)
                    ' Reads the entry that AddStyle just registered. If the keys differ, the
                    ' indexer throws and the error dialog reports the key held in strFunction.
                    getStyle = colStyles(strStyle)
                End If
            Catch ex As Exception
                BasPrintPreviewMain.ShowErrorDialog(ex, strFunction)
            End Try
        End Function
        ''' <summary>
        ''' Looks up a style by role name, the upper-cased enum name. It falls back from
        ''' TOKEN_SOURCE_CODE to TOKEN_RESERVED and from TOKEN_EXPRESSION to TOKEN_COMMENT, and
        ''' shows a message box when nothing is found.
        ''' </summary>
        Public Function getStyle(ByVal StyleId As enFonts) As C1.C1Preview.Style
            Dim strFunction As String = ""

            getStyle = Nothing
            Try
                Dim strName As String = System.Enum.GetName(GetType(enFonts), StyleId).ToUpper(BasPrintPreviewMain.EnglishCulture)
                Try
                    ' A missing key makes the Collection indexer throw. The empty Catch turns that
                    ' into Nothing so the fallbacks can run.
                    getStyle = _fontStyles(strName)
                Catch
                End Try
                If getStyle Is Nothing Then
                    If strName = "TOKEN_SOURCE_CODE" Then
                        strName = "TOKEN_RESERVED"
                        ' The fallback lookups are not guarded by the inner Try, so a missing
                        ' fallback role goes to the outer Catch and its error dialog, then to the
                        ' message below.
                        getStyle = _fontStyles(strName)
                    ElseIf strName = "TOKEN_EXPRESSION" Then
                        strName = "TOKEN_COMMENT"
                        getStyle = _fontStyles(strName)
                    End If
                End If

            Catch ex As Exception
                BasPrintPreviewMain.ShowErrorDialog(ex, strFunction)
            End Try
            If getStyle Is Nothing Then
                MsgBox(String.Format("Style '{0}' not found.", StyleId), MsgBoxStyle.Exclamation)
            End If
        End Function

        <System.ComponentModel.Description("Get the list of installed printers.")> _
        Public Function InstalledPrinters() As Collection
            Dim intIndex As Integer
            Dim strPrinter As String

            InstalledPrinters = New Collection

            For intIndex = 0 To System.Drawing.Printing.PrinterSettings.InstalledPrinters.Count - 1
                strPrinter = System.Drawing.Printing.PrinterSettings.InstalledPrinters(intIndex)
                InstalledPrinters.Add(strPrinter, strPrinter)
            Next

        End Function

        <System.ComponentModel.Description("Get the list of papersizes supported by the installed current printer.")> _
        Public Function PaperSizes(ByVal PrinterName As String) As Collection
            Dim objDoc As New Printing.PrintDocument
            Dim prSet As New Printing.PrinterSettings
            Dim sDefaultPrinter As String = ""
            Dim paperSize As PaperSize

            PaperSizes = New Collection

            prSet.PrinterName = PrinterName
            If prSet.IsValid Then
                For Each paperSize In prSet.PaperSizes
                    If [Enum].IsDefined(paperSize.Kind.[GetType](), paperSize.Kind) Then
                        If Not PaperSizes.Contains(CStr(paperSize.RawKind)) Then
                            PaperSizes.Add(paperSize, CStr(paperSize.RawKind))
                        End If
                    End If
                Next
            End If
            objDoc.Dispose()
            prSet = Nothing
        End Function

        ''' <summary>
        ''' Sets the header and footer of the current page layout. Both take the TOKEN_Page_Header
        ''' style, so SetStyles must have loaded that role first.
        ''' </summary>
        Public Sub SetPageHeaderFooter(ByVal HeaderText As String, ByVal FooterText As String, ByVal Columns As Integer, ByVal ForceLandscape As Boolean, ByVal StartNewPage As Boolean)
            MyBase.PageLayout.PageHeader = createHeader(HeaderText, Me.getStyle(enFonts.TOKEN_Page_Header))
            MyBase.PageLayout.PageFooter = createFooter(FooterText, Me.getStyle(enFonts.TOKEN_Page_Header))
            ' Adds one column definition per loop pass to the current layout. Calling this twice
            ' adds the columns again instead of replacing them.
            For i As Integer = 1 To Columns
                MyBase.PageLayout.Columns.Add()
            Next
            ' This can only turn landscape on; a False argument leaves the current orientation
            ' unchanged.
            If ForceLandscape Then MyBase.PageLayout.PageSettings.Landscape = True

        End Sub
        ''' <summary>
        ''' Rebuilds both style caches and the document's child styles from the current font items
        ''' of objFonts. Styles handed out before this call are no longer in the caches.
        ''' </summary>
        Public Sub SetStyles(ByVal objFonts As clsFonts)

            Dim strFunction As String = ""

            Dim deEntry As IDictionaryEnumerator = Nothing

            Dim objFontItem As clsFontItem
            strFunction = ""
            Dim cssFontItems As clsFontItems = objFonts.CurrentFontItems
            Dim objDefaultFontItem As clsFontItem
            Dim objRemark As clsFontItem
            Dim sty As C1.C1Preview.Style
            Dim strStyle As String

            deEntry = cssFontItems.Keys.GetEnumerator

            Try

                _fontStyles.Clear()
                colStyles.Clear()
                MyBase.Style.Children.Clear()
                objDefaultFontItem = cssFontItems(System.Enum.GetName(GetType(enFonts), enFonts.TOKEN_Source_Code).ToUpper(BasPrintPreviewMain.EnglishCulture))
                ' The remark item supplies the replacement text colour in the light-blue mode
                ' below. The key is looked up in mixed case.
                objRemark = cssFontItems("TOKEN_Remark")

                While deEntry.MoveNext()
                    objFontItem = cssFontItems(deEntry.Key)
                    sty = MyBase.Style.Children.Add
                    With sty
                        .FontName = objFontItem.Name
                        .FontSize = objFontItem.Size
                        .FontItalic = objFontItem.Italic
                        .FontBold = objFontItem.Bold
                        .FontUnderline = objFontItem.Underline

                        If objFontItem.Background = "Transparent" Then
                            .BackColor = Color.Transparent
                        Else
                            .BackColor = TranslateColor(objFontItem.Background)
                        End If
                        ' In the light-blue mode, a background equal to one of the listed strings
                        ' is replaced by white, which the next step turns into transparent. The
                        ' first case leaves the font's own colour in place.
                        Select Case objFonts.ColorUsing
                            Case enColorUsing.TOKEN_Use_Font
                            Case enColorUsing.TOKEN_Default_Light_Blue
                                If objFontItem.Background = "#ADD8E6" _
                                Or objFontItem.Background = "#AFE1F2" _
                                Or objFontItem.Background = "226-224-255" _
                                Or objFontItem.Background = "Light_Blue" _
                                Or objFontItem.Background = "171-214-247" Then
                                    .BackColor = Color.White
                                End If
                        End Select

                        If .BackColor = Color.White Then .BackColor = Color.Transparent

                        ' The text colour is set after the background. In the light-blue mode, a
                        ' foreground equal to one of the same listed strings takes the remark
                        ' item's foreground instead.
                        .TextColor = TranslateColor(objFontItem.Foreground)

                        Select Case objFonts.ColorUsing
                            Case enColorUsing.TOKEN_Use_Font
                            Case enColorUsing.TOKEN_Default_Light_Blue
                                If objFontItem.Foreground = "#ADD8E6" _
                                Or objFontItem.Foreground = "#AFE1F2" _
                                Or objFontItem.Foreground = "226-224-255" _
                                Or objFontItem.Foreground = "Light_Blue" _
                                Or objFontItem.Foreground = "171-214-247" Then
                                    .TextColor = TranslateColor(objRemark.Foreground)
                                End If
                        End Select

                        ' Monochrome mode runs last, so it overrides every colour choice above.
                        If Not objFonts.ColorMode Then
                            .TextColor = Color.Black
                            .BackColor = Color.Transparent
                        End If

                    End With
                    ' Styles are registered under the font-items key as given. getStyle(enFonts)
                    ' still finds them by upper-case name because Collection keys ignore case.
                    _fontStyles.Add(sty, deEntry.Key)
                    strStyle = String.Format("{0}|{1}|{2}|{3}|{4}", sty.FontName, sty.FontSize, sty.TextColor.Name, sty.BackColor.Name, sty.FontBold).ToUpper()
                    If Not colStyles.Contains(strStyle) Then
                        colStyles.Add(sty, strStyle)
                    End If

                End While
            Catch ex As Exception
                BasPrintPreviewMain.ShowErrorDialog(ex, strFunction)
            End Try
        End Sub

        ''' <summary>
        ''' Turns a colour string into a Color. Numeric text is read as a Win32 colour value, text
        ''' that IsAlpha accepts as a named colour, and text starting with '#' as an HTML colour.
        ''' Anything else gives WhiteSmoke.
        ''' </summary>
        Public Function TranslateColor(ByVal Value As String) As System.Drawing.Color

            Dim strValue As String

            strValue = Value.Trim()

            If IsNumeric(Value) Then
                TranslateColor = ColorTranslator.FromWin32(CInt(strValue))
            ElseIf IsAlpha(Value) Then
                TranslateColor = Drawing.Color.FromName(strValue)
            ElseIf Value.StartsWith("#") Then
                TranslateColor = ColorTranslator.FromHtml(strValue)
            Else
                TranslateColor = System.Drawing.Color.WhiteSmoke
            End If
        End Function

#End Region

    End Class

End Namespace
