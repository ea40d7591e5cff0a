' Defines the enumerations and value-type records that carry print, layout, outline, progress and
' export settings inside the FormatCommand module. Most enums give one number several names, so a
' value stored under one name compares equal to every alias that shares its number. When such a
' value is turned back into text, .NET does not promise which of the names it returns.
' CollapseOptions is the one record with real logic: its CurrentMode property maps the scope in
' PrintWhat onto a CommandMode. CodeElementInfo and ControlProperties add properties that read and
' write their own fields under second names. Every record is a structure, so assignment copies its
' value fields, while fields holding objects still point at the same object.
Imports BelveNex.Outlines
Imports BelveNex.PrintPreview
Imports C1.Win.C1Report

Namespace App
Partial Module FormatCommand

    ''' <summary>
    ''' A default LayoutOptions has Width 0, IsVisible and IsLocked False, and Style at 0, which is
    ''' TextAlignment.None.
    ''' </summary>
    Friend Structure LayoutOptions
        Friend Width As Decimal
        Friend IsVisible As Boolean
        Friend IsLocked As Boolean
        Friend Style As FormatCommand.TextAlignment
    End Structure

    ''' <summary>
    ''' Level0 to Level9 take 0 to 9, and the language members continue from 10 upward, so no zoom
    ''' level shares a number with a language.
    ''' </summary>
    Friend Enum ZoomLevel
        Level0 = 0
        Level1 = 1
        Level2 = 2
        Level3 = 3
        Level4 = 4
        Level5 = 5
        Level6 = 6
        Level7 = 7
        Level8 = 8
        Level9 = 9
        ' The file's language (CodeElementPrinter.PrintCodeElement)
        Basic = 10
        CSharp = 11
        JSharp = 12
        Cpp = 13
    End Enum

    ''' <summary>
    ''' Style1 to Style6 take 1 to 6, with Cover holding 5 among them. The output-part values start
    ''' at 7, except None at 0, which is what a field of this type holds before anything is
    ''' assigned.
    ''' </summary>
    Friend Enum BorderStyle2
        Style1 = 1
        Style2 = 2
        Style3 = 3
        Style4 = 4
        Cover = 5
        Style6 = 6
        ' The part of the output being rendered (FormatCommand.OutputMode)
        None = 0
        Standard = 7
        Printing = 8
        Program = 9
        Template = 10
        NoLineNumbers = 11
        Body = 12
        Summary = 13
        Contents = 14
        Source = 15
        ''' <summary>
        ''' Solution_A_Parte has no number of its own: it is Body, 12, so a test against either name
        ''' matches both. Nothing takes 16 between Source (15) and Only_Project (17).
        ''' </summary>
        Solution_A_Parte = Body
        Only_Project = 17
        Preview = 18
    End Enum

    ''' <summary>
    ''' Size0 to Size17 run from 0 to 17, and the page names below reuse 0 to 12, so each page is
    ''' also a size value; for example Options equals Size8.
    ''' </summary>
    Friend Enum FontSizeOption
        Size0 = 0
        Size1 = 1
        Size2 = 2
        Size3 = 3
        Size4 = 4
        Size5 = 5
        Size6 = 6
        Size7 = 7
        Size8 = 8
        Size9 = 9
        Size10 = 10
        Size11 = 11
        Size12 = 12
        Size13 = 13
        Size14 = 14
        Size15 = 15
        Size16 = 16
        Size17 = 17
        ' The options-tree pages: each node's tag (PrintSettingsForm.PopulateControls.vb) is the page it selects
        ' (PrintSettingsForm.ListsAndTabs.vb), in the order both lists give them.
        Positioning = 0
        Display = 1
        LineNumbers = 2
        Colors = 3
        IO = 4
        Numbers = 5
        Prefixes = 6
        Style = 7
        Options = 8
        Highlights = 9
        SpecificWords = 10
        CharClasses = 11
        CharClassDefinitions = 12
        ''' <summary>
        ''' Lettertype to Kop8 repeat Positioning to CharClassDefinitions one for one, so Kop8 is
        ''' 12, the same as CharClassDefinitions. No page name reaches 13 to 17, which leaves Size13
        ''' to Size17 without a page alias.
        ''' </summary>
        Lettertype = Positioning
        MemoKleur = Display
        PageNumberInHeaderOrFooter = LineNumbers
        Titels = Colors
        Kantjes = IO
        Kop1 = Numbers
        Kop2 = Prefixes
        Kop3 = Style
        Kop4 = Options
        Kop5 = Highlights
        Kop6 = SpecificWords
        Kop7 = CharClasses
        Kop8 = CharClassDefinitions
    End Enum

    ''' <summary>
    ''' Unlike most enums here, every member has a distinct number from 0 to 22. The plain Left,
    ''' Center, Right, Top and Bottom (18 to 22) are therefore never equal to the corner or edge
    ''' positions 1 to 6.
    ''' </summary>
    Friend Enum ContentAlignment2
        None = 0
        TopLeft = 1
        TopCenter = 2
        TopRight = 3
        BottomLeft = 4
        BottomCenter = 5
        BottomRight = 6
        Custom = 7
        Appended = 8
        Solution = 9
        Project = 10
        Summary = 11
        ActualSize = 12
        Fit = 13
        ThirdOption = 14
        Landscape = 15
        Portrait = 16
        Yes = 17
        Left = 18
        Center = 19
        Right = 20
        Top = 21
        Bottom = 22
    End Enum

    ''' <summary>
    ''' Types ControlProperties.Mode; a new ControlProperties starts at None, 0.
    ''' </summary>
    Friend Enum AnchorMode
        None = 0
        First = 1
        Middle = 2
        Last = 3
        Only = 4
        Member = 5
    End Enum

    ''' <summary>
    ''' Tag1 to Tag13 share 1 to 13 with the scope names that follow, so Tag7 is the same value as
    ''' CodeElement. Custom is the only name for 14.
    ''' </summary>
    Friend Enum PrintTag
        None = 0
        Tag1 = 1
        Tag2 = 2
        Tag3 = 3
        Tag4 = 4
        Tag5 = 5
        Tag6 = 6
        Tag7 = 7
        Tag8 = 8
        Tag9 = 9
        Tag10 = 10
        Tag11 = 11
        Tag12 = 12
        Tag13 = 13
        Custom = 14
        ' A menu button's scope (AddInCommandBars.SetPrintWhat) is the scope the run reads
        ' (CodeElementPrinter.PrintDocuments): each Current... tag is its run's value.
        Solution = 1
        Selection = 2
        ActiveProject = 3
        ProjectItem = 4
        CurrentElement = 5
        SelectedElement = 6
        CodeElement = 7
        SummarySolution = 8
        SummaryProject = 9
        SelectedNodes = 10
        SelectedProject = 11
        SolutionTree = 12
        Unsupported = 13
        ''' <summary>
        ''' As numbers: CurrentSolution is 10, CurrentProject 11, CurrentProjectItem 4,
        ''' CurrentNamespace 5 and CurrentClass 6. CurrentMember and CurrentProcedure are both 7,
        ''' CurrentSolutionDetails is 1, CurrentProjectDetails is 3 and CustomSelection is 12.
        ''' </summary>
        CurrentSolution = SelectedNodes
        CurrentSelection = Selection
        CurrentProject = SelectedProject
        CurrentProjectItem = ProjectItem
        CurrentNamespace = CurrentElement
        CurrentClass = SelectedElement
        CurrentMember = CodeElement
        CurrentProcedure = CodeElement
        CurrentSolutionDetails = Solution
        CurrentProjectDetails = ActiveProject
        CustomSelection = SolutionTree
        ''' <summary>
        ''' The summary scopes resume at 15, straight after Custom.
        ''' </summary>
        SummarySelection = 15
        SummaryElement = 16
        SummaryItem = 17
        SummaryTree = 18
        SummaryNodes = 19
        SummaryCode = 20
        NoContents = 21
        NoContentsSummary = 22
        ''' <summary>
        ''' Outline (23), Summary (24) and Print (25) are the values CollapseOptions.Mode holds.
        ''' </summary>
        Outline = 23
        Summary = 24
        Print = 25
        MultiLanguage = 26
        Cpp = 27
    End Enum

    ''' <summary>
    ''' None2 is 0, the sort kinds take 1 to 6, and the element levels take 7 to 10.
    ''' </summary>
    Friend Enum SortOrder
        None2 = 0
        ByName = 1
        ByKind = 2
        ByAccess = 3
        ByLine = 4
        ByType = 5
        Custom = 6
        NamespaceLevel = 7
        TypeLevel = 8
        MethodLevel = 9
        PropertyLevel = 10
        ' The four editor colour entries: ApplyColorSetting reads entry 1 to 4 under the sub-key
        ' that UpdateEntryValue writes for the same entry.
        Primary = 1
        Secondary = 2
        Tertiary = 3
        Quaternary = 4
        Basic_Text_Editor = 1
        C_C_Plus_Plus_Text_Editor = 2
        Editor = 3
        Text_Editor = 4
        ''' <summary>
        ''' Member, Import and Region jump to 21 to 23, so 11 to 20 have no name.
        ''' </summary>
        Member = 21
        Import = 22
        Region = 23
    End Enum

    ''' <summary>
    ''' There is no zero member, so a default GridLineStyle field holds 0, which matches none of
    ''' these names.
    ''' </summary>
    Friend Enum GridLineStyle
        Solid = 1
        Dash = 2
        Dot = 3
        DashDot = 4
        Plain = 5
        Source = 6
    End Enum

    ''' <summary>
    ''' Types ExportContext.ImageMode; its default is Normal, 0.
    ''' </summary>
    Friend Enum ImageSizeMode
        Normal = 0
        Stretch = 1
        Zoom = 2
        Clip = 3
        Code = 4
    End Enum

    Friend Enum FillType
        None = 0
        Solid = 1
        Gradient = 2
        Custom = 3
    End Enum

    ''' <summary>
    ''' The enum is Integer-based, so negative members fit. Only 2, 3 and 5 have a negative partner,
    ''' and there is no 0 member, so a default field holds an unnamed value.
    ''' </summary>
    Friend Enum RotationAngle
        Step1 = 1
        Step2 = 2
        StepBack2 = -2
        Step3 = 3
        StepBack3 = -3
        Step4 = 4
        Step5 = 5
        StepBack5 = -5
        Step6 = 6
        Step7 = 7
    End Enum

    ''' <summary>
    ''' None to All take 0 to 5.
    ''' </summary>
    Friend Enum BorderSide
        None = 0
        Left = 1
        Top = 2
        Right = 3
        Bottom = 4
        All = 5
        ' The progress bars of ProgressForm: the project bar (projectItem), the project-item bar
        ' (Member) and the member bar (references); ReplaceStatus writes the status line.
        projectItem = Top
        Member = Left
        references = Right
        ReplaceStatus = Bottom
        Items = projectItem
        Projects = projectItem
        Overall = projectItem
        Main = projectItem
        Total = projectItem
        Primary = projectItem
        Contents = projectItem
        Detail = Member
        Output = Member
        Secondary = Member
        CurrentFunction = Member
        RenderSourceCodeInfo = Member
        Lines = references
        RenderCode = references
        AutoFreeMemory = references
        Both = All
        Status = ReplaceStatus
    End Enum

    ''' <summary>
    ''' Default equals None, 0. Left, Center and Right reuse Project, Assembly and Com (1 to 3), so
    ''' ImageOptions.Alignment, which has this type, stores Left as the same 1 as Project. Custom,
    ''' 4, has no alignment alias.
    ''' </summary>
    Friend Enum ReferenceKind
        None = 0
        Project = 1
        Assembly = 2
        Com = 3
        Custom = 4
        [Default] = None
        Left = Project
        Center = Assembly
        Right = Com
    End Enum

    ''' <summary>
    ''' Symbol0 to Symbol22 and Kind0 to Kind22 pair one for one. resourceCatalog takes 13 where a
    ''' Symbol13 would be, and Kind13 aliases it.
    ''' </summary>
    Friend Enum SymbolKind
        Symbol0 = 0
        Symbol1 = 1
        Symbol2 = 2
        Symbol3 = 3
        Symbol4 = 4
        Symbol5 = 5
        Symbol6 = 6
        Symbol7 = 7
        Symbol8 = 8
        Symbol9 = 9
        Symbol10 = 10
        Symbol11 = 11
        Symbol12 = 12
        resourceCatalog = 13
        Symbol14 = 14
        Symbol15 = 15
        Symbol16 = 16
        Symbol17 = 17
        Symbol18 = 18
        Symbol19 = 19
        Symbol20 = 20
        Symbol21 = 21
        Symbol22 = 22
        Kind0 = Symbol0
        Kind1 = Symbol1
        Kind2 = Symbol2
        Kind3 = Symbol3
        Kind4 = Symbol4
        Kind5 = Symbol5
        Kind6 = Symbol6
        Kind7 = Symbol7
        Kind8 = Symbol8
        Kind9 = Symbol9
        Kind10 = Symbol10
        Kind11 = Symbol11
        Kind12 = Symbol12
        Kind13 = resourceCatalog
        Kind14 = Symbol14
        Kind15 = Symbol15
        Kind16 = Symbol16
        Kind17 = Symbol17
        Kind18 = Symbol18
        Kind19 = Symbol19
        Kind20 = Symbol20
        Kind21 = Symbol21
        Kind22 = Symbol22
        ' A form's section is the one whose name its code also logs under (the same
        ' StringTable entry): PrintSettingsForm Kind8, FormatCommand Kind21, SolutionTreeLoader
        ' Kind1, TocBuilder Kind0. The other forms each take a section of their own.
        General = Kind8
        Label = Kind8
        OptionsForm = Kind8
        Errors = Kind21
        Token = Kind21
        FileMessages = Kind21
        Status = Kind1
        Warning = Kind1
        ''' <summary>
        ''' TotalQuantity is Kind0, the 0 that a default SymbolKind field holds. Kind2, Kind9,
        ''' Kind13 and Kind22 have no section name.
        ''' </summary>
        TotalQuantity = Kind0
        ChildFormName = Kind3
        About = Kind4
        ProductType = Kind5
        Caption = Kind6
        Form = Kind7
        Register = Kind10
        ErrorReport = Kind11
        SelectItemMessage = Kind12
        SolutionLoaderProgress = Kind14
        AppHandle = Kind15
        Dialog = Kind16
        Current = Kind17
        ParentForm = Kind18
        ClosableProgressForm = Kind19
        Normal = Kind20
    End Enum


    ''' <summary>
    ''' The corners take 0 to 3, and the actions continue at 4 to 6. Apart from NoAction, no action
    ''' shares a number with a corner, and a default field reads as NoAction.
    ''' </summary>
    Friend Enum Corner
        TopLeft = 0
        TopRight = 1
        BottomLeft = 2
        BottomRight = 3
        ' What a run does with its document (FormatCommand.OutputAction)
        NoAction = TopLeft
        Preview = 4
        Print = 5
        Export = 6
    End Enum

    Friend Enum Toggle
        Disabled = 0
        Enabled = 1
    End Enum

    ''' <summary>
    ''' In decimal, &amp;H809 is 2057 and &amp;H407 is 1031; Neutral, 0, is the default.
    ''' </summary>
    Friend Enum StyleFlags
        EnglishUK = &H809
        German = &H407
        Neutral = 0
    End Enum


    ''' <summary>
    ''' Inch and Millimeter alias 0 and 1. Landscape, FitToWidth and ActualSize extend the same
    ''' enum, which PrintSettings uses for Unit, Orientation and SizeMode. A default PrintSettings
    ''' therefore has all three at 0, which reads as Inches.
    ''' </summary>
    Friend Enum MeasureUnit
        Inches = 0
        Millimeters = 1
        Inch = Inches
        Millimeter = Millimeters
        Landscape = 2
        FitToWidth = 3
        ActualSize = 4
    End Enum

    Friend Enum ViewMode
        Normal = 0
        Compact = 1
        Full = 2
    End Enum

    ''' <summary>
    ''' The values fall into groups: alignments 1 to 5, the restart scopes PerItem to Restart at 6
    ''' to 9, Normal at 10, and the page scopes at 11 and 12. LayoutOptions.Style and
    ''' LineNumberOptions.Position, RestartMode and Mode all take this type.
    ''' </summary>
    Friend Enum TextAlignment
        None = 0
        Left = 1
        Center = 2
        Right = 3
        Justify = 4
        Custom = 5
        PerItem = 6
        PerFile = 7
        PerMember = 8
        Restart = 9
        Normal = 10
        CurrentPage = 11
        AllPages = 12
    End Enum

    Friend Enum DateFormat2
        Format0 = 0
        Format1 = 1
        Format2 = 2
        Format3 = 3
        Format4 = 4
        Format5 = 5
        Format6 = 6
        Format7 = 7
        Format8 = 8
        Format9 = 9
    End Enum

    Friend Enum ScaleMode
        None = 0
        FitWidth = 1
        FitPage = 2
        Custom = 3
    End Enum

    ''' <summary>
    ''' Each number from 0 to 74 appears exactly once. Because Assignment is 0, a default ItemKind
    ''' reads as Assignment rather than as an empty kind.
    ''' </summary>
    Friend Enum ItemKind
        Assignment = 0
        EndOfInput = 1
        Token2 = 2
        Token3 = 3
        Token4 = 4
        Token5 = 5
        Token6 = 6
        Token7 = 7
        Token8 = 8
        Token9 = 9
        Token10 = 10
        Token11 = 11
        Token12 = 12
        Token13 = 13
        Token14 = 14
        Token15 = 15
        Continuation = 16
        Token17 = 17
        Link2 = 18
        [Operator] = 19
        Token20 = 20
        Other = 21
        Keyword = 22
        Token23 = 23
        Token24 = 24
        Whitespace = 25
        Comment = 26
        Token27 = 27
        Token28 = 28
        Label2 = 29
        Token30 = 30
        Token31 = 31
        Token32 = 32
        EndOfItems = 33
        Token34 = 34
        Token35 = 35
        Token36 = 36
        Token37 = 37
        Token38 = 38
        Token39 = 39
        Token40 = 40
        Token41 = 41
        Token42 = 42
        Token43 = 43
        Token44 = 44
        Token45 = 45
        Token46 = 46
        Token47 = 47
        Token48 = 48
        Token49 = 49
        Token50 = 50
        Token51 = 51
        Token52 = 52
        Token53 = 53
        Token54 = 54
        Token55 = 55
        Token56 = 56
        Token57 = 57
        Token58 = 58
        Token59 = 59
        Token60 = 60
        EndBlock = 61
        Tab = 62
        Directive = 63
        Token64 = 64
        Token65 = 65
        Token66 = 66
        Token67 = 67
        LineComment = 68
        CommentMarker = 69
        StringLiteral = 70
        NumberLiteral = 71
        Identifier = 72
        Symbol = 73
        CommentText = 74
    End Enum

    ''' <summary>
    ''' Holds a HeaderLayout and a FooterLayout, each with three TextPair fields, so copying a
    ''' ColumnFormat copies all six pairs.
    ''' </summary>
    Friend Structure ColumnFormat
        Friend Header As FormatCommand.HeaderLayout
        Friend Footer As FormatCommand.FooterLayout
    End Structure

    Friend Structure ValueOption
        Friend Text As String
        Friend Enabled As Boolean
        Friend IsDefault As Boolean
    End Structure

    Friend Structure FieldLabel
        Friend Caption As String
    End Structure


    ''' <summary>
    ''' The default Color is Color.Empty, and Width and Intensity start at 0.
    ''' </summary>
    Friend Structure ColorSetting
        Friend Width As Decimal
        Friend Color As System.Drawing.Color
        Friend IsEnabled As Boolean
        Friend Intensity As Decimal
    End Structure

    Friend Structure FontEntry
        Friend Key As String
        Friend FontItem As BelveNex.PrintPreview.clsFontItem
        Friend DisplayName As String
        Friend FileName As String
        Friend IsDefault As Boolean
    End Structure

    Friend Structure NameSet
        Friend ShortName As String
        Friend FullName As String
        Friend DisplayName As String
        Friend User As String
        Friend UpgradeCode As String
        Friend Key As String
    End Structure

    ''' <summary>
    ''' A default binding has Kind None (0) and Name Nothing.
    ''' </summary>
    Friend Structure ReferenceBinding
        Friend Kind As FormatCommand.ReferenceKind
        Friend Name As String
    End Structure


    ''' <summary>
    ''' Every flag starts False in a new StateFlags.
    ''' </summary>
    Friend Structure StateFlags

        Friend IsLoaded As Boolean
        Friend IsDirty As Boolean
        Friend Enabled As Boolean
        Friend IsReadOnly As Boolean
        Friend AutoAdjust As Boolean
        Friend AllowShrink As Boolean
        Friend AllowGrow As Boolean
    End Structure


    ''' <summary>
    ''' HeaderLayout and FooterLayout have the same fields but are separate structure types. One
    ''' cannot be assigned to the other; the pairs must be copied over one by one.
    ''' </summary>
    Friend Structure HeaderLayout
        Friend Center As FormatCommand.TextPair
        Friend Left As FormatCommand.TextPair
        Friend Right As FormatCommand.TextPair
    End Structure

    Friend Structure FooterLayout
        Friend Center As FormatCommand.TextPair
        Friend Left As FormatCommand.TextPair
        Friend Right As FormatCommand.TextPair
    End Structure

    ''' <summary>
    ''' The sides are Decimal, and the unit is kept as text here, separately from
    ''' PrintSettings.Unit, which is the MeasureUnit enum.
    ''' </summary>
    Friend Structure Margins
        Friend Top As Decimal
        Friend Left As Decimal
        Friend Unit As String
        Friend Right As Decimal
        Friend Bottom As Decimal
    End Structure

    Friend Structure TextPair
        Friend Caption As String
        Friend Value As String
    End Structure

    ''' <summary>
    ''' The nested BorderPen starts as Color.Empty with width 0.
    ''' </summary>
    Friend Structure ScopedValue
        Friend IsSet As Boolean
        Friend Pen As FormatCommand.BorderPen
        Friend Enabled As Boolean
        Friend PrintAll As Boolean
    End Structure

    ''' <summary>
    ''' Width is a Short, so it cannot hold more than 32767.
    ''' </summary>
    Friend Structure BorderPen
        Friend Color As System.Drawing.Color
        Friend Width As Short
    End Structure

    Friend Structure PairFlags
        Friend HasStart As Boolean
        Friend HasEnd As Boolean
    End Structure

    ''' <summary>
    ''' The properties only read fields. To change PrintTarget, PrintMode or CurrentMode, assign
    ''' PrintWhat or Mode.
    ''' </summary>
    Friend Structure CollapseOptions
        ''' <summary>The scope a menu button sets (AddInCommandBars.SetPrintWhat).</summary>
        Friend PrintWhat As FormatCommand.PrintTag
        ''' <summary>What a run produces (Print, Outline, Summary).</summary>
        Friend Mode As FormatCommand.PrintTag

        ''' <summary>The scope the print run reads: the one the button set.</summary>
        Friend ReadOnly Property PrintTarget() As FormatCommand.PrintTag
            Get
                ' Returns PrintWhat unchanged, with no mapping.
                Return PrintWhat
            End Get
        End Property

        Friend ReadOnly Property PrintMode() As FormatCommand.PrintTag
            Get
                ' Returns Mode, a second field of the same PrintTag type that is set independently
                ' of PrintWhat.
                Return Mode
            End Get
        End Property

        ''' <summary>The scope the smart-format run reads: the button's solution, project or item, or
        ''' (Selection) its namespace, class or procedure at the caret.</summary>
        Friend ReadOnly Property CurrentMode() As FormatCommand.CommandMode
            Get
                ' The cases compare numbers. 10 gives Project, 11 gives Document, 4 gives Text,
                ' and 5, 6 and 7 give Selection. Since CurrentMember, CodeElement and Tag7 are
                ' also 7, they give Selection as well.
                Select Case PrintWhat
                    Case PrintTag.CurrentSolution : Return CommandMode.Project
                    Case PrintTag.CurrentProject : Return CommandMode.Document
                    Case PrintTag.CurrentProjectItem : Return CommandMode.Text
                    Case PrintTag.CurrentNamespace, PrintTag.CurrentClass, PrintTag.CurrentProcedure : Return CommandMode.Selection
                End Select
                ' Every other value falls through to here. That includes the default 0 (None) and
                ' CurrentSolutionDetails, which is 1, so both return Disabled.
                Return CommandMode.Disabled
            End Get
        End Property
        ''' <summary>
        ''' These four ContentAlignment2 fields start at None, 0.
        ''' </summary>
        Friend SummaryMode As FormatCommand.ContentAlignment2
        Friend ReportLayout As FormatCommand.ContentAlignment2
        Friend RootMarker As FormatCommand.ContentAlignment2
        Friend ExcludeHelpIndexes As FormatCommand.ContentAlignment2
        ''' <summary>
        ''' Both strings start as Nothing until they are assigned.
        ''' </summary>
        Friend PrintFileTypes As String
        Friend Extensions As String
        Friend Enabled As Boolean
        Friend IsEnabled As Boolean
        Friend CollapseEnabled As Boolean
        Friend CollapseRegions As Boolean
        Friend ExpandRegions As Boolean
        Friend ExpandCollapsed As Boolean
        Friend PrintCollapsed As Boolean
        Friend IsCollapsed As Boolean
        Friend ShowCollapsedBodies As Boolean
        Friend OutputCodeInClosedOutlines As Boolean
        Friend CloneTaggedCommentCollapsed As Boolean
        Friend HeadersOnly As Boolean
        Friend PrintImplementation As Boolean
        Friend KeepMembersTogether As Boolean
        Friend PrintComments As Boolean
        Friend ProcessComments As Boolean
        Friend PrintReadme As Boolean
        Friend IncludeGeneratedFiles As Boolean
        Friend CreateBookmarks As Boolean
        Friend ClipboardWarning As Boolean
        Friend CodeMenuNo As Boolean
        Friend ShowHeader As Boolean
        Friend ShowFooter As Boolean
        Friend ShowPreview As Boolean
        Friend PrintBackground As Boolean
    End Structure

    ''' <summary>
    ''' Increment is an Integer but Interval is a Decimal. All three TextAlignment fields start at
    ''' None.
    ''' </summary>
    Friend Structure LineNumberOptions
        Friend Enabled As Boolean
        Friend Increment As Integer
        Friend Interval As Decimal
        Friend Position As FormatCommand.TextAlignment
        Friend RestartMode As FormatCommand.TextAlignment
        Friend Mode As FormatCommand.TextAlignment
        Friend LineNumberWidth As Integer
        Friend isLineNumberRendered As Boolean
        Friend OutInnerText As Boolean
    End Structure

    Friend Structure TitleText
        Friend Enabled As Boolean
        Friend Title As String
        Friend DoubleSideOption As Boolean
        Friend PrintTermsAndConditions As Boolean
    End Structure

    Friend Structure TocOptions
        Friend Enabled As Boolean
        Friend IncludeProperties As Boolean
        Friend IncludeFunctions As Boolean
        Friend UseSolutionView As Boolean
    End Structure

    Friend Structure ImageOptions
        Friend ImageFolder As String
        Friend ImageAlignment As Integer
        Friend Alignment As FormatCommand.ReferenceKind
        Friend FilePath As String
        Friend OutputFolder As String
    End Structure

    Friend Structure ThemeInfo
        Friend Name As String
    End Structure

    Friend Structure PageFlags
        Friend Enabled As Boolean
        Friend Inverted As Boolean
        Friend OddPages As Boolean
        Friend EvenPages As Boolean
        Friend FoldLeft As Boolean
        Friend Stapled As Boolean
    End Structure

    Friend Structure SheetOptions
        Friend StartOnNewPage As Boolean
        Friend Landscape As Boolean
    End Structure

    ''' <summary>
    ''' SheetOptions and PageBreakOptions each have their own StartOnNewPage. PrintSettings holds
    ''' both, so Sheet.StartOnNewPage and PageBreaks.StartOnNewPage are two separate values.
    ''' </summary>
    Friend Structure PageBreakOptions
        Friend StartOnNewPage As Boolean
        Friend SummaryOnNewPage As Boolean
    End Structure

    Friend Structure GroupingOptions
        Friend GroupDocuments As Boolean
    End Structure

    Friend Structure DocumentOptions
        Friend PageSize As Boolean
    End Structure

    ''' <summary>
    ''' The properties below give second names to StartLine, EndLine, ElementKind, Element and Name,
    ''' so both names read and write the same storage. Element holds a reference, and copies of a
    ''' record share that one CodeElement.
    ''' </summary>
    Friend Structure CodeElementInfo
        Public StartLine As Integer
        Public EndLine As Integer
        Public Element As EnvDTE.CodeElement
        Public Depth As Integer
        Public ElementKind As EnvDTE.vsCMElement
        Public Name As String
        Public FullName As String
        Public Access As String
        Public Signature As String
        Public Index As Integer
        ''' <summary>
        ''' intRealStartLine is a separate field, not an alias of StartLine.
        ''' </summary>
        Public intRealStartLine As Integer
        Public intStartTextBodyPos As Integer
        Public strProjectItemName As String
        Public strDocumentName As String
        ''' <summary>
        ''' The getter and setter go straight to StartLine; setting intStartLine to 12 makes
        ''' StartLine 12. Because this is a structure, setting it on a copy, such as one read out of
        ''' a list, leaves the stored record unchanged.
        ''' </summary>
        Public Property intStartLine As Integer
            Get
                Return StartLine
            End Get
            Set(value As Integer)
                StartLine = value
            End Set
        End Property
        Public Property intEndLine As Integer
            Get
                Return EndLine
            End Get
            Set(value As Integer)
                EndLine = value
            End Set
        End Property
        ''' <summary>
        ''' Reads and writes ElementKind.
        ''' </summary>
        Public Property intCodeElementKind As EnvDTE.vsCMElement
            Get
                Return ElementKind
            End Get
            Set(value As EnvDTE.vsCMElement)
                ElementKind = value
            End Set
        End Property
        ''' <summary>
        ''' Reads and writes Element, the same reference.
        ''' </summary>
        Public Property objCodeElement As EnvDTE.CodeElement
            Get
                Return Element
            End Get
            Set(value As EnvDTE.CodeElement)
                Element = value
            End Set
        End Property
        ''' <summary>
        ''' Reads and writes Name.
        ''' </summary>
        Public Property strItemName As String
            Get
                Return Name
            End Get
            Set(value As String)
                Name = value
            End Set
        End Property
    End Structure

    Friend Structure VisibilityFlags
        Friend ShowPublic As Boolean
        Friend ShowFriend As Boolean
        Friend ShowProtected As Boolean
        Friend ShowPrivate As Boolean
    End Structure

    ''' <summary>
    ''' Nests seven other structures, so assigning a PrintSettings copies the whole tree. By default
    ''' Copies is 0 and PaperSize is 0, which is PaperKind.Custom.
    ''' </summary>
    Friend Structure PrintSettings
        Friend Visibility As FormatCommand.VisibilityFlags
        Friend Copies As Integer
        Friend PageMargins As FormatCommand.Margins
        Friend Unit As FormatCommand.MeasureUnit
        Friend PaperSize As System.Drawing.Printing.PaperKind
        Friend Orientation As FormatCommand.MeasureUnit
        Friend SizeMode As FormatCommand.MeasureUnit
        Friend Flags As FormatCommand.PageFlags
        Friend Sheet As FormatCommand.SheetOptions
        Friend PageBreaks As FormatCommand.PageBreakOptions
        Friend Grouping As FormatCommand.GroupingOptions
        Friend Document As FormatCommand.DocumentOptions
    End Structure


    ''' <summary>
    ''' Tag and Language are both typed PrintTag and start at None, 0; the strings start as Nothing.
    ''' </summary>
    Friend Structure FieldOptions
        Friend Format As String
        Friend ShowDate As Boolean
        Friend ShowTime As Boolean
        Friend ShowPage As Boolean
        Friend ShowFile As Boolean
        Friend ShowTitle As Boolean
        Friend Tag As FormatCommand.PrintTag
        Friend Alignment As FormatCommand.ContentAlignment2
        Friend UseCustom As Boolean
        Friend CustomText As String
        Friend IsBold As Boolean
        Friend ShowNumbers As Boolean
        Friend ShowHidden As Boolean
        Friend ShowBlank As Boolean
        Friend TitleFormat As String
        Friend SubtitleFormat As String
        Friend Extensions As String
        Friend ColorUsing As Integer
        Friend Language As FormatCommand.PrintTag
    End Structure

    ''' <summary>
    ''' Owner backs four properties, and StartAnchor and EndAnchor back two more. Object fields such
    ''' as Node, TreeNode and Tag are references, so copies of a record share those objects.
    ''' </summary>
    Friend Structure ControlProperties

        Public StartAnchor As C1.C1Preview.C1Anchor
        Public StartAnchorName As String
        Public Caption As String
        Public EndAnchor As C1.C1Preview.C1Anchor
        Public IsExpanded As Boolean
        Public IsSelected As Boolean
        Public Tag As Object
        Public ElementKind As EnvDTE.vsCMElement
        Public FullName As String
        Public Level As Integer
        Public IsHidden As Boolean
        Public FileName As String
        Public Mode As FormatCommand.AnchorMode
        Public Node As C1.C1Preview.OutlineNode
        Public ParentName As String
        Public Signature As String
        Public Owner As Object
        Public HasChildren As Boolean
        Public LineNumber As Integer
        Public ItemPath As String
        Public Suffix As String
        Public Enabled As Boolean
        Public SolutionLoading As Boolean
        Public ElementGroup As Integer
        Public IsCodeElement As Boolean
        Public IsServerItem As Boolean
        Public TreeNode As System.Windows.Forms.TreeNode
        Public ParentNode As System.Windows.Forms.TreeNode
        ''' <summary>
        ''' Element is the only property that can set Owner.
        ''' </summary>
        Public Property Element As Object
            Get
                Return Owner
            End Get
            Set(value As Object)
                Owner = value
            End Set
        End Property
        ''' <summary>
        ''' DteObject, DTE2Object and elementType all return Owner as it stands, with no cast or
        ''' check, so all three give the same object.
        ''' </summary>
        Public ReadOnly Property DteObject As Object
            Get
                Return Owner
            End Get
        End Property
        Public ReadOnly Property DTE2Object As Object
            Get
                Return Owner
            End Get
        End Property
        Public ReadOnly Property elementType As Object
            Get
                Return Owner
            End Get
        End Property
        ''' <summary>
        ''' Reads and writes StartAnchor, so Anchor and StartAnchor are one value.
        ''' </summary>
        Public Property Anchor As C1.C1Preview.C1Anchor
            Get
                Return StartAnchor
            End Get
            Set(value As C1.C1Preview.C1Anchor)
                StartAnchor = value
            End Set
        End Property
        ''' <summary>
        ''' Read-only view of EndAnchor; assign EndAnchor to change it.
        ''' </summary>
        Public ReadOnly Property TotalAnchor As C1.C1Preview.C1Anchor
            Get
                Return EndAnchor
            End Get
        End Property
    End Structure

    Friend Structure FontNames
        Friend Center As String
        Friend Left As String
        Friend Right As String
    End Structure

    ''' <summary>
    ''' Buffer is a StringBuilder reference. Copies of a context append to one shared builder, while
    ''' the Boolean flags are copied. Buffer is Nothing until one is assigned.
    ''' </summary>
    Friend Structure ExportContext
        Public IsFirst As Boolean
        Public IsLast As Boolean
        Public Buffer As System.Text.StringBuilder
        Public Markup As Defaults.MarkupKind
        Public ImageMode As FormatCommand.ImageSizeMode
        Public IsCollecting As Boolean
        Public IsRepeatPage As Boolean
    End Structure

    ''' <summary>
    ''' Sizes and margins are Long, while PageCount and LineCount are Integer.
    ''' </summary>
    Friend Structure PageDimensions
        Public PageCount As Integer
        Public PageWidth As Long
        Public PageHeight As Long
        Public PrintableWidth As Long
        Public PrintableHeight As Long
        Public LineCount As Integer
        Public MarginLeft As Long
        Public MarginTop As Long
        Public MarginRight As Long
        Public MarginBottom As Long
        Public LineHeight As Long
    End Structure

    ''' <summary>
    ''' Markup and AltMarkup are separate MarkupKind fields, and both colours start as Color.Empty.
    ''' </summary>
    Friend Structure CellStyle
        Friend IsBold As Boolean
        Friend IsItalic As Boolean
        Friend Markup As Defaults.MarkupKind
        Friend IsUnderline As Boolean
        Friend IsStrikeout As Boolean
        Friend HasBorder As Boolean
        Friend HasBackground As Boolean
        Friend BorderWidth As Integer
        Friend WrapText As Boolean
        Friend AutoSize As Boolean
        Friend ForeColor As System.Drawing.Color
        Friend BackColor As System.Drawing.Color
        Friend AltMarkup As Defaults.MarkupKind
        Friend Indent As Integer
    End Structure

    Friend Structure ElementLayout
        Public Colors As FormatCommand.ColorBytes
        Public Dimensions As FormatCommand.PageDimensions
    End Structure

    Friend Structure ElementFormat
        Friend Alignment As FormatCommand.PageAlignment
        Friend Pen As FormatCommand.BorderPen
    End Structure

    Friend Enum ToggleState
        Inactive = 0
        Active = 1
    End Enum
End Module
End Namespace
