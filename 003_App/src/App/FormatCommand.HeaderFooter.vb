' Builds the header and footer strings for the format command and also holds some unrelated
' helpers. BuildHeader and BuildFooter read the left, center and right slots from
' Options.HeaderFooter, pass each slot's text through ExpandTokens, and join the three results
' with backslashes. ExpandTokens fills placeholders from shared state (ActiveSolution,
' CurrentProject, ActiveProjectItem and OutputMode), so that state must be set before a header or
' footer is built. Errors are logged through LogError and are not rethrown. The remaining
' functions map markup kinds to option values, build a black-and-white mask from a bitmap, and
' resolve storage folders and the assembly title.
Imports EnvDTE
Imports System.IO
Imports System.Drawing

Namespace App
Partial Module FormatCommand

#Region "Var"

#End Region

    ''' <summary>
    ''' Returns the three expanded slots joined by two backslashes, so empty slots still give "\\".
    ''' Slots "A", "" and "C" give "A\\C". If reading the options throws, the result stays "" with
    ''' no separators.
    ''' </summary>
    Friend Function BuildHeader() As String
        Dim result As String = ""
        Dim context As String = ""
        Try
            Logger.BeginAction(StringTable.ReadString(27787), StringTable.ReadString(66613), "")

            Dim headerLayout As HeaderLayout
            Dim leftText, centerText, rightText As String

            leftText = "" : centerText = "" : rightText = ""

            headerLayout = Options.HeaderFooter.Header

            leftText = ExpandTokens(headerLayout.Left.Value, headerLayout.Left.Caption)
            centerText = ExpandTokens(headerLayout.Center.Value, headerLayout.Center.Caption)
            rightText = ExpandTokens(headerLayout.Right.Value, headerLayout.Center.Caption)

            result = leftText & "\" & centerText & "\" & rightText

        Catch ex As Exception
            Call LogError(ex, context)
        End Try
        Return result
    End Function

    ''' <summary>
    ''' Built the same way as BuildHeader, but from Options.HeaderFooter.Footer.
    ''' </summary>
    Friend Function BuildFooter() As String
        Dim result As String = ""
        Dim context As String = ""
        Try
            Logger.BeginAction(StringTable.ReadString(27787), StringTable.ReadString(66643), "")

            Dim footerLayout As FooterLayout
            Dim leftText, centerText, rightText As String

            leftText = "" : centerText = "" : rightText = ""

            footerLayout = Options.HeaderFooter.Footer

            leftText = ExpandTokens(footerLayout.Left.Value, footerLayout.Left.Caption)
            centerText = ExpandTokens(footerLayout.Center.Value, footerLayout.Center.Caption)
            rightText = ExpandTokens(footerLayout.Right.Value, footerLayout.Right.Caption)

            result = leftText & "\" & centerText & "\" & rightText

        Catch ex As Exception
            Call LogError(ex, context)
        End Try
        Return result
    End Function

    ''' <summary>
    ''' Picks one Options field for each listed markup kind. A kind with no Case keeps the starting
    ''' value 2.
    ''' </summary>
    Friend Function ToLayoutValue(kind As Defaults.MarkupKind) As Integer
        Dim value As Integer = 2
        Select Case kind
            Case Defaults.MarkupKind.Fonte16x16
                value = Options.Priority2
            Case Defaults.MarkupKind.Fonte16x32
                value = Options.Depth
            Case Defaults.MarkupKind.Fonte8x16
                value = Options.Height
            Case Defaults.MarkupKind.Fonte8x8
                value = Options.Width
            Case Defaults.MarkupKind.Fonte9x16
                value = Options.Scale
            Case Defaults.MarkupKind.Fonte8x13_Num_zero
                value = Options.Margin
            Case Defaults.MarkupKind.Fonte8x13
                value = Options.Flags
        End Select
        ' Zero or negative option values are replaced by 2, so callers always get at least 1. For
        ' example, Fonte8x8 with Options.Width = 0 returns 2.
        If value < 1 Then value = 2 'default 8x8
        Return value
    End Function

    ''' <summary> Formatta path per l'incolonnamento sul pannello statico </summary>
    Friend Function ExpandTokens(text As String, style As String) As String
        Dim result As String = ""
        Dim context As String = ""
        ' Each token string is looked up through Messages.GetTextByEnum and replaced in the order
        ' shown, working on the local copy of text, which is then returned. On an exception the
        ' catch logs it, and text is returned with every replacement made before the failure.
        Try
            Logger.BeginAction(StringTable.ReadString(27787), StringTable.ReadString(66670), "")

            Dim token As String

            Dim folder As DirectoryInfo

            Dim projectPath, itemPath As String

            Dim stamp As DateTime

    token = Messages.GetTextByEnum(SymbolKind.Token, "@{SOLUTION_DIR}@")
    If text.Contains(token) = True Then
        ' When IsAvailable() is True, the whole text is cleared, not just the token. Every later
        ' token then has nothing left to match, so the slot comes out empty.
        If IsAvailable() = True Then
            text = ""
        Else
            If Not ActiveSolution Is Nothing Then
                ' Only the solution file's name is kept, so a solution whose FullName ends in
                ' Demo.sln gives "Demo.sln".
                text = text.Replace(token, IO.Path.GetFileName(ActiveSolution.FullName)) 'Formattazione path per l'incolonnamento sul pannello statico
            Else
                text = text.Replace(token, "")
            End If
        End If
    End If

    token = Messages.GetTextByEnum(SymbolKind.Token, "@{SOLUTION_NAME}@")
    ' This and the item tokens below get a value only when OutputMode is Solution_A_Parte (Body: printing bodies); in any
    ' other mode the token is removed and leaves nothing behind.
    If text.Contains(token) = True Then
        If OutputMode = BorderStyle2.Solution_A_Parte Then
            If Not CurrentProject Is Nothing Then
                ' The project Name is checked as a directory path relative to the current working
                ' directory. If it exists, only its last segment is used, so "a\b" gives "b".
                ' Otherwise the Name is inserted unchanged.
                If System.IO.Directory.Exists(CurrentProject.Name) Then
                    folder = New DirectoryInfo(CurrentProject.Name)
                    text = text.Replace(token, folder.Name)
                Else
                    text = text.Replace(token, CurrentProject.Name)
                End If
            Else
                text = text.Replace(token, "")
            End If
        Else
            text = text.Replace(token, "")
        End If
    End If

    token = Messages.GetTextByEnum(SymbolKind.Token, "@{PROJECT_DIR}@")
    If text.Contains(token) = True Then
        If OutputMode = BorderStyle2.Solution_A_Parte Then
            If Not CurrentProject Is Nothing Then
                ' Inserts the project's FullName as it is, with no trimming.
                text = text.Replace(token, CurrentProject.FullName) 'Formattazione path per l'incolonnamento sul pannello statico
            Else
                text = text.Replace(token, "")
            End If
        Else
            text = text.Replace(token, "")
        End If
    End If

    token = Messages.GetTextByEnum(SymbolKind.Token, "@{PROJECT_NAME}@")
    If text.Contains(token) = True Then
        If OutputMode = BorderStyle2.Solution_A_Parte Then
            If Not CurrentProject Is Nothing Then
                ' Keeps only the file-name part of the project's FullName.
                text = text.Replace(token, IO.Path.GetFileName(CurrentProject.FullName)) 'Formattazione path per l'incolonnamento sul pannello statico
            Else
                text = text.Replace(token, "")
            End If
        Else
            text = text.Replace(token, "")
        End If
    End If

    token = Messages.GetTextByEnum(SymbolKind.Token, "@{ARTICOLO_DIR}@")
    If text.Contains(token) = True Then
        If OutputMode = BorderStyle2.Solution_A_Parte Then
            If Not ActiveProjectItem Is Nothing Then
                ' Uses the item's Name, not a file path.
                text = text.Replace(token, ActiveProjectItem.Name)
            Else
                text = text.Replace(token, "")
            End If
        Else
            text = text.Replace(token, "")
        End If
    End If

    token = Messages.GetTextByEnum(SymbolKind.Token, "@{ARTICOLO_NAME}@")
    If text.Contains(token) = True Then
        If OutputMode = BorderStyle2.Solution_A_Parte Then
            If Not ActiveProjectItem Is Nothing Then
                ' Inserts whatever GetProjectItemFileName returns for the active item.
                text = text.Replace(token, GetProjectItemFileName(ActiveProjectItem)) 'Formattazione path per l'incolonnamento sul pannello statico
            Else
                text = text.Replace(token, "")
            End If
        Else
            text = text.Replace(token, "")
        End If
    End If

    token = Messages.GetTextByEnum(SymbolKind.Token, "@{ARTICOLO_FULL_PATH}@")
    If text.Contains(token) = True Then
        If OutputMode = BorderStyle2.Solution_A_Parte Then
            If Not ActiveProjectItem Is Nothing Then
                ' Same source as the previous token, but cut down to its file-name part.
                text = text.Replace(token, IO.Path.GetFileName(GetProjectItemFileName(ActiveProjectItem)))
            Else
                text = text.Replace(token, "")
            End If
        Else
            text = text.Replace(token, "")
        End If
    End If

    token = Messages.GetTextByEnum(SymbolKind.Token, "@{REPORT_FULL_PATH}@")
    If text.Contains(token) = True Then
        If OutputMode = BorderStyle2.Solution_A_Parte Then
            If Not ActiveProjectItem Is Nothing Then
                ' The token becomes the last-write time of the item's file, in the default
                ' ToString format. File.GetLastWriteTime does not throw for a missing file; it
                ' returns a fixed earliest timestamp instead.
                itemPath = IO.Path.GetFullPath(GetProjectItemFileName(ActiveProjectItem))
                text = text.Replace(token, System.IO.File.GetLastWriteTime(itemPath).ToString)
            Else
                text = text.Replace(token, "")
            End If
        Else
            text = text.Replace(token, "")
        End If
    End If

    token = Messages.GetTextByEnum(SymbolKind.Token, "@{PROGETTO_FULL_PATH}@")
    If text.Contains(token) = True Then
        ' Unlike the item tokens, this one is also filled in Only_Project mode. Its value is the
        ' last-write time of the project file.
        Select Case OutputMode
            Case BorderStyle2.Solution_A_Parte, BorderStyle2.Only_Project
                If Not CurrentProject Is Nothing Then
                    projectPath = IO.Path.GetFullPath(CurrentProject.FullName)
                    text = text.Replace(token, System.IO.File.GetLastWriteTime(projectPath).ToString)
                Else
                    text = text.Replace(token, "")
                End If
            Case Else
                text = text.Replace(token, "")
        End Select
    End If

    token = Messages.GetTextByEnum(SymbolKind.Token, "@{DATA_CORRENTE}@")
    ' Clock tokens are replaced without a Contains check, because Replace does nothing when the
    ' token is absent. Each Now call reads the clock again.
    text = text.Replace(token, FormatDateTime(Now, DateFormat.LongDate))

    token = Messages.GetTextByEnum(SymbolKind.Token, "@{ORA_CORRENTE}@")
    text = text.Replace(token, FormatDateTime(Now, DateFormat.LongTime))

    token = Messages.GetTextByEnum(SymbolKind.Token, "@{DATA_ORA_CORRENTE}@")
    ' Gives the long date and the long time on two lines separated by CRLF.
    text = text.Replace(token, FormatDateTime(Now, DateFormat.LongDate) & vbCrLf & FormatDateTime(Now, DateFormat.LongTime))

    token = Messages.GetTextByEnum(SymbolKind.Token, "@{PRINT_ID()}@")
    ' Now is read once here, so the whole identifier comes from a single instant. Its pattern
    ' comes from the string table.
    stamp = Now
    text = text.Replace(token, stamp.ToString(StringTable.ReadString(66829))) 'per rendere corretta la nominazione delle stampe associate al documento

    ' Replaced late in the sequence so that the line break is inserted after every value-bearing
    ' token has been expanded.
    token = Messages.GetTextByEnum(SymbolKind.Token, "@{nuova riga}@")
    text = text.Replace(token, vbCrLf)

    ' Both space tokens become a single ordinary space.
    token = Messages.GetTextByEnum(SymbolKind.Token, "@{spazio}@")
    If text.Contains(token) = True Then
        text = text.Replace(token, " ")
    End If

    token = Messages.GetTextByEnum(SymbolKind.Token, "@{uno spazio}@")
    If text.Contains(token) = True Then
        text = text.Replace(token, " ")
    End If

    Catch ex As Exception
        Call LogError(ex, context)
    End Try
    Return text
End Function


    ''' <summary>
    ''' Returns a new 24bpp bitmap the same size as the source, owned by the caller, who must
    ''' dispose it. A pixel is white only when its full ARGB value, alpha included, equals
    ''' targetColor; every other pixel is black. A half-transparent red pixel therefore does not
    ''' match opaque red.
    ''' </summary>
    Friend Function ThresholdBitmap(sourceBitmap As System.Drawing.Bitmap, targetColor As System.Drawing.Color) As Drawing.Bitmap

        Dim mask As System.Drawing.Bitmap
        Dim pixelColor As System.Drawing.Color
        Dim targetArgb As Integer
        Dim bitmapWidth As Integer
        Dim bitmapHeight As Integer

        targetArgb = targetColor.ToArgb
        bitmapWidth = sourceBitmap.Width
        bitmapHeight = sourceBitmap.Height
        mask = New Drawing.Bitmap(bitmapWidth, bitmapHeight, System.Drawing.Imaging.PixelFormat.Format24bppRgb)

        ' The loops walk column by column, using GetPixel and SetPixel once per pixel. The cost
        ' grows with width times height.
        For j As Integer = 0 To bitmapWidth - 1
            For n As Integer = 0 To bitmapHeight - 1

                pixelColor = sourceBitmap.GetPixel(j, n)

                If pixelColor.ToArgb = targetArgb Then
                    mask.SetPixel(j, n, Color.White)
                Else
                    mask.SetPixel(j, n, Color.Black)
                End If

            Next
        Next
        Return mask
    End Function

#Region "Storage Directory"

    ''' <summary>
    ''' Gives the same result as BuildAppDataFolderPath.
    ''' </summary>
    Friend Function GetAppDataFolder() As String
        Dim executingAssembly As System.Reflection.Assembly = System.Reflection.Assembly.GetExecutingAssembly
        Return BuildAppDataFolderPath()
    End Function

    ''' <summary>
    ''' Percorso della directory dei dati specifici dell'applicazione per l'utente corrente dove verrano salvati tutti i settings/options
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    <System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.NoInlining Or System.Runtime.CompilerServices.MethodImplOptions.NoOptimization)>
    Friend Function BuildAppDataFolderPath() As String

        Dim executingAssembly As System.Reflection.Assembly = System.Reflection.Assembly.GetExecutingAssembly
        ' The format string from the string table receives the roaming ApplicationData folder as
        ' argument 0 and the product name as argument 1.
        Return String.Format(StringTable.ReadString(66938), Environment.GetFolderPath(Environment.SpecialFolder.ApplicationData), My.Application.Info.ProductName)

    End Function

    ''' <summary> Ricava la directory d'installazione dell'addin </summary>
    Friend Function GetInstallFolder() As String
        Dim executingAssembly As System.Reflection.Assembly = System.Reflection.Assembly.GetExecutingAssembly
        ' Takes the directory of the loaded assembly file and appends LocalStorage, so an assembly
        ' in folder X gives X\LocalStorage.
        Return System.IO.Path.Combine(System.IO.Path.GetDirectoryName(executingAssembly.Location), "LocalStorage")
    End Function

    ''' <summary>
    ''' Ricava il nome dell'addin
    ''' </summary>
    ''' <returns>
    ''' Restituisce il nome dell'addin
    ''' </returns>
    ''' <remarks>
    ''' </remarks>
    <System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.NoInlining Or System.Runtime.CompilerServices.MethodImplOptions.NoOptimization)>
    Friend Function BuildAssemblyTitle() As String
        Dim executingAssembly As System.Reflection.Assembly = System.Reflection.Assembly.GetExecutingAssembly
        ' Fills the string-table format with the assembly's name from My.Application.Info.
        Return String.Format(StringTable.ReadString(67064), My.Application.Info.AssemblyName)
    End Function

#End Region

End Module
End Namespace
