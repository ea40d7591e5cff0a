Namespace BelveNex.PrintPreview

    ''' <summary>
    ''' The font items of a document. A member's name, upper-cased, is the key of its clsFontItem
    ''' (clsFontItems.Font, S1PrintDocument.getStyle), so each name must match a FontFor of the font
    ''' configuration. The renderers also reach items by number (CType(n, enFonts)): FontN is the item
    ''' at number N.
    ''' </summary>
    Public Enum enFonts
        [Default] = 0
        Font1 = 1
        Font3 = 3
        Font4 = 4
        Font5 = 5
        Font13 = 13
        Font14 = 14
        Font15 = 15
        Font16 = 16
        Font19 = 19
        Font20 = 20
        Font22 = 22
        Font23 = 23
        Font24 = 24
        Font25 = 25
        Font26 = 26
        Font28 = 28
        Font31 = 31
        Font32 = 32
        Font33 = 33
        Font34 = 34
        Font35 = 35
        Font36 = 36
        Font37 = 37
        Font40 = 40
        Font41 = 41
        Font42 = 42
        Font43 = 43
        Font44 = 44
        Font45 = 45
        Font46 = 46
        Font47 = 47
        Font48 = 48
        Font49 = 49
        Font50 = 50
        Font54 = 54
        Font55 = 55
        Font56 = 56
        Font57 = 57
        Font61 = 61
        Font70 = 70
        TOKEN_Page_Header = 71
        TOKEN_Source_Code = 72
        Summary = 73
        Heading1 = 74
        cgFontName = 75
        Column = 76
        Text = 77
        SourceCode = 78
        RepToolMailSignature = 79
        CodeVars = 80
        CodeEmptyLine = 81
        CodeUsings = 82
        CodeEnums = 83
        CodeClass = 84
        RenderOwn = 85
        enEditorFontItem = 86
        enPrintText = 87
        regular = 88
        line_number = 89
        biImprintShadow = 90
        Comment = 91
        foArialB10 = 92
    End Enum

    ''' <summary>
    ''' Where a document's fonts and colours come from. 0 takes the editor's list with the default
    ''' colours, 1 the custom list with the custom colours (the default), 2 the editor's list as it
    ''' is (clsFonts.CurrentFontItems, DocumentPropertySync.LoadPrintSettings).
    ''' </summary>
    Public Enum enColorUsing
        EDITOR_FONTS_AND_COLORS = 0
        CUSTOM_FONTS_AND_COLORS = 1
        CURRENT = 2
        enUsingSCP = EDITOR_FONTS_AND_COLORS
        SystemColor = EDITOR_FONTS_AND_COLORS
        BasicBackgroundForegroundBold = EDITOR_FONTS_AND_COLORS
        TOKEN_Default_Light_Blue = EDITOR_FONTS_AND_COLORS
        GrayScale = EDITOR_FONTS_AND_COLORS
        enUsingCustom = CUSTOM_FONTS_AND_COLORS
        ThemeColor = CUSTOM_FONTS_AND_COLORS
        Custom = CUSTOM_FONTS_AND_COLORS
        UseCustomSettings = CUSTOM_FONTS_AND_COLORS
        AllElementsDisplayed = CUSTOM_FONTS_AND_COLORS
        TOKEN_Use_Font = CUSTOM_FONTS_AND_COLORS
        UserColor = CUSTOM_FONTS_AND_COLORS
        ExtendedFontSettings = CURRENT
        Log = CURRENT
    End Enum

End Namespace
