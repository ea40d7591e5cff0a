' Provides helpers for a Visual Studio automation module. They map language and project-kind keys
' from StringTable to codes and display names, check and copy files, and match file paths against
' exclude patterns. They also find the current project item, project or solution from the active
' document or from the items selected in a UI hierarchy window. The selection helpers depend on
' each other: GetSelectedProject2 asks GetSelectedProjectItem first and only then reads the
' hierarchy selection. Each selection helper logs exceptions through LogError and returns Nothing
' or a partial result instead of throwing.
Imports System.Reflection
Imports System.IO
Imports EnvDTE
Imports EnvDTE80
Imports VScodePrint

Namespace App

    Partial Module FormatCommand


#Region " T y p e  F u n c t i o n "

        ''' <summary>
        ''' Maps one of six language keys to its code by comparing against StringTable entries. The
        ''' same six keys are used by GetLanguageDisplayName, so a key accepted here also has a
        ''' display name there. Any other input, including Nothing, falls to Case Else and yields an
        ''' empty string.
        ''' </summary>
        Friend Function GetLanguageCode(ByVal vLanguage As String) As String

            Select Case vLanguage
                Case StringTable.ReadString(8875)
                    Return StringTable.ReadString(64262)
                Case StringTable.ReadString(7376)
                    Return StringTable.ReadString(64339)
                Case StringTable.ReadString(12999)
                    Return StringTable.ReadString(64432)
                Case StringTable.ReadString(13153)
                    Return StringTable.ReadString(64529)
                Case StringTable.ReadString(38923)
                    Return StringTable.ReadString(64624)
                Case StringTable.ReadString(13076)
                    Return StringTable.ReadString(64713)
                Case Else
                    Return ""
            End Select

        End Function

#End Region

#Region " g e t   P a r a m e t e r "

        ''' <summary>
        ''' Uses the same six language keys as GetLanguageCode but returns a display name. Unlike
        ''' GetLanguageCode, an unknown key comes back unchanged rather than empty, so callers can
        ''' show it directly.
        ''' </summary>
        Friend Function GetLanguageDisplayName(ByVal vLanguage As String) As String

            Select Case vLanguage
                Case StringTable.ReadString(8875)
                    Return StringTable.ReadString(64808)
                Case StringTable.ReadString(7376)
                    Return StringTable.ReadString(64817)
                Case StringTable.ReadString(12999)
                    Return StringTable.ReadString(64844)
                Case StringTable.ReadString(13153)
                    Return StringTable.ReadString(64875)
                Case StringTable.ReadString(38923)
                    Return StringTable.ReadString(64904)
                Case StringTable.ReadString(13076)
                    Return StringTable.ReadString(64927)
                Case Else
                    ' Unknow Parameter => return value
                    Return vLanguage
            End Select

        End Function

        ''' <summary>
        ''' Identifies a project kind by comparing the uppercased input against table entries and
        ''' returns a readable name, or String.Empty when nothing matches. Passing Nothing throws at
        ''' ToUpper, before the Select is reached.
        ''' </summary>
        Friend Function GetProjectKindName(ByVal projectKind As String) As String

            ' Uppercase
            Dim sVALUE As String = projectKind.ToUpper

            ' Labels followed by .ToUpper are compared case-insensitively. The remaining labels
            ' match only when the table text is already in uppercase, because the input has been
            ' uppercased.
            Select Case sVALUE
                Case StringTable.ReadString(64956).ToUpper
                    Return StringTable.ReadString(65033)
                Case StringTable.ReadString(65052).ToUpper
                    Return StringTable.ReadString(65129)
                Case StringTable.ReadString(65156)
                    Return StringTable.ReadString(65233)
                Case StringTable.ReadString(65262)
                    Return StringTable.ReadString(65339)
                Case StringTable.ReadString(65364)
                    Return StringTable.ReadString(65441)
                Case StringTable.ReadString(65474).ToUpper
                    Return StringTable.ReadString(64808)
                Case StringTable.ReadString(65551).ToUpper
                    Return StringTable.ReadString(65628)
                Case StringTable.ReadString(65655).ToUpper
                    Return StringTable.ReadString(65732)
                Case StringTable.ReadString(65751).ToUpper
                    Return StringTable.ReadString(65828)
                Case StringTable.ReadString(65849)
                    Return StringTable.ReadString(65926)
                Case StringTable.ReadString(65963)
                    Return StringTable.ReadString(66040)
                Case StringTable.ReadString(66063)
                    Return StringTable.ReadString(66140)

                Case Else
                    ' Unknow Parameter => return empty
                    Return String.Empty

            End Select

        End Function

        ''' <summary>
        ''' Pumps the pending Windows Forms message queue so the UI can repaint or respond during a
        ''' long loop. Queued events, including user commands, can run inside this call.
        ''' </summary>
        Friend Sub ProcessMessages()

            System.Windows.Forms.Application.DoEvents()

        End Sub

#End Region

#Region " C l o s e   B u t t o n "

        ''' <summary>
        ''' Enables or disables the Close command in the window's system menu. Passing False to
        ''' GetSystemMenu returns the window's existing menu copy rather than resetting it.
        ''' </summary>
        Private Sub SetCloseButtonEnabled(ByRef hWnd As Long, ByVal ShowIt As Boolean)

            Try

                Dim hMenu As IntPtr : hMenu = GetSystemMenu(CType(hWnd, IntPtr), False)
                ' 0 requests the enabled state. 3 combines the Win32 grayed and disabled flags, so
                ' the Close item is both dimmed and unusable.
                Dim enableType As Integer : enableType = 0

                If Not ShowIt Then
                    enableType = 3
                End If

                ' Command Enable/Disable (SC_CLOSE)
                EnableMenuItem(hMenu, ScClose, enableType)

            Catch ex As Exception
                ' Any failure is reported in a message box instead of propagating to the caller.
                MsgBox(ex.Message)
            End Try

        End Sub

#End Region

#Region " S t r i n g "

        ''' <summary>
        ''' Uses String.EndsWith with its default comparison, which is case-sensitive and
        ''' culture-sensitive. The ByRef arguments are only read, and Nothing for either string
        ''' throws.
        ''' </summary>
        Friend Function EndsWithText(ByRef vStringMain As String, ByRef vStringFind As String) As Boolean

            Return vStringMain.EndsWith(vStringFind)

        End Function

        ''' <summary>
        ''' Returns True when the lowercased path, or just its file name, matches any exclude line
        ''' under the VB Like operator. Example: the line "*.designer.vb" matches
        ''' "C:\Src\Form1.Designer.vb" through its file name.
        ''' </summary>
        Friend Function MatchesExcludePattern(ByVal filePath As String, ByRef pattern As String) As Boolean

            Dim found As Boolean = False

            filePath = filePath.ToLower

            Dim patterns() As String
            ' The exclude patterns are prepended and doubled backslashes collapsed before
            ' splitting. pattern is ByRef, so the caller's variable is overwritten and afterwards
            ' holds the last line examined, trimmed and lowercased.
            pattern = (Options.ExcludePatterns & pattern).Replace("\\", "\")
            patterns = pattern.Split(vbLf)

            For i As Integer = 0 To patterns.Length - 1

                ' Trim also strips a trailing carriage return left on each line by splitting CRLF
                ' text on vbLf. Lowercasing both sides makes the Like comparison ignore case.
                pattern = patterns(i).Trim.ToLower

                ' Blank lines, lines starting with "#" and lines with the other table prefix are
                ' skipped. Skipping "#" lines matters because a "#" inside a Like pattern would
                ' otherwise match a single digit.
                If pattern.Equals("") Or pattern.StartsWith(StringTable.ReadString(10782)) Or pattern.StartsWith("#") Then
                    Continue For
                End If

                ' The full path is tried first, so patterns containing directory parts still work.
                ' Testing the bare file name lets simple name masks match files in any folder.
                If filePath Like pattern _
                    Or System.IO.Path.GetFileName(filePath) Like pattern Then

                    found = True
                    Exit For

                End If

            Next

            Return found

        End Function

#End Region

#Region " F i l e   f u n c t i o n "

        ''' <summary>
        ''' Copies vFile into vDirectory under the same name and returns the new path. The directory
        ''' is created if it is missing, and an existing target file is overwritten.
        ''' </summary>
        Friend Function CopyToDirectory(ByVal vFile As String, ByVal vDirectory As String) As String

            Dim vReturn As String
            Dim vName As String
            Dim myfi As FileInfo
            Dim vTarget As String
            Dim vMessage As String

            Try

                myfi = New FileInfo(vFile)
                vName = myfi.Name

                If Not Directory.Exists(vDirectory) Then
                    Directory.CreateDirectory(vDirectory)
                End If

                myfi = New FileInfo(vFile)

                ' When the source file does not exist, nothing is copied; the user sees an error
                ' message and the result is String.Empty.
                If myfi.Exists Then
                    vTarget = Path.Combine(vDirectory, vName)
                    myfi.CopyTo(vTarget, True)
                    Return vTarget
                End If

                vMessage = String.Format(Messages.GetTextByEnum(SymbolKind.Errors, StringTable.ReadString(38910)), vFile, vDirectory)
                ShowMessage(vMessage, "", MsgBoxStyle.Critical)
                vReturn = String.Empty

            Catch ex As Exception
                vMessage = String.Format(Messages.GetTextByEnum(SymbolKind.Errors, StringTable.ReadString(40129)), vFile, vDirectory, ex.ToString)
                ShowMessage(vMessage, "", MsgBoxStyle.Critical)
                vReturn = String.Empty
            End Try

            Return vReturn

        End Function

        ''' <summary>
        ''' FileInfo.Exists returns False instead of throwing for a missing file, for a path that
        ''' names a directory, or when access is denied.
        ''' </summary>
        Friend Function FileExists(ByVal vFile As String) As Boolean
            Dim myfi As New FileInfo(vFile)
            Return myfi.Exists
        End Function

        ''' <summary>
        ''' Like FileExists, this reports False rather than throwing when the folder is absent or
        ''' cannot be examined.
        ''' </summary>
        Friend Function DirectoryExists(ByVal vDirectory As String) As Boolean
            Dim myFolder As New DirectoryInfo(vDirectory)
            Return myFolder.Exists
        End Function

#End Region

#Region " C u r r e n t   F o l d e r "

        ''' <summary>
        ''' Returns the folder holding the executing assembly's file, which is where
        ''' GetAssemblyRelativePath also looks.
        ''' </summary>
        Friend Function GetAssemblyDirectory() As String
            Dim assem As Assembly = Assembly.GetExecutingAssembly()
            Return Path.GetDirectoryName(assem.Location)
        End Function

        ''' <summary>
        ''' Builds the roaming application-data path followed by the product name. The folder is not
        ''' created or checked here.
        ''' </summary>
        Friend Function GetAppDataPath() As String

            Dim assem As Assembly = Assembly.GetExecutingAssembly()
            Return String.Format("{0}\{1}", _
                                 Environment.GetFolderPath(Environment.SpecialFolder.ApplicationData), _
                                 My.Application.Info.ProductName)

        End Function

#End Region

#Region " O p e n   D i a l o g   F i l e s "

        ''' <summary>
        ''' Each entry holds a description and its semicolon-separated patterns around a bar, the
        ''' layout a file-dialog filter uses once entries are joined with "|".
        ''' </summary>
        Friend Function GetDefaultFilters() As String()

            Return New String() {"C++ Source Files (*.cpp, *.c) | *.cpp;*.c", _
                                 "Rebol Script Files (*.r) | *.r"}

        End Function

#End Region

#Region " C u r r e n t   P a r t  -  E n v D T E "

        ''' <summary>
        ''' Builds a text signature from the first file name of the element's project item, a line
        ''' feed, and the element's full name. Functions get a further line such as "Parameters : a
        ''' As Integer, b As String".
        ''' </summary>
        Friend Function BuildMethodSignature(ByVal proj As EnvDTE.Project, _
                                             ByVal ce As EnvDTE.CodeElement) As String
            Dim assemblyName As String = ""
            Dim vReturn As String
            Try

                ' Projects without an AssemblyName property leave assemblyName empty instead of
                ' failing.
                assemblyName = proj.Properties.Item("AssemblyName").Value.ToString
            Catch ex As System.Exception
                assemblyName = ""
            End Try
            vReturn = ce.FullName

            Dim signature As String
            signature = String.Concat(ce.ProjectItem.FileNames(0), _
                                       vbLf, vReturn)

            Select Case ce.Kind

                Case vsCMElement.vsCMElementFunction

                    Dim parameterList As String
                    Dim cf As EnvDTE.CodeFunction = CType(ce, EnvDTE.CodeFunction)
                    parameterList = ""

                    ' A parameter whose name or type cannot be read is skipped silently, so the
                    ' list may hold fewer entries than the function has.
                    For Each cp As EnvDTE.CodeParameter In cf.Parameters
                        Try
                            If parameterList = "" Then
                                parameterList = String.Concat(cp.Name, " As ", cp.Type.AsString)
                            Else
                                parameterList = parameterList & ", " & cp.Name & " As " & cp.Type.AsString
                            End If
                        Catch e As System.Exception
                        End Try
                    Next

                    signature = signature & vbLf & "Parameters : " & parameterList
            End Select

            Return signature

        End Function

#End Region

#Region " C u r r e n t   P a r t  -  E n v D T E "

        ''' <summary>
        ''' Finds the project for the current context. It first uses GetSelectedProjectItem and
        ''' takes that item's containing project.
        ''' </summary>
        Friend Function GetSelectedProject2() As EnvDTE.Project

            Dim context As String = ""

            Dim selectedProject As EnvDTE.Project
            Dim selectedProjectItem As EnvDTE.ProjectItem = Nothing
            selectedProject = Nothing

            Try
                Logger.BeginAction(StringTable.ReadString(27787), StringTable.ReadString(66370), "")

                selectedProjectItem = GetSelectedProjectItem()

                ' With no item found, it walks the hierarchy window's selection. When several
                ' nodes are selected, the last project or project item examined wins.
                If selectedProjectItem Is Nothing Then

                    Dim uih As EnvDTE.UIHierarchy
                    uih = CType(Dte.Windows.Item(StringTable.ReadString(66405)).Object, EnvDTE.UIHierarchy)
                    Dim myArray As Array = uih.SelectedItems

                    For Each uiItem As EnvDTE.UIHierarchyItem In myArray

                        Dim selected As Object = uiItem.Object

                        If TypeOf selected Is EnvDTE.Project Then
                            selectedProject = CType(selected, EnvDTE.Project)
                        ElseIf TypeOf selected Is EnvDTE.ProjectItem Then
                            selectedProjectItem = CType(selected, EnvDTE.ProjectItem)
                            ' A project item whose containing project cannot be resolved resets
                            ' the result to Nothing. This holds unless a later selected node sets
                            ' it again.
                            Try
                                selectedProject = GetContainingProject(selectedProjectItem)
                            Catch ex As System.Exception
                                selectedProject = Nothing
                            End Try
                        End If

                    Next
                Else
                    selectedProject = selectedProjectItem.ContainingProject
                End If

            Catch ex As System.Exception
                LogError(ex, context)
            End Try

            Return selectedProject

        End Function

        ''' <summary>
        ''' Finds the current project item, preferring the active document's item, then
        ''' GetSelectedProjectItem2, then the hierarchy selection.
        ''' </summary>
        Friend Function GetSelectedProjectItem() As EnvDTE.ProjectItem

            Dim context As String = ""
            Dim selectedProjectItem As ProjectItem
            selectedProjectItem = Nothing
            Dim selectedProject As EnvDTE.Project
            selectedProject = Nothing

            Try

                Logger.BeginAction(StringTable.ReadString(27787), StringTable.ReadString(66482), "")

                Dim doc As EnvDTE.Document
                doc = Nothing

                ' Reading ActiveDocument can throw when no document is open, so the error is
                ' swallowed and doc stays Nothing.
                Try
                    doc = Dte.ActiveDocument
                Catch ex As System.Exception
                End Try

                If doc Is Nothing Then
                    selectedProjectItem = GetSelectedProjectItem2()
                Else
                    If TypeOf Dte.ActiveDocument.ProjectItem Is EnvDTE.ProjectItem Then
                        selectedProjectItem = Dte.ActiveDocument.ProjectItem
                    End If
                End If

                ' As a last fallback it uses the hierarchy window's selection, where the last
                ' selected ProjectItem wins and other node types are ignored.
                If selectedProjectItem Is Nothing Then
                    Dim uih As EnvDTE.UIHierarchy
                    uih = CType(Dte.Windows.Item(StringTable.ReadString(66405)).Object, EnvDTE.UIHierarchy)
                    Dim myArray As Array = uih.SelectedItems
                    For Each selectedItem As EnvDTE.UIHierarchyItem In myArray
                        Dim selected As Object = selectedItem.Object
                        If TypeOf selected Is EnvDTE.ProjectItem Then
                            selectedProjectItem = CType(selected, EnvDTE.ProjectItem)
                        End If
                    Next
                End If

            Catch ex As System.Exception
                LogError(ex, context)
            End Try

            Return selectedProjectItem

        End Function

        ''' <summary>
        ''' Finds the solution behind the hierarchy selection. A selected solution is used directly,
        ''' and a project or project item leads to its solution through the automation object. With
        ''' several nodes selected, the last resolvable one determines the result.
        ''' </summary>
        Friend Function GetSelectedSolution2() As EnvDTE.Solution

            Dim context As String = ""
            Dim selectedProjectItem As EnvDTE.ProjectItem = Nothing
            Dim selectedProject As EnvDTE.Project = Nothing
            Dim selectedSolution As EnvDTE.Solution = Nothing

            Try

                Logger.BeginAction(StringTable.ReadString(27787), StringTable.ReadString(66525), "")

                Dim uih As EnvDTE.UIHierarchy
                uih = CType(Dte.Windows.Item(StringTable.ReadString(66405)).Object, EnvDTE.UIHierarchy)
                Dim myArray As Array = uih.SelectedItems
                For Each selectedItem As EnvDTE.UIHierarchyItem In myArray

                    Dim selected As Object = selectedItem.Object
                    If TypeOf selected Is EnvDTE.Solution Then
                        selectedSolution = CType(selected, EnvDTE.Solution)
                    ElseIf TypeOf selected Is EnvDTE.Project Then
                        selectedProject = CType(selected, EnvDTE.Project)
                        selectedSolution = selectedProject.DTE.Solution

                    ElseIf TypeOf selected Is EnvDTE.ProjectItem Then
                        selectedProjectItem = CType(selected, EnvDTE.ProjectItem)
                        Try
                            selectedProject = GetContainingProject(selectedProjectItem)
                            selectedSolution = selectedProject.DTE.Solution
                        Catch ex As System.Exception
                            selectedSolution = Nothing
                        End Try
                    End If
                Next

            Catch ex As System.Exception
                LogError(ex, context)
            End Try

            Return selectedSolution

        End Function

#End Region

#Region " S O L U T I O N "

        ''' <summary>
        ''' Combines the assembly folder with the fixed file name "StarSolution.xml". The file's
        ''' existence is not checked.
        ''' </summary>
        Friend Function GetAssemblyRelativePath() As String

            Dim assem As Assembly = Assembly.GetExecutingAssembly()

            Return Path.Combine(Path.GetDirectoryName(assem.Location), _
                                 "StarSolution.xml")

        End Function

#End Region

    End Module

End Namespace
