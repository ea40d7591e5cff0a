' Gathers helpers that turn Visual Studio automation objects (the shared Dte, its windows,
' solutions, projects and project items) into names, directories, lookup keys and language or
' markup kinds. Most item keys join a project's UniqueName, a separator from StringTable and the
' item's first usable file name, so GetProjectItemFileName feeds the key builders, GetItemLanguage
' and GetProjectItemDirectory. The selection helpers read a hierarchy window fetched from Dte by
' name and resolve selected nodes to a project, item or solution through GetContainingProject. DTE
' failures are mostly caught and turned into empty strings, fallback text or Nothing, with
' LogError recording the exception.
Option Strict Off
Option Explicit On

Imports System.IO
Imports System.Runtime.InteropServices
Imports VB = Microsoft.VisualBasic
Imports Microsoft.VisualStudio.CommandBars
Imports System
Imports EnvDTE
Imports EnvDTE80
Imports System.Reflection
Imports System.Windows.Forms
Imports VScodePrint

Namespace App
Partial Module FormatCommand

    REM GETS THE CURRENT OS NAME

    Friend Function GetOperatingSystemName() As String

        ' Default name, kept whenever no case below matches, for example an unlisted platform or
        ' an NT major version above 6.
        Dim OperatingSystemName As String = StringTable.ReadString(67145)

        Select Case Environment.OSVersion.Platform
            Case PlatformID.Win32S
                OperatingSystemName = StringTable.ReadString(67160)
            Case PlatformID.Win32Windows
                ' The Win32Windows family is told apart only by Minor (0, 10 or 90); any other
                ' minor keeps the default name.
                Select Case Environment.OSVersion.Version.Minor
                    Case 0
                        OperatingSystemName = StringTable.ReadString(67183)
                    Case 10
                        ' Revision is compared as text against a StringTable entry, so only that
                        ' exact revision gets the first name and every other one takes the Case
                        ' Else name.
                        Select Case Environment.OSVersion.Version.Revision.ToString
                            Case StringTable.ReadString(67204)
                                OperatingSystemName = StringTable.ReadString(67215)
                            Case Else
                                OperatingSystemName = StringTable.ReadString(67266)
                        End Select
                    Case 90
                        OperatingSystemName = StringTable.ReadString(67287)
                End Select
            Case PlatformID.Win32NT
                ' The NT family is split by Major and then, for 5 and 6, by Minor; Major 6 with
                ' Minor 2 or higher matches no inner case and keeps the default.
                Select Case Environment.OSVersion.Version.Major
                    Case 3
                        OperatingSystemName = StringTable.ReadString(67308)
                    Case 4
                        OperatingSystemName = StringTable.ReadString(67339)
                    Case 5
                        Select Case Environment.OSVersion.Version.Minor
                            Case 0
                                OperatingSystemName = StringTable.ReadString(67368)
                            Case 1
                                OperatingSystemName = StringTable.ReadString(67393)
                            Case 2
                                OperatingSystemName = StringTable.ReadString(67414)
                        End Select
                    Case 6
                        Select Case Environment.OSVersion.Version.Minor
                            Case 0
                                OperatingSystemName = StringTable.ReadString(67439)
                            Case 1
                                OperatingSystemName = StringTable.ReadString(67466)
                        End Select
                End Select
            Case PlatformID.WinCE
                OperatingSystemName = StringTable.ReadString(67485)
            Case PlatformID.Unix
                OperatingSystemName = StringTable.ReadString(67506)
        End Select
        Return OperatingSystemName
    End Function

    REM ================================================================================================================
    Friend Function GetOutputPane(paneName As String, _
                Optional ByVal makeVisible As Boolean = True) As EnvDTE.OutputWindowPane


        ' The window is fetched by a name read from StringTable; the pane collection is reached
        ' through its Object below.
        Dim win = Dte.Windows.Item(StringTable.ReadString(67515)) 'VS keeps track of windows by name

        '
        ' Look for the pane of the specified name. If it is not found then create
        ' a new output pane.
        '
        Dim outputWindow As OutputWindow
        Dim outputWindowPane As OutputWindowPane

        ' When makeVisible is False the window's visibility is left as it was, but the pane is
        ' still activated below.
        If makeVisible Then win.Visible = True

        outputWindow = win.Object

        ' Item throws when no pane has this name, and the Catch turns that into Add, so repeated
        ' calls with one name reuse the same pane instead of creating duplicates.
        Try
            outputWindowPane = outputWindow.OutputWindowPanes.Item(paneName)
        Catch ex As Exception
            outputWindowPane = outputWindow.OutputWindowPanes.Add(paneName)
        End Try

        ' set focus on the output pane

        outputWindowPane.Activate()

        Return outputWindowPane


    End Function

    Friend Function GetProjectDirectory(ByVal project As EnvDTE.Project) As String

        Dim directoryName As String

        ' Any failure reading FullName or parsing it yields an empty string, which callers must
        ' treat as no directory.
        Try
            ' get full path to project

            directoryName = Path.GetDirectoryName(project.FullName)
        Catch ex As Exception
            directoryName = ""

        End Try
        Return directoryName
    End Function

    REM =======================================================================================================================================================================
    Friend Function GetProjectUniqueName(ByVal project As EnvDTE.Project) As String

        Dim VALUE As String
        Try
            ' On failure the same fallback text is returned as by GetProjectKey, so a failed name
            ' and a failed key are indistinguishable.
            VALUE = project.UniqueName
        Catch ex As Exception
            VALUE = StringTable.ReadString(67592)
        End Try
        Return VALUE
    End Function

    Friend Function GetProjectKey(ByVal project As EnvDTE.Project) As String

        Dim VALUE As String
        Try
            ' The key is UniqueName plus a suffix from StringTable; GetSolutionKey and
            ' BuildItemUniqueName end with the same suffix.
            VALUE = project.UniqueName & StringTable.ReadString(67611)
        Catch ex As Exception
            VALUE = StringTable.ReadString(67592)
        End Try
        Return VALUE
    End Function

    REM ==================================================================================================================
    Friend Function GetProjectItemDirectory(ByVal projectItem As EnvDTE.ProjectItem) As String

        ' A directory is returned only for items with at least one file whose kind from
        ' GetItemKind equals the StringTable entry; every other item gives an empty string.
        If Not projectItem.FileCount < 1 Then
            If GetItemKind(projectItem) = StringTable.ReadString(7376) Then
                Return Path.GetDirectoryName(GetProjectItemFileName(projectItem))
            End If
        End If
        Return ""

    End Function

    REM ===================================================================================================================
    Friend Function GetProjectItemFileName(ByVal projectItem As EnvDTE.ProjectItem) As String

        Dim fileName As String = ""

        ' Index 0 is read first; if it throws or gives Nothing, index 1 is tried, so an item that
        ' rejects index 0 still yields a name.
        If projectItem.FileCount > 0 Then

            Try

                fileName = projectItem.FileNames(0)

                If fileName Is Nothing Then
                    fileName = ""
                End If

            Catch
                fileName = ""

            End Try

            ' The retry runs only when index 0 produced nothing usable.
            If fileName = "" And projectItem.FileCount > 0 Then

                Try

                    fileName = projectItem.FileNames(1)
                    If fileName Is Nothing Then
                        fileName = ""
                    End If
                Catch
                    fileName = ""
                End Try
            End If
        End If

        ' Empty when the item has no files or both reads failed.
        Return fileName

    End Function

    REM =========================================================================================================================
    REM THIS FUNNY BUSINESS AROUND FILENAME IS BECAUSE I WANTED TO ADD PROJECT OFFSET AND ID TO TAG FOR USE IN NOTIFICATION HANDLER

    Friend Function BuildItemKeyWithProject(ByVal project As EnvDTE.Project, _
                ByVal projectItem As EnvDTE.ProjectItem) As String
        Dim key As String

        ' The log message is built outside the Try, so a failure while reading Name, Kind or the
        ' file name here reaches the caller instead of LogError.
        Dim message As String = String.Format(StringTable.ReadString(67624), projectItem.Name, GetProjectItemFileName(projectItem), _
                                     projectItem.Kind)
        ' Starting from an empty key means a Nothing project or a caught exception both return an
        ' empty string.
        key = ""

        Try
            Logger.BeginAction(StringTable.ReadString(27787), StringTable.ReadString(67647), "")

            If Not project Is Nothing Then
                ' The key is UniqueName, the separator, then the file name; for UniqueName A and
                ' file F it reads A, separator, F, with no trailing suffix.
                key = project.UniqueName & StringTable.ReadString(1236) & GetProjectItemFileName(projectItem)
            End If

        Catch ex As Exception

            LogError(ex, message)

        End Try
        Return key


    End Function

    REM ===============================================================================================================================================================
    REM THIS FUNNY BUSINESS AROUND FILENAME IS BECAUSE I WANTED TO ADD PROJECT OFFSET AND ID TO TAG FOR USE IN NOTIFICATION HANDLER

    Friend Function BuildItemKey(ByVal projectItem As EnvDTE.ProjectItem) As String
        Dim key As String

        Dim message As String = String.Format(StringTable.ReadString(67624), projectItem.Name, GetProjectItemFileName(projectItem), _
                                     projectItem.Kind)
        Dim containingProject As EnvDTE.Project = Nothing
        ' As in BuildItemKeyWithProject, an empty key is returned when no project is found or an
        ' exception is caught.
        key = ""

        Try

            Logger.BeginAction(StringTable.ReadString(27787), StringTable.ReadString(67647), "") 'TRACE

            ' The project comes from the item itself rather than from the caller, so the key
            ' matches BuildItemKeyWithProject only when that caller passes the containing project.
            containingProject = GetContainingProject(projectItem)

            If Not containingProject Is Nothing Then
                key = containingProject.UniqueName & StringTable.ReadString(1236) & GetProjectItemFileName(projectItem)
            End If

        Catch ex As Exception

            LogError(ex, message)

        End Try

        Return key


    End Function

    REM ===========================================================================================================
    REM THIS FUNNY BUSINESS AROUND FILENAME IS BECAUSE I WANTED TO ADD PROJECT OFFSET AND ID TO TAG FOR USE IN NOTIFICATION HANDLER

    Friend Function BuildItemUniqueName(ByVal projectItem As EnvDTE.ProjectItem) As String
        ' Unlike BuildItemKey there is no Try here, so an exception reaches the caller.
        Dim containingProject As EnvDTE.Project = GetContainingProject(projectItem)
        ' The result equals the BuildItemKey value followed by the suffix used by GetProjectKey
        ' and GetSolutionKey.
        Return containingProject.UniqueName & StringTable.ReadString(1236) & GetProjectItemFileName(projectItem) & StringTable.ReadString(67611)


    End Function

    REM ====================================================================================================================================================================
    REM GET THE FILE TYPE ENUM
    Friend Function GetItemLanguage(ByVal projectItem As EnvDTE.ProjectItem) As LanguageKind
        Dim language As LanguageKind
        ' UNKNOWN is returned only for a Nothing item; otherwise the Extensions lookup decides.
        language = LanguageKind.UNKNOWN
        REM CHECK FOR NOTHING
        If Not projectItem Is Nothing Then
            REM GET THE FILE EXTENSION
            Dim extension As String
            ' GetExtension returns the extension with its leading dot, or an empty string when the
            ' file name has none; it is upper-cased before the lookup.
            extension = System.IO.Path.GetExtension(GetProjectItemFileName(projectItem))
            language = Extensions.GetLanguage(extension.ToUpper)
        End If
        Return language
    End Function

    Friend Function GetLanguageFromName(ByVal extension As String) As LanguageKind
        ' Unlike GetItemLanguage the extension is used as given, not upper-cased, and an unlisted
        ' extension maps to BASIC rather than UNKNOWN.
        If Extensions.ContainsExtension(extension) Then
            REM GET FILE TYPE ENUM FROM DICTIONARY
            Return Extensions.Item(extension).Style
        Else
            Return LanguageKind.BASIC
        End If

    End Function

    REM =======================================================================================================================================

    Friend Function ParseVersionKind(ByVal text As String) As Defaults.MarkupKind


        Dim result As Defaults.MarkupKind
        Dim kindText As String
        Dim workText As String = ""
        kindText = ""
        ' Text2 is the result whenever no recognised prefix is found in either branch.
        result = Defaults.MarkupKind.Text2
        workText = text

        ' Two parsing paths are chosen by whether a StringTable marker occurs in the text.
        If ContainsText(workText, StringTable.ReadString(28893)) Then

            ' The text is normalised by one replacement and by removing every occurrence of
            ' another StringTable entry before any marker is searched; the Else branch skips this
            ' step.
            workText = Replace(workText, StringTable.ReadString(67680), StringTable.ReadString(67685)).Replace(StringTable.ReadString(465), "")

            Dim afterMarker As String = GetTextAfter(workText, StringTable.ReadString(67698))
            ' The version text is what follows two successive markers, trimmed, stripped of one
            ' StringTable entry and upper-cased, then matched by prefix.
            Dim versionText As String = GetTextAfter(afterMarker, StringTable.ReadString(21679)).Trim.Replace(StringTable.ReadString(67715), "").ToUpper

            ' Select Case True checks the cases in order and the first matching prefix wins; two
            ' different prefixes both give Opening.
            Select Case True
                Case StartsWithIgnoreCase(versionText, StringTable.ReadString(67718))
                    result = Defaults.MarkupKind.Opening
                Case StartsWithIgnoreCase(versionText, StringTable.ReadString(19733))
                    result = Defaults.MarkupKind.Opening
                Case StartsWithIgnoreCase(versionText, StringTable.ReadString(67723))
                    result = Defaults.MarkupKind.Closing
                Case StartsWithIgnoreCase(versionText, StringTable.ReadString(67728))
                    result = Defaults.MarkupKind.Directive
                Case Else
                    result = Defaults.MarkupKind.Text2
            End Select

        Else

            ' Three successive GetTextAfter calls narrow the text here; only one prefix is
            ' recognised, and any other value stays Text2.
            Dim afterMarker = GetTextAfter(workText, StringTable.ReadString(67733))
            Dim afterSeparator = GetTextAfter(afterMarker, StringTable.ReadString(21679))
            Dim versionText As String = GetTextAfter(afterSeparator, StringTable.ReadString(67742)).Trim.Replace(StringTable.ReadString(67715), "").ToUpper
            If StartsWithIgnoreCase(versionText, StringTable.ReadString(19733)) Then
                result = Defaults.MarkupKind.Opening
            End If
        End If
        Return result


    End Function

    REM WORK OUT CORRECT PROJECT IF THERE IS MULTIPLE PROJECTS IN SOLUTION.
    REM returns NULL if solution has no project or is solution node selected
    Friend Function GetSelectedProject() As EnvDTE.Project

        Dim message As String = ""
        Dim project As EnvDTE.Project
        Dim projectItem As EnvDTE.ProjectItem = Nothing
        project = Nothing

        Try

            Logger.BeginAction(StringTable.ReadString(27787), StringTable.ReadString(67755), "") 'TRACE

            REM GET THE CURRENT SELECTED FILE IN SOLUTION EXPLORER
            Dim hierarchy As EnvDTE.UIHierarchy
            ' The window is fetched by a StringTable name and cast to UIHierarchy; SelectedItems
            ' holds the current selection in that hierarchy.
            hierarchy = Dte.Windows.Item(StringTable.ReadString(66405)).Object
            Dim items As System.Array = hierarchy.SelectedItems

            ' With several items selected, the last project in selection order wins. A selected
            ' item resolves to its containing project. The result is Nothing when no project or
            ' item node is selected.
            For Each currentitem As EnvDTE.UIHierarchyItem In items
                If TypeOf currentitem.Object Is EnvDTE.Project Then
                    project = currentitem.Object
                ElseIf TypeOf currentitem.Object Is EnvDTE.ProjectItem Then
                    projectItem = currentitem.Object
                    project = GetContainingProject(projectItem)
                End If
            Next

        Catch ex As Exception

            ' The message is empty, so the log carries only the exception; the project found
            ' before the failure, or Nothing, is returned.
            LogError(ex, message)


            Return project
        End Try
        Return project
    End Function

    Friend Function GetSelectedProjectItem2() As EnvDTE.ProjectItem

        Dim message As String = ""
        Dim projectItem As EnvDTE.ProjectItem = Nothing
        Dim project As EnvDTE.Project = Nothing

        Try

            Logger.BeginAction(StringTable.ReadString(27787), StringTable.ReadString(67792), "") 'TRACE

            REM GET THE CURRENT SELECTED FILE IN SOLUTION EXPLORER
            Dim hierarchy As EnvDTE.UIHierarchy
            hierarchy = Dte.Windows.Item(StringTable.ReadString(66405)).Object
            Dim items As System.Array = hierarchy.SelectedItems

            ' Only ProjectItem nodes count, and the last one in the selection wins; with only
            ' projects or the solution selected the result is Nothing.
            For Each currentitem As EnvDTE.UIHierarchyItem In items

                If TypeOf currentitem.Object Is EnvDTE.ProjectItem Then
                    projectItem = currentitem.Object
                End If

            Next

        Catch ex As Exception

            LogError(ex, message)

        End Try
        Return projectItem
    End Function

    Friend Function GetSelectedSolution() As EnvDTE.Solution

        Dim message As String = ""
        Dim project As EnvDTE.Project
        Dim projectItem As EnvDTE.ProjectItem = Nothing
        project = Nothing
        Dim solution As EnvDTE.Solution = Nothing

        Try

            Logger.BeginAction(StringTable.ReadString(27787), StringTable.ReadString(67837), "") 'TRACE

            REM GET THE CURRENT SELECTED FILE IN SOLUTION EXPLORER
            Dim hierarchy As EnvDTE.UIHierarchy
            hierarchy = Dte.Windows.Item(StringTable.ReadString(66405)).Object
            Dim items As System.Array = hierarchy.SelectedItems

            For Each currentitem As EnvDTE.UIHierarchyItem In items
                ' A solution node gives the solution directly; a project or item reaches it
                ' through DTE.Solution, and the last selected node decides the result.
                If TypeOf currentitem.Object Is EnvDTE.Solution Then

                    solution = currentitem.Object

                ElseIf TypeOf currentitem.Object Is EnvDTE.Project Then

                    project = currentitem.Object
                    solution = project.DTE.Solution

                ElseIf TypeOf currentitem.Object Is EnvDTE.ProjectItem Then

                    projectItem = currentitem.Object
                    project = GetContainingProject(projectItem)
                    solution = project.DTE.Solution

                End If
            Next

        Catch ex As Exception

            LogError(ex, message)


            ' Whatever solution was found before the exception, or Nothing, is returned.
            Return solution
        End Try
        Return solution
    End Function

    REM ============================================================================================================================================================
    Friend Function GetConfigFilePath() As String
        Dim executingAssembly As Assembly = Assembly.GetExecutingAssembly()
        ' The file name is built by formatting one StringTable entry with another and placed in
        ' the directory of the executing assembly.
        Return Path.Combine(Path.GetDirectoryName(executingAssembly.Location), String.Format(StringTable.ReadString(67876), StringTable.ReadString(67909)))
    End Function

    REM =============================================================================================================================================================================
    REM ADDED TO TEST WHETHER SHIPPABLE DLL IS A WORKING SATELLITE ASSEMBLY
    Friend Function GetDefaultFilePath() As String
        Dim executingAssembly As Assembly = Assembly.GetExecutingAssembly()
        ' The file is looked for beside the executing assembly rather than in the solution or
        ' project folder.
        Return Path.Combine(Path.GetDirectoryName(executingAssembly.Location), StringTable.ReadString(67952))
    End Function

    Friend Function GetSolutionFullName(ByVal solution As EnvDTE.Solution) As String
        Return solution.FullName

    End Function

    Friend Function GetSolutionKey(ByVal solution As EnvDTE.Solution) As String
        ' Uses the same suffix as GetProjectKey, so solution and project keys differ only in the
        ' leading full name.
        Return solution.FullName & StringTable.ReadString(67611)

    End Function


    REM *************************************************************************************************************************
    REM *************************************************************************************************************************


    Friend Function GetLineWithoutIndent(ByVal editPoint As EnvDTE.EditPoint, _
                                ByVal lineNumber As Integer, _
                                ByVal indent As Integer) As String

        Dim lineText As String
        ' Asking for lines lineNumber to lineNumber plus one returns just that line, because the
        ' end line is exclusive.
        lineText = editPoint.GetLines(lineNumber, lineNumber + 1)
        ' The indent is measured on the result of ExpandTabs, not on the raw line from the editor.
        lineText = ExpandTabs(lineText, 0, Defaults.MarkupKind.Text2)

        REM NEW WAY OF CALCULATING LENGTH - THIS WAY CRAP WON'T HAPPEN IF STUFF AT START OF STRING
        If indent > 0 Then
            ' Positions are 1-based to match Mid; zero remains for an empty line or one made only
            ' of fill characters, and such lines are never cut.
            Dim firstTextPosition As Integer = 0
            Dim charIndex As Integer
            For charIndex = 1 To lineText.Length
                If Mid(lineText, charIndex, 1) <> StringTable.ReadString(465) Then
                    firstTextPosition = charIndex
                    Exit For
                End If
            Next

            ' Leading text is removed only when the first text position is greater than indent, so a
            ' line indented less than indent is returned whole. For example, with indent 4, a line
            ' with four leading fill characters has its first text at position 5, and the first
            ' four characters are cut. A line with two leading characters has its first text at
            ' position 3 and is kept unchanged.
            If firstTextPosition > indent Then lineText = Mid(lineText, indent + 1)


        End If

        ' The line is returned expanded even when indent is zero or nothing is cut.
        Return lineText

    End Function

    REM ****************************************************************************************************************************

    Friend Sub ReadTreeNodeId(ByRef node As TreeNode, ByRef id As Integer)
        Dim message As String = ""
        Try

            Logger.BeginAction(StringTable.ReadString(27787), StringTable.ReadString(68009), "") 'TRACE

            ' When node is Nothing, id keeps whatever value the caller passed in.
            If Not node Is Nothing Then

                ' Tag is converted through its text; a Nothing Tag or non-numeric text throws, the
                ' error is logged and id keeps its prior value.
                id = CInt(node.Tag.ToString)

            End If

        Catch ex As Exception
            LogError(ex, message)

        End Try

    End Sub
    REM ======================================================================================================================================================================


End Module
End Namespace
