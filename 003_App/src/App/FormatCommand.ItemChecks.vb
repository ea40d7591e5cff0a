' Checks Visual Studio projects and project items: whether an item can be inspected, which
' language or project kind it is, and its read-only and source-control state. It also formats
' bytes as a hex dump, sign-extends two bytes into a 16-bit number and writes a project tree to
' debug output. Item language tests go through GetItemLanguage or the module-level
' CurrentLanguage. Project tests compare Project.Kind with kind constants or table strings.
' IsDocumentCheckable combines IsDocumentOpen, IsUnsupportedLanguage, IsCssFile and the item's
' FileCodeModel, and LogProjectTree and LogProjectItems recurse into each other.
Imports EnvDTE
Imports EnvDTE80
Imports System.Text.RegularExpressions


Namespace App
Partial Module FormatCommand


    ''' <summary>
    ''' Accepts an item when its language is supported and it is either CSS or exposes a
    ''' FileCodeModel. If the item was not already open, it may be opened here for the check and is
    ''' always closed again without saving, so the editor is left as it was found.
    ''' </summary>
    Friend Function IsDocumentCheckable(ByVal ProjectItem As ProjectItem) As Boolean
        Dim acceptIt As Boolean = True
        Dim isOpen As Boolean
        Dim win As EnvDTE.Window = Nothing
        Dim cm As FileCodeModel

        ' Recorded before any opening so that the Finally block closes only a window this call
        ' opened, never one the user had open.
        isOpen = IsDocumentOpen(ProjectItem)

        If isOpen = False Then
            Try
                Dim ext As String = System.IO.Path.GetExtension(GetProjectItemFileName(ProjectItem)).ToLower

                ' The item is opened only when it is a physical file (the same kind string
                ' IsPhysicalFile tests), has a non-empty extension listed in
                ' Options.Palette.Extensions, and the palette language is neither multi-language
                ' nor C++.
                If GetItemKind(ProjectItem) = StringTable.ReadString(7376) And isOpen = False And ext <> "" And InStr(Options.Palette.Extensions, ext) > 0 And Not (Options.Palette.Language = PrintTag.MultiLanguage) And Not (Options.Palette.Language = PrintTag.Cpp) Then
                    ' Items with this extension are never opened here; IsDocumentOpen also reports
                    ' them as closed.
                    If Not String.Equals(ext, StringTable.ReadString(68036), StringComparison.OrdinalIgnoreCase) Then
                        ' Any failure while opening is swallowed below and win stays Nothing, so
                        ' the check still runs on the unopened item.
                        win = ProjectItem.Open(StringTable.ReadString(68045))
                    End If
                End If
            Catch eX As Exception

            End Try
        End If

        Try
            ' IsUnsupportedLanguage is True only for T-SQL, multi-language and unknown items, so
            ' True here rejects the item.
            If IsUnsupportedLanguage(ProjectItem) Then
                acceptIt = False
            ElseIf IsCssFile(ProjectItem) Then
                acceptIt = True
            Else
                ' A Nothing code model means the item cannot be inspected, so it is rejected.
                cm = ProjectItem.FileCodeModel
                acceptIt = Not (cm Is Nothing)
            End If

        Catch ex As Exception
            ' Any exception while reading the language or code model rejects the item rather than
            ' propagating.
            acceptIt = False
        Finally
            If isOpen = False Then
                Try
                    If win IsNot Nothing Then win.Close(vsSaveChanges.vsSaveChangesNo)
                Catch ex As Exception
                    ' A failure to close the temporary window also rejects the item.
                    acceptIt = False
                End Try
            End If
        End Try

        Return acceptIt

    End Function

    ''' <summary>
    ''' Masks the value with DumpMask, then maps 0–9 to '0'–'9' (code 48 onward) and larger values
    ''' to letters from 'A' (code 65 onward); for example 11 gives 65 + 1 = 'B'.
    ''' </summary>
    Private Function ToHexDigit(ByVal value As Integer) As Char
        Dim hexCh As Char

        value = value And DumpMask

        If value >= 0 AndAlso value <= 9 Then
            hexCh = ChrW(48 + value)
        Else
            hexCh = ChrW(65 + (value - 10))
        End If

        Return hexCh

    End Function

    '------------------------------------------------------------------------------------------------------------------------------------------------------
    ' teilt die Eingabedaten in Tabellendarstellung ein im Hex- und Ascii-Format
    '------------------------------------------------------------------------------------------------------------------------------------------------------
    Friend Function ToHexDump(ByVal bytes() As Byte) As String
        ' One reusable output row of 78 characters: the offset at columns 0–7, hex pairs from
        ' column 11, the character column from 60, and CR LF at 76–77.
        Dim hexLine(77) As Char
        Dim bIndex, stOff, i, chIndex As Integer
        Dim value As Byte

        ' Nothing input returns a fixed table string instead of a dump.
        If bytes Is Nothing Then Return StringTable.ReadString(68122)

        Dim dataLen = bytes.Length

        ' Capacity estimate: the number of rows, rounded up, times 78 characters per row.
        Dim result As New System.Text.StringBuilder(((dataLen + DumpMask) \ DumpRowWidth) * 78)

        For i = 0 To 74
            hexLine(i) = Chr(32)
        Next
        hexLine(76) = Chr(13)
        hexLine(77) = Chr(10)

        ' Each pass formats one row; every cell is rewritten on every pass, so nothing from the
        ' previous row survives in the shared buffer.
        For bIndex = 0 To dataLen - 1 Step DumpRowWidth

            ' The eight offset digits are produced from successive right shifts of the row's start
            ' index, most significant first.
            hexLine(0) = ToHexDigit(bIndex >> 28)
            hexLine(1) = ToHexDigit(bIndex >> 24)
            hexLine(2) = ToHexDigit(bIndex >> 20)
            hexLine(3) = ToHexDigit(bIndex >> DumpRowWidth)
            hexLine(4) = ToHexDigit(bIndex >> 12)
            hexLine(5) = ToHexDigit(bIndex >> 8)
            hexLine(6) = ToHexDigit(bIndex >> 4)
            hexLine(7) = ToHexDigit(bIndex >> 0)

            stOff = 11
            chIndex = 60
            For i = 0 To DumpMask

                ' Past the end of the data, the hex pair and the character cell are blanked so the
                ' final short row keeps its columns aligned.
                If (bIndex + i >= dataLen) Then
                    hexLine(stOff) = Chr(32)
                    hexLine(stOff + 1) = Chr(32)
                    hexLine(chIndex) = Chr(32)
                Else
                    value = bytes(bIndex + i)
                    ' Shifting by 4 gives the high nibble; ToHexDigit's mask keeps the low nibble
                    ' in the next call.
                    hexLine(stOff) = ToHexDigit(value >> 4) 'high word
                    hexLine(stOff + 1) = ToHexDigit(value) 'low word


                    ' Control bytes below 32 are shown as a middle dot so they cannot break the
                    ' layout; other bytes are shown as the character with that code.
                    If (value < 32) Then
                        hexLine(chIndex) = "·"c 'Punkt
                    Else
                        hexLine(chIndex) = ChrW(value) 'character
                    End If
                End If

                ' Hex pairs are three columns apart, with one extra column after index 8 to split
                ' the row into two groups.
                stOff += If(i = 8, 4, 3)
                chIndex += 1

            Next
            result.Append(hexLine)
            ' A table string is appended after each row's own CR LF.
            result.Append(StringTable.ReadString(3822))
        Next
        Return result.ToString()

    End Function

    '------------------------------------------------------------------------------------------------------------------------------------------------------
    ' teilt die Eingabedaten in Tabellendarstellung ein im Hex- und Ascii-Format
    '------------------------------------------------------------------------------------------------------------------------------------------------------
    Friend Function ToHexDump(ByVal str As String) As String

        ' Converts the string with GetUtf8Bytes and dumps the resulting bytes.
        Return ToHexDump(GetUtf8Bytes(str))

    End Function

    '------------------------------------------------------------------------------------------------------------------------------------------------------
    ' Suchen passenden Eintrag
    '------------------------------------------------------------------------------------------------------------------------------------------------------
    Friend Function ContainsText(ByRef Data As String, ByRef SearchString As String) As Boolean
        ' CompareMethod.Text makes the search case-insensitive; InStr returns a 1-based position
        ' or 0, and an empty SearchString returns the start position 1, so it counts as found.
        ContainsText = InStr(1, Data, SearchString, CompareMethod.Text) >= 1
    End Function

    ''' <summary>
    ''' An empty string returns True because the loop never runs.
    ''' </summary>
    Friend Function IsAllLetters(ByVal text As String) As Boolean
        Dim i As Integer

        For i = 0 To text.Length - 1
            If Char.IsLetter(text, i) = False Then
                IsAllLetters = False
                Exit Function
            End If
        Next
        IsAllLetters = True
    End Function

    '------------------------------------------------------------------------------------------------------------------------------------------------------
    ' prüft ob Projekt ein VB-Projekt ist
    '------------------------------------------------------------------------------------------------------------------------------------------------------
    Friend Function IsVbProject(ByVal vsProj As EnvDTE.Project) As Boolean

        Return (vsProj.Kind = VbProjectKind)

    End Function

    ''' <summary>
    ''' Runs a table-supplied regular expression case-insensitively and maps the last capture group
    ''' of each match to an element kind.
    ''' </summary>
    Friend Function TryGetCodeElementKind(ByVal Text As String, ByRef elementKind As EnvDTE.vsCMElement) As Boolean

        Dim myMatches As MatchCollection
        Dim aMatch As Match
        Dim matchGroup As Group
        Dim pattern As String

        pattern = StringTable.ReadString(68135)

        myMatches = Regex.Matches(Text, pattern, RegexOptions.IgnoreCase)
        ' With no matches the function returns True and vsCMElementOther.
        TryGetCodeElementKind = True
        elementKind = vsCMElement.vsCMElementOther

        Dim s As String

        ' Every match overwrites the result, so the last match with groups decides both the return
        ' value and the kind.
        For Each aMatch In myMatches
            If aMatch.Groups.Count > 1 Then 'a(0) = whole text; a(1) = first bracket...

                matchGroup = aMatch.Groups.Item(0)
                s = matchGroup.Value

                ' A match containing this marker string makes the result False but leaves
                ' elementKind as already set.
                If InStr(s, StringTable.ReadString(68317)) > 0 Then
                    TryGetCodeElementKind = False
                Else
                    matchGroup = aMatch.Groups.Item(aMatch.Groups.Count - 1)
                    s = matchGroup.Value

                    ' A word that fits no case leaves elementKind at its previous value; two table
                    ' strings both map to Function.
                    Select Case s.ToLower
                        Case StringTable.ReadString(261), StringTable.ReadString(268)
                            elementKind = vsCMElement.vsCMElementFunction
                        Case StringTable.ReadString(873)
                            elementKind = vsCMElement.vsCMElementClass
                        Case StringTable.ReadString(932)
                            elementKind = vsCMElement.vsCMElementNamespace
                        Case StringTable.ReadString(951)
                            elementKind = vsCMElement.vsCMElementProperty
                        Case StringTable.ReadString(919)
                            elementKind = vsCMElement.vsCMElementModule
                    End Select

                    TryGetCodeElementKind = True
                End If

            End If
        Next
    End Function

    ''' <summary>
    ''' The item itself is only tested for Nothing; the answer otherwise comes from the module-level
    ''' CurrentLanguage.
    ''' </summary>
    Friend Function IsBasicFile(ByVal vsProjItem As EnvDTE.ProjectItem) As Boolean
        IsBasicFile = False
        If vsProjItem Is Nothing Then
            IsBasicFile = False
        ElseIf CurrentLanguage = LanguageKind.BASIC Then
            IsBasicFile = True
        End If
    End Function

    Friend Function IsCSharpProject(ByVal vsProj As EnvDTE.Project) As Boolean

        Return (vsProj.Kind = CSharpProjectKind)

    End Function

    Friend Function IsCppFile(ByVal vsProjItem As EnvDTE.ProjectItem) As Boolean
        IsCppFile = False
        If vsProjItem Is Nothing Then
            IsCppFile = False
        ElseIf GetItemLanguage(vsProjItem) = LanguageKind.CPP Then
            IsCppFile = True
        End If
    End Function


    Friend Function IsWebProject(ByVal vsProj As EnvDTE.Project) As Boolean

        ' A project counts as a web project when its Kind equals either the constant or the table
        ' string; Or evaluates both comparisons.
        Return (vsProj.Kind = WebProjectKind Or vsProj.Kind = StringTable.ReadString(65364))

    End Function

    ''' <summary>
    ''' As with IsBasicFile, only Nothing is checked on the item; the result follows
    ''' CurrentLanguage.
    ''' </summary>
    Friend Function IsCSharpFile(ByVal vsProjItem As EnvDTE.ProjectItem) As Boolean

        IsCSharpFile = False
        If vsProjItem Is Nothing Then
            IsCSharpFile = False
        ElseIf CurrentLanguage = LanguageKind.CSHARP Then
            IsCSharpFile = True
        End If
    End Function

    Friend Function IsCssFile(ByVal ProjItem As EnvDTE.ProjectItem) As Boolean

        IsCssFile = False
        If ProjItem Is Nothing Then
            IsCssFile = False
        ElseIf GetItemLanguage(ProjItem) = LanguageKind.CSS Then
            IsCssFile = True
        End If
    End Function


    Friend Function IsReadOnlyFile(ByVal filename As String) As Boolean
        Dim fileInfo As System.IO.FileInfo = New System.IO.FileInfo(filename)
        IsReadOnlyFile = fileInfo.IsReadOnly
    End Function

    Friend Function IsHtmlFile(ByVal ProjItem As EnvDTE.ProjectItem) As Boolean

        IsHtmlFile = False
        If ProjItem Is Nothing Then
            IsHtmlFile = False
        ElseIf GetItemLanguage(ProjItem) = LanguageKind.HTML Then
            IsHtmlFile = True
        End If
    End Function


    ''' <summary>
    ''' Source control is asked about checkout only for files it manages; anything else reports
    ''' False.
    ''' </summary>
    Friend Function IsCheckedOutInSourceControl(ByVal projItem As String) As Boolean

        If IsUnderSourceControl(projItem) Then
            IsCheckedOutInSourceControl = Dte.SourceControl.IsItemCheckedOut(projItem)
        Else
            IsCheckedOutInSourceControl = False
        End If

    End Function


    Friend Function IsUnderSourceControl(ByVal projItem As String) As Boolean
        IsUnderSourceControl = Dte.SourceControl.IsItemUnderSCC(projItem)
    End Function


    Friend Function IsJavaScriptFile(ByVal ProjItem As EnvDTE.ProjectItem) As Boolean
        IsJavaScriptFile = False
        If ProjItem Is Nothing Then
            IsJavaScriptFile = False
        ElseIf GetItemLanguage(ProjItem) = LanguageKind.JAVASCRIPT Then
            IsJavaScriptFile = True
        End If
    End Function

    Friend Function IsCppProject(ByVal vsProj As EnvDTE.Project) As Boolean

        Return (vsProj.Kind = CppProjectKind)

    End Function


    Friend Function IsJSharpFile(ByVal ProjItem As EnvDTE.ProjectItem) As Boolean

        IsJSharpFile = False
        If ProjItem Is Nothing Then
            IsJSharpFile = False
        ElseIf GetItemLanguage(ProjItem) = LanguageKind.JSHARP Then
            IsJSharpFile = True
        End If
    End Function


    Friend Function IsAvailable() As Boolean
        IsAvailable = True
        Try
            IsAvailable = False

        Catch ex As Exception

        End Try

    End Function

    ''' <summary>
    ''' A Nothing item returns False.
    ''' </summary>
    Friend Function IsUnsupportedLanguage(ByVal ProjItem As EnvDTE.ProjectItem) As Boolean
        IsUnsupportedLanguage = False
        If ProjItem IsNot Nothing Then
            Select Case GetItemLanguage(ProjItem)
                Case LanguageKind.TSQL, LanguageKind.MULTI_LANGUAGE, LanguageKind.UNKNOWN
                    IsUnsupportedLanguage = True
            End Select
        End If
    End Function

    ''' <summary>
    ''' Parses with the invariant culture and NumberStyles.Any, so signs, thousands separators,
    ''' currency symbols, parentheses and exponents are accepted whatever the user's locale; Nothing
    ''' becomes an empty string and gives False.
    ''' </summary>
    Friend Function IsNumeric(ByVal value As Object) As Boolean
        Dim retValue As Double
        IsNumeric = Double.TryParse(Convert.ToString(value), Globalization.NumberStyles.Any, _
                                   Globalization.NumberFormatInfo.InvariantInfo, retValue)

    End Function

    Friend Function IsDocumentOpen(ByVal ProjItem As EnvDTE.ProjectItem) As Boolean
        Dim ext As String
        IsDocumentOpen = False

        ' For the extension excluded below, the result is False without asking the IDE.
        ext = System.IO.Path.GetExtension(GetProjectItemFileName(ProjItem)).ToUpper
        If String.Equals(ext, StringTable.ReadString(68036), StringComparison.OrdinalIgnoreCase) Then
            IsDocumentOpen = False
        Else
            ' Asks whether the item is open in the view identified by this table string, the same
            ' view IsDocumentCheckable opens.
            IsDocumentOpen = ProjItem.IsOpen(StringTable.ReadString(68045))
        End If
    End Function

    'Ist ProjectItem eine physische Datei
    Friend Function IsPhysicalFile(ByVal projItem As EnvDTE.ProjectItem) As Boolean

        ' AndAlso keeps Kind from being read on a Nothing item.
        IsPhysicalFile = ((Not projItem Is Nothing) AndAlso projItem.Kind = StringTable.ReadString(7376))

    End Function

    Friend Function IsTextFile(ByVal ProjItem As EnvDTE.ProjectItem) As Boolean

        IsTextFile = False
        If ProjItem Is Nothing Then
            IsTextFile = False
        ElseIf GetItemLanguage(ProjItem) = LanguageKind.TEXT Then
            IsTextFile = True
        End If

    End Function

    Friend Function IsDeployOrSetupProject(ByVal vsProj As EnvDTE.Project) As Boolean

        ' Both kind comparisons are evaluated because Or does not short-circuit.
        Return (vsProj.Kind = DeployProjectKind Or vsProj.Kind = StringTable.ReadString(65262))

    End Function

    Friend Function IsSetupProject(ByVal vsProj As EnvDTE.Project) As Boolean

        Return (vsProj.Kind = StringTable.ReadString(65751))

    End Function

    Friend Function IsXamlFile(ByVal ProjItem As EnvDTE.ProjectItem) As Boolean
        IsXamlFile = False
        If ProjItem Is Nothing Then
            IsXamlFile = False
        ElseIf GetItemLanguage(ProjItem) = LanguageKind.XAML Then
            IsXamlFile = True
        End If
    End Function

    Friend Function IsXmlFile(ByVal ProjItem As EnvDTE.ProjectItem) As Boolean
        IsXmlFile = False
        If ProjItem Is Nothing Then
            IsXmlFile = False
        ElseIf GetItemLanguage(ProjItem) = LanguageKind.XML Then
            IsXmlFile = True
        End If
    End Function

    Friend Sub ClearReadOnly(ByVal filename As String)

        Dim fileInfo As System.IO.FileInfo = New System.IO.FileInfo(filename)

        ' Attributes are written only when the read-only flag is set, and every other attribute
        ' bit is kept.
        If (fileInfo.Attributes And IO.FileAttributes.ReadOnly) > 0 Then
            fileInfo.Attributes = (fileInfo.Attributes And Not IO.FileAttributes.ReadOnly)
        End If

        fileInfo = Nothing
    End Sub

    ''' <summary>
    ''' Treats the two bytes as a signed 16-bit value: when bit 7 of the high byte is set, the upper
    ''' bits are filled with ones. For example, low 254 and high 255 give 65534 Or -65536 = -2; low
    ''' 2 and high 1 give 258.
    ''' </summary>
    Public Function BytesToNumber(ByVal lowByte As Byte, ByVal highByte As Byte) As Double
        If (highByte And 128) <> 0 Then
            Return (CLng(highByte) * 256L + CLng(lowByte)) Or -65536L
        Else
            Return highByte * 256 + lowByte
        End If
    End Function

    ''' <summary>
    ''' Writes a project's kind, name and parent item to debug output, then its items recursively;
    ''' Debug.WriteLine output is produced only in debug builds.
    ''' </summary>
    Private Sub LogProjectTree(ByVal vsProj As EnvDTE.Project)
        Dim parentItem As EnvDTE.ProjectItem = Nothing

        Try
            ' Reading ParentProjectItem may throw for some projects; the error is ignored and a
            ' placeholder table string is logged instead.
            parentItem = vsProj.ParentProjectItem
        Catch ex As Exception

        End Try

        If parentItem IsNot Nothing Then
            Debug.WriteLine(String.Format(StringTable.ReadString(68332), GetProjectKindName(vsProj.Kind), vsProj.Name, parentItem.Name))
        Else
            Debug.WriteLine(String.Format(StringTable.ReadString(68332), GetProjectKindName(vsProj.Kind), vsProj.Name, StringTable.ReadString(68445)))
        End If

        LogProjectItems(vsProj.ProjectItems)
        ' A blank line separates consecutive projects in the log.
        Debug.WriteLine("")
    End Sub

    Private Sub LogProjectItems(ByVal items As EnvDTE.ProjectItems)
        If items IsNot Nothing Then
            Dim item As EnvDTE.ProjectItem
            Dim ownerProject, containingProject As EnvDTE.Project

            For Each item In items
                ' Items directly under a project and items nested under another item use different
                ' format strings, each naming its immediate parent.
                If TypeOf item.Collection.Parent Is EnvDTE.Project Then
                    ownerProject = GetContainingProject(item)
                    Debug.WriteLine(String.Format(StringTable.ReadString(68454), GetLanguageCode(GetItemKind(item)), item.Name, ownerProject.Name, CType(item.Collection.Parent, EnvDTE.Project).Name))
                ElseIf TypeOf item.Collection.Parent Is EnvDTE.ProjectItem Then
                    containingProject = GetContainingProject(item)
                    Debug.WriteLine(String.Format(StringTable.ReadString(68622), GetLanguageCode(GetItemKind(item)), item.Name, containingProject.Name, CType(item.Collection.Parent, EnvDTE.ProjectItem).Name))
                End If

                ' An item that wraps a sub-project recurses through LogProjectTree so the
                ' sub-project gets its own header; other items recurse into their children.
                If item.SubProject IsNot Nothing Then
                    LogProjectTree(item.SubProject)
                Else
                    LogProjectItems(item.ProjectItems)
                End If
            Next
        End If
    End Sub

End Module
End Namespace
