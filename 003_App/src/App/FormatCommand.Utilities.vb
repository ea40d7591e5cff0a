' Provides the helpers the formatting and printing command relies on: walking an open solution
' through the EnvDTE automation model, opening a project item's editor window, and deciding
' whether an item is handed to the RTF parser for conversion. ShouldPrintItem drives the main
' path. It filters by language and item kind, opens the document through OpenDocumentWindow when
' none is loaded, and then calls rtfParser.ConvertProjectItem. The remaining members build message
' boxes and error reports, expand one string-table character into spaces up to column stops, and
' convert text into bytes or colours. WriteLog sends timestamped lines to debug output, and the
' nested structures and enumerations are plain value holders and codes.
Namespace App

Partial Module FormatCommand

    Friend Sub PrintSolution()
        Try
            ' Without an open solution, the user sees a string-table message and nothing is
            ' written to debug output.
            If Not Dte.Solution.IsOpen Then
                MessageBox.Show(StringTable.ReadString(68802))
                Return
            End If
            Debug.WriteLine(String.Format(StringTable.ReadString(68867), Dte.Solution.FullName))
            Debug.WriteLine(StringTable.ReadString(13))

            ' Only the top-level projects of the solution are enumerated here, and each one is
            ' passed to LogProjectTree.
            For Each project As EnvDTE.Project In Dte.Solution.Projects
                LogProjectTree(project)
            Next

        Catch ex As Exception
            ' Any failure while walking the solution is shown in full, stack trace included,
            ' instead of being propagated to the caller.
            MessageBox.Show(ex.ToString)
        End Try

    End Sub

    ''' <summary>
    ''' Returns the item's window and reports through blnWasOpened whether the document was already
    ''' open before the call. When the document was not open, a window is opened only for items of
    ''' the string-table kind whose extension differs from the excluded one. Every other case
    ''' returns Nothing.
    ''' </summary>
    Friend Function OpenDocumentWindow(ByVal item As EnvDTE.ProjectItem, ByRef blnWasOpened As Boolean) As EnvDTE.Window

        Dim strExtension As String
        Dim window As EnvDTE.Window = Nothing
        ' The extension is upper-cased and is also compared case-insensitively below, so a file
        ' named "a.Xyz" and one named "a.XYZ" are treated alike.
        strExtension = System.IO.Path.GetExtension(item.Name).ToUpper

        ' This is evaluated before the Try block, so an exception thrown by IsDocumentOpen reaches
        ' the caller rather than being swallowed.
        blnWasOpened = IsDocumentOpen(item)

        Try
            If blnWasOpened Then
                window = item.Document.ActiveWindow
            Else
                If item.Kind = StringTable.ReadString(7376) Then
                    If String.Equals(strExtension, StringTable.ReadString(68036), StringComparison.OrdinalIgnoreCase) Then
                        window = Nothing
                    Else
                        ' item.Open takes a view-kind string from the string table, and the window
                        ' it returns is the one handed back to the caller.
                        window = item.Open(StringTable.ReadString(68045))
                    End If
                End If

            End If
        Catch ex As Exception

        End Try

        ' Any exception raised while getting or opening the window is discarded, which leaves
        ' window as Nothing.
        Return window

    End Function
    ''' <summary>
    ''' The result is False whenever the colour option is not CUSTOM_FONTS_AND_COLORS. Otherwise it
    ''' is the value computed below: True when the parser's DocumentTitle already matches the item's
    ''' file name, the converter's result when a conversion runs, and False in all other cases.
    ''' </summary>
    Friend Function ShouldPrintItem(ByVal item As EnvDTE.ProjectItem, _
                ByVal rtfParser As CodeWindowRtfParser, ByVal progress As ProgressForm _
                ) As Boolean
        Dim strExtension As String
        Dim inspectItem As Boolean
        Dim DoNotPrint As Boolean = False

        strExtension = System.IO.Path.GetExtension(GetProjectItemFileName(item)).ToUpper
        inspectItem = True

        ' Only these languages lead to the item being inspected, its colours captured from the
        ' editor. Any other language skips it.
        Select Case GetItemLanguage(item)
            ' Only these six LanguageKind values go any further; every other language leaves
            ' DoNotPrint at False.
            Case LanguageKind.CSS, LanguageKind.HTML, LanguageKind.JAVASCRIPT, LanguageKind.JSHARP, LanguageKind.TEXT, LanguageKind.SQL

                If Not item Is Nothing Then
                    ' Only the string-table kind at 7376 keeps inspectItem True. The other listed
                    ' kinds and Case Else all clear it, including the empty string that
                    ' GetItemKind returns on failure.
                    Select Case GetItemKind(item)

                        Case StringTable.ReadString(8875)
                            inspectItem = False
                        Case StringTable.ReadString(7376)
                            inspectItem = True
                        Case StringTable.ReadString(12999)
                            inspectItem = False
                        Case StringTable.ReadString(13153), StringTable.ReadString(38923), StringTable.ReadString(13076)
                            inspectItem = False
                        Case Else
                            inspectItem = False
                    End Select
                    '
                    '   Verfica que el documento este abierto 
                    '
                    If inspectItem Then

                        Dim window As EnvDTE.Window
                        Dim blnWasOpened As Boolean

                        ' The window returned by OpenDocumentWindow is not kept; the code re-reads
                        ' item.Document afterwards, because opening the window is what makes the
                        ' document available.
                        If item.Document Is Nothing Then
                            OpenDocumentWindow(item, blnWasOpened)
                        End If
                        If Not item.Document Is Nothing Then
                            window = item.Document.ActiveWindow
                            If Not window Is Nothing Then
                                ' When the parser's DocumentTitle already equals this file, the
                                ' result is True and no second conversion is made.
                                If rtfParser.DocumentTitle = GetProjectItemFileName(item) Then
                                    DoNotPrint = True
                                Else
                                    ' This is the same extension that OpenDocumentWindow refuses
                                    ' to open, so such items are never converted.
                                    If Not String.Equals(strExtension, StringTable.ReadString(68036), StringComparison.OrdinalIgnoreCase) Then
                                        DoNotPrint = rtfParser.ConvertProjectItem(item, progress)
                                    End If
                                End If
                            End If
                        End If
                    End If
                End If
        End Select

        ' This check runs last, so it overrides every outcome above.
        If Not Options.Fonts.ColorUsing = BelveNex.PrintPreview.enColorUsing.CUSTOM_FONTS_AND_COLORS Then
            DoNotPrint = False
        End If
        Return DoNotPrint

    End Function
    ''' <summary>
    ''' Reading Kind can throw for some project items. Returning "" instead lets callers fall
    ''' through to their default case rather than fail.
    ''' </summary>
    Friend Function GetItemKind(ByVal objProjectItem As EnvDTE.ProjectItem) As String
        Dim sKind As String = ""
        Try
            sKind = objProjectItem.Kind
        Catch ex As Exception
            sKind = ""
        End Try

        Return sKind
    End Function
    ''' <summary>
    ''' When Prompt matches the string-table Like pattern, it is used as a key into
    ''' Messages.GetText. If that lookup returns the string-table sentinel, Caption becomes the
    ''' message body. Caption is never used as the dialog title.
    ''' </summary>
    Friend Function ShowMessage(ByVal Prompt As String, ByVal Caption As String, ByVal Buttons As MsgBoxStyle) As MsgBoxResult

        Dim sMessage As String = ""

        If Prompt Like StringTable.ReadString(68920) Then
            sMessage = Messages.GetText(Prompt)
            If sMessage = StringTable.ReadString(68929) Then
                sMessage = Caption
            End If
        Else
            sMessage = Prompt
        End If

        ' One string-table sequence is replaced by another before display, and the dialog is
        ' brought to the foreground and made system-modal on top of the caller's button style.
        Return MsgBox(sMessage.Replace(StringTable.ReadString(27676), StringTable.ReadString(3822)), MsgBoxStyle.MsgBoxSetForeground Or Buttons Or MsgBoxStyle.SystemModal)

    End Function
    ''' <summary>
    ''' Unlike the overload above, this one performs no lookup: Prompt is displayed as given after
    ''' the same replacement.
    ''' </summary>
    Friend Function ShowMessage(ByVal Prompt As String, ByVal Buttons As MsgBoxStyle) As MsgBoxResult
        Return MsgBox(Prompt.Replace(StringTable.ReadString(27676), StringTable.ReadString(3822)), MsgBoxStyle.MsgBoxSetForeground Or Buttons Or MsgBoxStyle.SystemModal)
    End Function

    ''' <summary>
    ''' Loads the assembly at libraryPath and writes every type's public methods with their
    ''' parameters, events, and properties with their index parameters to WriteLog. Any exception,
    ''' including a load or type-resolution failure, is rethrown to the caller.
    ''' </summary>
    Friend Sub ReportAssemblyTypes(ByVal libraryPath As String)
        Try
            Dim assembly = System.Reflection.Assembly.LoadFrom(libraryPath)
            Dim types As Type() = Nothing
            Dim mi As System.Reflection.MethodInfo
            Dim prop As System.Reflection.PropertyInfo = Nothing
            Dim param As System.Reflection.ParameterInfo
            Dim evento As System.Reflection.EventInfo

            If Not assembly Is Nothing Then
                types = assembly.GetTypes
            End If

            For Each tipo As Type In types
                WriteLog(tipo.ToString)

                'recorre cada uno de los métodos
                For Each mi In tipo.GetMethods
                    WriteLog(StringTable.ReadString(68944) + mi.Name)
                    WriteLog(StringTable.ReadString(68959) & mi.IsPublic)
                    WriteLog(StringTable.ReadString(68982) + mi.ReturnType.ToString)

                    'recorre cada uno de los parámetros del método
                    For Each param In mi.GetParameters()
                        WriteLog(StringTable.ReadString(69001) + param.Name + StringTable.ReadString(69024) + param.ParameterType.ToString)
                    Next
                Next

                '
                'recorre los eventos
                '
                For Each evento In tipo.GetEvents
                    WriteLog(StringTable.ReadString(69033) + evento.Name)
                Next
                '
                'obtiene las propiedades del tipo
                '
                For Each prop In tipo.GetProperties
                    WriteLog(StringTable.ReadString(41864) + prop.Name + StringTable.ReadString(69024) + prop.PropertyType.ToString)
                    'recorre cada uno de los parámetros de la propiedad
                    For Each param In prop.GetIndexParameters
                        WriteLog(StringTable.ReadString(69001) + param.Name + StringTable.ReadString(69024) + param.ParameterType.ToString)
                    Next
                Next
            Next
        Catch ex As Exception
            Throw ex
        End Try
    End Sub

    Friend Function ExpandEnvironmentPath(ByVal sEnvVariable As String) As String
        ' Names written as %NAME% are replaced by their environment values, while unknown names
        ' are left in the text unchanged.
        Return Environment.ExpandEnvironmentVariables(sEnvVariable)

    End Function
    ''' <summary>
    ''' Replaces each occurrence of a string-table character with enough spaces to reach the next
    ''' stop of width tabWidth. A non-zero Tab argument, or the absence of a current project, forces
    ''' tabWidth = Tab. Otherwise the width comes from the Options value matched to markupKind.
    ''' </summary>
    Friend Function ExpandTabs(ByVal sValue As String, Optional ByVal Tab As Integer = 0, Optional ByVal markupKind As Defaults.MarkupKind = Defaults.MarkupKind.Text2) As String
        Dim column As Integer
        Dim sChar As String
        Dim intCounter As Integer

        ' Strings without the character are returned as the same instance, with no copy made.
        If InStr(sValue, StringTable.ReadString(10785)) > 0 Then
            Dim tabWidth As Integer
            If CurrentProject Is Nothing Or Not Tab = 0 Then
                tabWidth = Tab
            Else
                Select Case markupKind
                    Case Defaults.MarkupKind.Basic
                        tabWidth = Options.Priority2
                    Case Defaults.MarkupKind.Cpp
                        tabWidth = Options.Depth
                    Case Defaults.MarkupKind.Text2
                        tabWidth = Options.Quality2
                    Case Defaults.MarkupKind.Html
                        tabWidth = Options.Height
                    Case Defaults.MarkupKind.FSharp
                        tabWidth = Options.Offset
                    Case Defaults.MarkupKind.CSharp
                        tabWidth = Options.Width
                    Case Defaults.MarkupKind.Css
                        tabWidth = Options.Scale
                    Case Defaults.MarkupKind.JSharp
                        tabWidth = Options.Margin
                    Case Defaults.MarkupKind.JavaScript
                        tabWidth = Options.Margin
                End Select
            End If

            ' A width of 0, which comes from Tab = 0 with no project or from a markupKind not
            ' listed above, falls back to 2. With width 2, the character at column 1 gives 2
            ' spaces and at column 2 gives 1 space.
            If tabWidth = 0 Then tabWidth = 2

            Dim chars() As Char
            chars = sValue.ToCharArray

            Dim sbValue As New System.Text.StringBuilder()

            column = 1
            For intCounter = 0 To chars.Length - 1
                sChar = chars(intCounter)
                If sChar = StringTable.ReadString(10785) Then
                    Dim intSpace As Integer
                    ' Next stop from the 1-based column. With a width of 4: column 1
                    ' gives 4 spaces, column 3 gives 2, and column 4 gives 5, which becomes 1;
                    ' each time the next character lands on column 5.
                    intSpace = tabWidth + 1 - (column Mod tabWidth)
                    If intSpace = tabWidth + 1 Then
                        intSpace = 1
                    End If
                    sbValue.Append(Space(intSpace))
                    ' The minus 1 offsets the increment applied below. For example, with width 4
                    ' after "ab" (column 3), 2 spaces are added, column becomes 4, and the next
                    ' character lands on column 5.
                    column = column + intSpace - 1
                Else
                    sbValue.Append(sChar)
                End If
                ' Either of these two string-table characters restarts counting at column 1, so
                ' stops are measured from the start of each line.
                If sChar = StringTable.ReadString(3272) Or sChar = StringTable.ReadString(10511) Then
                    column = 1
                Else
                    column = column + 1
                End If

            Next

            Return sbValue.ToString
        End If

        Return sValue
    End Function
    Friend Function ReverseString(ByVal sValue As String) As String
        '
        '   Funcion que da reversa a una cadena de caracteres
        If sValue.Length > 1 Then
            Dim intPos As Integer
            Dim sbValue As New System.Text.StringBuilder()
            For intPos = sValue.Length - 1 To 0 Step -1
                sbValue.Append(sValue(intPos))
            Next
            Return sbValue.ToString
        End If
        Return sValue
    End Function
    Friend Sub LogError(ByVal ex As Exception, ByVal sUserMessage As String)
        Dim reportForm As New SendMailForm
        ' A Nothing user message is passed on as an empty string, so the report form always
        ' receives a non-null text.
        reportForm.ShowErrorReport(ex, If(sUserMessage Is Nothing, "", sUserMessage))
    End Sub
    Friend Sub LogError(ByVal sErrormessage As String, ByVal sUserMessage As String)
        Dim reportForm As New SendMailForm
        ' The wrapped exception is never thrown, so the report carries only the message and no
        ' stack trace.
        reportForm.ShowErrorReport(New Exception(sErrormessage), If(sUserMessage Is Nothing, "", sUserMessage))
    End Sub
    Friend Function StartsWithIgnoreCase(ByRef sValue As String, ByRef sTextFilter As String) As Boolean
        ' The comparison uses the current culture, so its results can differ between machines with
        ' different culture settings. The ByRef arguments are not modified.
        Return sValue.StartsWith(sTextFilter, StringComparison.CurrentCultureIgnoreCase)
    End Function
    Friend Function BytesToHexString(ByVal sData As String) As String
        Dim arrBytesData As Byte()
        Dim sText As String = ""
        '
        '   Convert string to a array of byte
        arrBytesData = System.Text.Encoding.Default.GetBytes(sData)

        Dim dataByte As Byte
        '
        '   Prepare view hex of table
        For Each dataByte In arrBytesData
            ' Each byte is formatted with a string-table format string, upper-cased and followed
            ' by a separator, and the trailing separator is removed by Trim below.
            sText &= dataByte.ToString(StringTable.ReadString(69048)).ToUpper + StringTable.ReadString(465)
        Next
        Return sText.Trim

    End Function
    Friend Function GetUtf8Bytes(ByVal sData As String) As Byte()
        ' UTF8Encoding.GetBytes never adds a byte-order mark, so the array holds only the encoded
        ' characters.
        Dim uTF8 As New System.Text.UTF8Encoding
        Return uTF8.GetBytes(sData)

    End Function
    Friend Function ParseColor(ByVal sStringValue As String) As Color
        Dim intValue As Integer

        ' A plain integer is read as a Win32 colour, which stores red in the low byte, so "255"
        ' gives pure red. Text with the string-table prefix, or text made only of letters such as
        ' a named colour, goes through FromHtml. Anything else yields DarkRed.
        If Integer.TryParse(sStringValue, intValue) Then
            Return ColorTranslator.FromWin32(intValue)

        ElseIf sStringValue.StartsWith(StringTable.ReadString(34316)) Then
            Return ColorTranslator.FromHtml(sStringValue)
        ElseIf IsAllLetters(sStringValue) Then
            Return ColorTranslator.FromHtml(sStringValue)
        End If
        Return Color.DarkRed
    End Function
    Friend Sub WriteLog(ByVal sMessage As String)
        ' Debug.WriteLine only produces output in builds with DEBUG defined, so these log lines
        ' are absent from other builds.
        Diagnostics.Debug.WriteLine(String.Format(StringTable.ReadString(61888), Now, sMessage))

    End Sub

    ''' <summary>
    ''' The properties wrap the public fields of the same name, so both forms read and write the
    ''' same value. Because this is a structure, changing a copy taken from a collection does not
    ''' change the stored element.
    ''' </summary>
    Friend Structure PrintNode
        Friend Property IsEnabled() As Boolean
            Get
                Return Enabled
            End Get
            Set(ByVal value As Boolean)
                Enabled = value
            End Set
        End Property
        Friend Property IsExpanded() As Boolean
            Get
                Return Expanded
            End Get
            Set(ByVal value As Boolean)
                Expanded = value
            End Set
        End Property

        Public Kind As FormatCommand.ItemKind
        Friend Property ItemKind() As FormatCommand.ItemKind
            Get
                Return Kind
            End Get
            Set(ByVal value As FormatCommand.ItemKind)
                Kind = value
            End Set
        End Property
        Public Caption As String
        Friend Property Title() As String
            Get
                Return Caption
            End Get
            Set(ByVal value As String)
                Caption = value
            End Set
        End Property

        Public Enabled As Boolean
        Public Expanded As Boolean

        ''' <summary>
        ''' expandedValue sets Expanded and enabledValue sets Enabled, so keep callers' argument
        ''' order in step.
        ''' </summary>
        Friend Sub New(ByVal id As FormatCommand.ItemKind, ByVal sText As String, ByVal expandedValue As Boolean, ByVal enabledValue As Boolean)
            ' The constructor assigns each field from its matching argument, so the order of
            ' arguments is the only link between a caller's values and the node's flags.
            Kind = id
            Caption = sText
            Enabled = enabledValue
            Expanded = expandedValue
        End Sub
    End Structure

    ''' <summary>
    ''' ShouldPrintItem inspects items only for CSS, HTML, JAVASCRIPT, JSHARP, TEXT and SQL; every
    ''' other value skips inspection.
    ''' </summary>
    Friend Enum LanguageKind
        BASIC = 0
        CPP = 1
        CSHARP = 2
        CSS = 3
        FSHARP = 4
        HTML = 5
        JAVASCRIPT = 6
        JSHARP = 7
        TEXT = 8
        SQL = 9
        XAML = 10
        XML = 11
        UNKNOWN = 12
        TSQL = 13
        MULTI_LANGUAGE = 14
    End Enum
    Friend Enum PrintMode
        Normal = 0
        Preview = 1
    End Enum
    Friend Enum PrintQuality
        Draft = 0
        Low = 1
        Medium = 2
        High = 3
    End Enum

    Friend Enum PageAlignment
        None = 0
        Top = 1
        Left = 2
        Right = 3
        Bottom = 4
    End Enum
    ''' <summary>
    ''' Wrapping holds a Defaults.MarkupKind value, the same enumeration that ExpandTabs uses to
    ''' choose a stop width. ZoomMode holds a C1Preview ZoomModeEnum value.
    ''' </summary>
    Friend Structure PreviewSettings
        Friend Wrapping As Defaults.MarkupKind
        Friend WindowBounds As String
        Friend Scale As Double
        Friend ZoomMode As C1.Win.C1Preview.ZoomModeEnum
    End Structure
    ''' <summary>
    ''' Each channel takes 0 to 255, following the Byte range of the fields.
    ''' </summary>
    Friend Structure ColorBytes
        Public Red As Byte
        Public Green As Byte
        Public Blue As Byte
        Public Alpha As Byte
    End Structure
    Friend Enum ErrorCode2
        Abort = 106
    End Enum
    Friend Structure TokenInfo
        Friend Text As String
        Friend IsKeyword As Boolean

    End Structure
    ''' <summary>
    ''' Order is a plain integer. No code in this module sorts by it or checks its range.
    ''' </summary>
    Friend Structure ItemOption
        Friend Label As String
        Friend IsDefault As Boolean
        Friend IsVisible As Boolean
        Friend IsLocked As Boolean
        Friend Order As Integer
    End Structure

End Module

End Namespace
