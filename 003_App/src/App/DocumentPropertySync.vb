' Holds page, print and per-language indentation settings and loads them from an XML settings
' document. LoadVersion and InitializeConfig both load into the shared PageDocument and resize
' Options.Entries before reading values through ReadAttributeValue. InitializeConfig copies the
' file found at GetAssemblyRelativePath into the settings location when the settings file is
' missing or will not load. Small helpers convert colours to OLE form, join arrays, and read XML
' attributes or Dte property values, falling back to a default on any error.
Imports System.IO

Namespace App
Partial Friend Class DocumentPropertySync
    Private Const OptionsKey As String = "clsOptions"
    Private PageWidth As Integer
    Private PageHeight As Integer
    Private LeftMargin As Integer
    Private RightMargin As Integer
    Private TopMargin As Integer
    Private BottomMargin As Integer
    Private LineSpacing As Integer
    Private ColumnCount As Integer
    Private ColumnGap As Integer
    Private CopyCount As Integer
    Private StartPage As Integer
    Private EndPage As Integer
    Private Dpi As Integer
    Private Contrast As Integer
    Private HeaderHeight As Integer
    Private FooterHeight As Integer
    Private TabWidth As Integer
    Private IndentLevel As Integer
    Private ZoomPercent As Integer
    Private RowHeight As Integer
    Private Quality As Integer
    Private Rotation As Integer
    Private PaperSize As Integer
    Private Duplex As Integer
    Private Collate As Integer
    Private Priority As Integer

    Private Timeout As Integer
    Friend SystemColorValue As String
    Friend AlternateLines As FormatCommand.ColorSetting
    Friend Printer As FormatCommand.ReferenceBinding
    Friend ConnectingLines As FormatCommand.ScopedValue
    Friend Header As FormatCommand.ValueOption
    Friend Entries() As FormatCommand.ElementFormat
    Friend SmartFormat As FormatCommand.ItemOption
    Friend ExcludePatterns As String

    ''' <summary>
    ''' Fonts, PaperSizes and Cache are created along with the object, so unlike the fields declared
    ''' without New they already hold an instance after construction.
    ''' </summary>
    Friend Fonts As New BelveNex.PrintPreview.clsFonts
    ''printing / screen
    Friend Palette As FormatCommand.FieldOptions
    Friend HeaderFooter As FormatCommand.ColumnFormat
    Friend FontStyleFlags As FormatCommand.CellStyle
    Friend Scaling As FormatCommand.LayoutOptions
    Friend PageSetup As FormatCommand.PrintSettings
    Friend Preview As FormatCommand.PreviewSettings
    Friend ReportPrinter As FormatCommand.FieldLabel
    Friend Shading As FormatCommand.NameSet
    Friend Spacing As FormatCommand.StateFlags
    Friend Tabs As FormatCommand.TokenInfo
    Friend Diagnostics As FormatCommand.PairFlags
    Friend CollapseSettings As FormatCommand.CollapseOptions
    Friend LineNumbering As FormatCommand.LineNumberOptions
    Friend HeaderText As FormatCommand.TitleText
    Friend FooterText As FormatCommand.TitleText
    Friend TocSettings As FormatCommand.TocOptions
    Friend PrintOptions As FormatCommand.ImageOptions
    Friend Theme As FormatCommand.ThemeInfo
    Friend PaperSizes As New ArrayList
    Friend DocumentTitle As String
    Friend TabSize, SecondTabSize, ThirdTabSize, IndentSize, INDENT_SIZE, BlockIndentSize, MarkupIndentSize As Integer
    Friend CommentIndent, CommentSpacing, MaxLineLength, WrapColumn, WrapWidth As Integer
    Friend BasicIndentSize, CSharpIndentSize, CppIndentSize, JSharpIndentSize, CssIndentSize, HtmlIndentSize, XmlIndentSize, XamlIndentSize, JavaIndentSize, JavaScriptIndentSize As Integer
    Friend BasicIndent, CSharpIndent, CppIndent, CssIndent, XmlIndent, XamlIndent, JavaScriptIndent, DefaultIndent As Integer
    Friend VBTabSize, CSharpTabSize, JSharpTabSize, HtmlTabSize, XmlTabSize, XamlTabSize, CssTabSize, CppTabSize As Integer
    Friend cboPrettyIndentSize, cboClassyIndentSize, cb_ColorsBarIndentSize, Cb_End2EndBarIndentSize, cb_5BlocksIndentSize, cb_RectangularIndentSize, cb_CompactIndentSize, cbTraditionalIndentSize As Integer

    Friend Cache As New Hashtable
    Friend IsDirty As Boolean = False
    Public sub New()
        IsDirty = False
        ' The settings file holds no image folder: no folder until the Options dialog sets one.
        PrintOptions.ImageFolder = ""
    End Sub

    ''' <summary>
    ''' IIf returns Object, which is converted to String on return. True selects the first resource
    ''' string and False selects the second.
    ''' </summary>
    Friend Function GetOrientationName(ByVal landscape As Boolean) As String
        Return IIf(landscape, My.Resources.c0b5af700e481cc0aa1peUI8WCStringsP, My.Resources.c95aa27056ba0d1cff225e72ecf07ea70P)

    End Function

    ''' <summary>
    ''' ColorTranslator.ToOle gives a signed Integer. Reinterpreting its four bytes as UInt32 keeps
    ''' the bit pattern, so -1 comes out as 4294967295 instead of failing the way a numeric range
    ''' conversion would.
    ''' </summary>
    Friend Function ToOleColor(ByVal value As Color) As UInteger
        Dim oleColor As Integer = ColorTranslator.ToOle(value)
        Dim bytes() As Byte = BitConverter.GetBytes(oleColor)
        Return BitConverter.ToUInt32(bytes, 0)
    End Function

    ''' <summary>
    ''' Appends every item followed by the separator, then strips the final separator. For example,
    ''' {"a","b"} with "," builds "a,b," and returns "a,b". Because items is late-bound Object, it
    ''' has to be an array for LBound and UBound to work.
    ''' </summary>
    Private Function JoinArray(ByVal items As Object, ByVal separator As String) As String
        Dim c As String = ""
        For i = LBound(items) To UBound(items)
            c = c & items(i) & separator
        Next
        c = IIf(Right(c, Len(separator)) = separator, Left(c, Len(c) - Len(separator)), c)
        Return c
    End Function

    ''' <summary>
    ''' A Nothing node or a missing attribute makes the chain throw, since GetNamedItem gives
    ''' Nothing and .Value then fails, and that yields defaultValue. A found value is trimmed, while
    ''' the default is returned exactly as passed.
    ''' </summary>
    Private Function GetAttributeOrDefault(ByVal node As Xml.XmlNode, ByVal attributeName As String, ByVal defaultValue As String) As String
        Dim d As String = ""
        Try
            d = node.Attributes.GetNamedItem(attributeName).Value.Trim
        Catch ex As Exception
            d = defaultValue
        End Try
        Return d
    End Function

    ''' <summary>
    ''' A missing page or property falls back to defaultValue. That value is converted from String
    ''' to Integer on assignment, so it needs to be numeric text.
    ''' </summary>
    Private Function ReadIntProperty(ByVal page As String, ByVal propertyName As String, ByVal defaultValue As String) As Integer
        Dim c As Integer
        Try
            c = Dte.Properties(My.Resources.c544d816a317fbe0acbbde18a2bb3a4bb, page).Item(propertyName).Value
        Catch ex As Exception
            c = defaultValue
        End Try
        Return c
    End Function

    Public Function LoadVersion(ByVal fileName As String, ByRef major As Integer, ByRef minor As Integer, ByRef build As Integer) As Boolean
        ' Resets the entries array to 16 slots, indices 0 to 15, before the load is tried, so the
        ' reset happens even when the load fails.
        ReDim Options.Entries(15)
        Dim failed As Boolean
        Try
            PageDocument.Load(fileName)
        Catch ex As Exception
            ShowMessage(String.Format(Messages.ResolveText(My.Resources.ceb79bd0cafa10838a6dc299380cfd71e), fileName, ex.Message.ToString), "", vbOKOnly)
            failed = True
        End Try
        If failed = False Then
            Dim version As String = ReadAttributeValue(My.Resources.c90bbb14d74e1beafa9a417aea460fff2, My.Resources.c332f852383b2693701b33d122ef85d8d, "", -1, -1)
            ' Only a version with at least three dot-separated parts sets the outputs. "2.5.10"
            ' gives 2, 5 and 10, and "2.x.1.7" gives 2, 0 and 1, while "2.5" leaves all three
            ' ByRef values as the caller passed them.
            Dim parts() As String = version.Split(".")
            If parts.Length >= 3 Then
                If Not Integer.TryParse(parts(0), major) Then major = 0
                If Not Integer.TryParse(parts(1), minor) Then minor = 0
                If Not Integer.TryParse(parts(2), build) Then build = 0
            End If
        Else
            ' A failed load forces all three outputs to 0 after the error message has been shown.
            major = 0
            minor = 0
            build = 0
        End If

        ' True only means the file loaded; the result is still True if the version attribute was
        ' missing or malformed.
        Return Not failed
    End Function

    Friend Function InitializeConfig() As Boolean
        Const methodName As String = ""
        Dim success As Boolean = True
        Try
            Logger.BeginAction(My.Resources.c8cf9f5157ad5c6dc3f2feb852f8d0dca, My.Resources.cc01065eb7314b9876eb5a69b8d69ab5c, "")
            Dim productName, section, productVersion, configFile, caption As String
            productName = Nothing
            productVersion = ""
            configFile = ""
            Dim info As New ApplicationServices.AssemblyInfo(System.Reflection.Assembly.GetExecutingAssembly)
            caption = ""

            ReDim Options.Entries(15)
            Dim restored As Boolean = False
            configFile = GetAppDataFolder()
            ' When no settings file exists yet, one is copied into place. The read-only attribute
            ' is cleared on both the source and the target first, so the attribute does not block
            ' the copy.
            If Not IO.File.Exists(configFile) Then
                Logger.AppendLog(String.Format(My.Resources.c172aedf1cfc627ba49518c780da81b43, configFile))
                ClearReadOnly(GetAssemblyRelativePath())
                ClearReadOnly(configFile)
                CopyFile(GetAssemblyRelativePath, configFile)
            End If
            Try
                PageDocument.Load(configFile)
            Catch ex As Exception
                PageDocument = Nothing
            End Try

            ' After the warning, the copy overwrites the bad file and a new XmlDocument loads it.
            ' This second load sits outside the inner Try, so if it also fails, the outer Catch
            ' logs the error and the method returns False.
            If PageDocument Is Nothing Then
                Dim answer As MsgBoxResult = ShowMessage(My.Resources.c93fa89d276177e126c70a41c94df7f5b, My.Resources.c9aff6be603ae16585f5c9e8bfe5631de, vbCritical)
                ClearReadOnly(GetAssemblyRelativePath())
                ClearReadOnly(configFile)
                CopyFile(GetAssemblyRelativePath, configFile)
                PageDocument = New System.Xml.XmlDocument
                PageDocument.Load(configFile)
            End If

            section = My.Resources.c11364a8ccd9521712cefd9a251984a5f
            ' Each flag is True only when its attribute reads as a number above 0. A missing
            ' attribute falls back to 0 and so gives False.
            Options.Diagnostics.HasStart = ReadAttributeValue(section, My.Resources.cba09076e813e469a52bec7e7564a5b46, 0, -1, -1) > 0
            Options.Diagnostics.HasEnd = ReadAttributeValue(section, My.Resources.c0e8cf3ef606fd07ad5266153939dcea3, 0, -1, -1) > 0

        Catch ex As Exception
            ' Any exception in the sequence, including one from logging, copying or reading, is
            ' logged here and turns the result into False instead of reaching the caller.
            LogError(ex, methodName)
            success = False
        End Try

        Return success
    End Function

End Class
End Namespace
