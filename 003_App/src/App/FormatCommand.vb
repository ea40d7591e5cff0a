' Holds the add-in's shared module-level state and a few helpers for strings and files. It gathers
' Win32 declarations with their flag values, project-kind identifier strings, several host DTE2
' references, and the flags and counters that print, preview and smart-format runs read and write.
' Many string fields and the InvariantCulture field are filled from StringTable when the module is
' first touched, so StringTable must work before any member here is used. The helpers split text
' at the first case-insensitive match, copy a directory tree recursively, and copy one file,
' returning an empty string on failure.
Imports BelveNex.PrintPreview

Namespace App
Partial Module FormatCommand
#Region "{Member Variables}"
    Private Const ModuleName As String = "basMain"

    Friend Const BufferSize As Integer = 4096
    Friend Const StateDisabled As Integer = 2
    Friend Const StateEnabled As Integer = 1
    Friend Const NullChar As Char = Chr(0)
    Friend Const OffsetInFile As Integer = 14
    Friend Const OffValue As Integer = 0
    Friend Const OffStrLen As Integer = 6
    Friend Const PageNoStart As Integer = 5
    ''' <summary>
    ''' DumpMask equals DumpRowWidth minus one, so an offset And DumpMask gives the column within a
    ''' 16-wide row; for example 37 And 15 = 5.
    ''' </summary>
    Friend Const DumpMask As Integer = 15
    Friend Const PromptPageStart As Integer = 4
    Friend Const DumpRowWidth As Integer = 16
    Friend Const CustomScaling As Integer = 17

    Friend Const StartOfHeading As Char = Chr(1)
    ''' <summary>
    ''' Matches the Windows MAX_PATH limit of 260 characters, which includes the terminating null.
    ''' </summary>
    Friend Const MaxPath As Integer = 260
    ''' <summary>
    ''' These are EnableMenuItem flags, and MF_BYCOMMAND is zero, so it only marks the item id as a
    ''' command id rather than a position; MfByCommand Or MfGrayed therefore equals 1.
    ''' </summary>
    Private Const MfDisabled As Integer = 2
    Private Const MfByCommand As Integer = &H0
    Private Const MfGrayed As Integer = &H1

    Friend Const CarriageReturn As Char = Chr(13)
    ''' <summary>
    ''' SC_CLOSE is the system-menu Close command id; passing it to EnableMenuItem with the
    ''' GetSystemMenu handle and the grayed flag disables the window's close item.
    ''' </summary>
    Private Const ScClose As Integer = &HF060&
    Friend Const SwShowNormal As Short = 1
    ''' <summary>
    ''' SRCCOPY tells BitBlt to copy the source pixels unchanged onto the destination.
    ''' </summary>
    Friend Const SrcCopy As Integer = &HCC0020

    ''' <summary>
    ''' Braced upper-case GUID strings in the same form as EnvDTE Kind properties, so any string
    ''' comparison against Project.Kind or ProjectItem.Kind has to use this exact form; an ordinal
    ''' compare would also be case-sensitive.
    ''' </summary>
    Public Const ProjectKindMisc As String = "{66A2671D-8FB5-11D2-AA7E-00C04F688DDE}"
    Public Const ProjectItemsKindMisc As String = "{66A2671E-8FB5-11D2-AA7E-00C04F688DDE}"
    Public Const ProjectItemKindMisc As String = "{66A2671F-8FB5-11D2-AA7E-00C04F688DDE}"
    Public Const ProjectKindUnmodeled As String = "{67294A52-A4F0-11D2-AA88-00C04F688DDE}"

    Public Const ProjectKindSolutionItems As String = "{66A26720-8FB5-11D2-AA7E-00C04F688DDE}"
    Public Const ProjectItemsKindSolutionItems As String = "{66A26721-8FB5-11D2-AA7E-00C04F688DDE}"
    Public Const ProjectItemKindSolutionItems As String = "{66A26722-8FB5-11D2-AA7E-00C04F688DDE}"

    Public Const ProjectsKindSolution As String = "{96410B9F-3542-4A14-877F-BC7227B51D3B}"
    ''' <summary>
    ''' These are the UniqueName values that the Miscellaneous Files and Solution Items
    ''' pseudo-projects report, which makes it possible to recognise them without checking Kind.
    ''' </summary>
    Public Const MiscFilesProjectUniqueName As String = "<MiscFiles>"
    Public Const SolutionItemsProjectUniqueName As String = "<SolnItems>"
    Public Const ProjectItemKindPhysicalFile As String = "{6BB5F8EE-4483-11D3-8BCF-00C04F8EC28C}"
    Public Const ProjectItemKindPhysicalFolder As String = "{6BB5F8EF-4483-11D3-8BCF-00C04F8EC28C}"
    Public Const ProjectItemKindVirtualFolder As String = "{6BB5F8F0-4483-11D3-8BCF-00C04F8EC28C}"

    Friend Const ProjectKindEnterprise As String = "{7D353B21-6E36-11D2-B35A-0000F81F0C06}"
    Friend Const ProjectKindCpp As String = "{8BC9CEB8-8B4A-11D0-8D11-00A0C91BC942}"
    Friend Const ProjectKindDeployment As String = "{54435603-DBB4-11D2-8724-00A0C9A8B90C}"

    ''' <summary>
    ''' The module keeps several separate DTE2 references, and none is assigned here; each must be
    ''' set before it is used, or accessing its members throws NullReferenceException.
    ''' </summary>
    Friend HostApplication As EnvDTE80.DTE2
    Friend HostApplicationCopy As EnvDTE80.DTE2
#End Region


#Region "{WIN32API}"
    ''' <summary>
    ''' Device contexts from GetDC must be freed with ReleaseDC, and those from CreateCompatibleDC
    ''' with DeleteDC; otherwise GDI handles leak.
    ''' </summary>
    Friend Declare Function BitBlt Lib "gdi32" Alias "BitBlt" (ByVal hDestDC As Long, ByVal x As Long, ByVal y As Long, ByVal width As Long, ByVal height As Long, ByVal hSrcDC As Long, ByVal xSrc As Long, ByVal ySrc As Long, ByVal rasterOp As Long) As Long
    Friend Declare Function CreateCompatibleDC Lib "gdi32" Alias "CreateCompatibleDC" (ByVal hDC As Long) As Long
    Friend Declare Function DeleteDC Lib "gdi32" Alias "DeleteDC" (ByVal hDC As Long) As Long
    Friend Declare Function EnableMenuItem Lib "user32" Alias "EnableMenuItem" (ByVal hMenu As IntPtr, ByVal itemId As Integer, ByVal enable As Integer) As Boolean
    Friend Declare Function GetDC Lib "user32" Alias "GetDC" (ByVal hWnd As Long) As Long
    Friend Declare Function GetDesktopWindow Lib "user32" Alias "GetDesktopWindow" () As Long

    ''' <summary>
    ''' With revert False the call returns the handle of the window-menu copy that may be changed;
    ''' with True it restores the default menu.
    ''' </summary>
    Friend Declare Function GetSystemMenu Lib "user32" Alias "GetSystemMenu" (ByVal hWnd As IntPtr, ByVal revert As Boolean) As IntPtr
    Friend Declare Function ShowHelp Lib "hhctrl.ocx" Alias "HtmlHelpA" (ByVal hWndCaller As Long, ByVal helpFile As String, ByVal command As Long, ByVal data As Long) As Long
    Friend Declare Function ReleaseDC Lib "user32" Alias "ReleaseDC" (ByVal hWnd As Long, ByVal hDC As Long) As Long
    Friend Declare Function SelectObject Lib "gdi32" Alias "SelectObject" (ByVal hDC As Long, ByVal hObject As Long) As Long
    ''' <summary>
    ''' ShellExecuteA is the ANSI entry point, and it returns a value greater than 32 on success.
    ''' </summary>
    Friend Declare Function ShellExecute Lib "shell32.dll" Alias "ShellExecuteA" (ByVal hWnd As Int32, ByVal operation As String, ByVal fileName As String, ByVal parameters As String, ByVal directory As String, ByVal showCommand As Int32) As Int32
#End Region

    ' Key bytes (placeholder, supply the real key)
    Friend KeyBytes() As Byte = New Byte(31) {}
    ''' <summary>
    ''' Microsoft.VisualBasic.Collection objects, so their indexes start at 1, not 0.
    ''' </summary>
    Friend PendingItems As New Collection
    Friend ActiveItems As New Collection
    ''' <summary>
    ''' Built during module initialization; if the culture name from the table is invalid, the
    ''' constructor throws and the whole module fails its type initialization.
    ''' </summary>
    Friend InvariantCulture As New Globalization.CultureInfo(StringTable.ReadString(32155))
    Friend Resources As New StyleCollection

    Friend FontItems() As clsFontItem
    Friend SelectedItem As Object
    Friend IsBusy As Boolean
    Friend IsAddInLoaded As Boolean
    Friend IsPrinting As Boolean
    Friend CancelRequested As Boolean
    ''' <summary>Set when the error report is closed, so one run shows it once (SendMailForm).</summary>
    Friend IsReportClosed As Boolean
    Friend IsInitialized As Boolean

    Friend LastMessage As String
    Friend MarginValues() As Double
    Friend CurrentCulture As Globalization.CultureInfo
    Friend PageWidth As Integer
    Friend CurrentSourceLine As Integer
    Friend CurrentLineNumber As Integer
    Friend HelpFilePath As String

    Friend TraceFilePath As String = ""
    Friend FontItemList As New clsFontItems()
    Friend OutputAction As Corner
    Friend OutputMode As BorderStyle2

    Friend CurrentProject As EnvDTE.Project
    Friend ActiveProjectItem As EnvDTE.ProjectItem
    Friend CurrentLanguage As LanguageKind
    Friend ViewOptions As ImageSizeMode
    Friend ActiveSolution As EnvDTE.Solution
    Friend CommandState As StyleFlags

    Friend PrintCommand As EnvDTE.Command
    Friend Settings As New KeywordTable
    Friend Logger As New DiagnosticLogger

    Friend ExportOptions As Defaults.MarkupKind


    Friend ErrorCode As Integer
    Friend ConnectHost As EnvDTE80.DTE2
    Friend HelpTopic As String

    ' File Extensions ie. vb, c, h, frm, etc.
    Friend Extensions As VScodePrint.clsFleExtensions
    Friend UseExplorerWorkaround As Boolean
    Friend AddIn As EnvDTE.AddIn
    Friend IsCancelled As Boolean
    Friend IsLoading As Boolean
    Friend Options2 As PrintSettingsForm
    Friend IsClosing As Boolean
    Friend IsUpdating As Boolean
    Friend RetryCount As Integer
    Friend StartOffset As Long
    Friend EndOffset As Long
    Friend IsStarted As Boolean
    Friend IsBusy2 As Boolean

    ' Used to control the flow of the add-in
    Friend DocumentState As Defaults.AddInState
    Friend IsRunning As Boolean
    Friend SuppressOptionEvents As Boolean
    Friend HostVersion As Integer
    ''' <summary>
    ''' Because it is declared WithEvents, any Handles clauses on its events attach when a value is
    ''' assigned and detach when it is replaced or cleared.
    ''' </summary>
    Friend WithEvents ApplicationObject As EnvDTE80.DTE2
    Friend Dte As EnvDTE80.DTE2
    Friend SecondaryHost As EnvDTE80.DTE2
    Friend CultureSettings As VScodePrint.clsCulture
    Friend Messages As VScodePrint.clsMessages

    Friend Options As DocumentPropertySync
    Friend CommandBarHelper As SolutionTreeLoader

    ' Command Bar VS2005/VS2008
    Friend CommandBar As Microsoft.VisualStudio.CommandBars.CommandBar

    Friend IsDirty As Boolean

    ' Manifest variables
    Friend ManifestVersion As String
    Friend StatusPrefix As String
    Friend ProductName As String
    Friend StatusMessage As String
    Friend CodejockVersion As Integer
    Friend UpdaterVersion As Integer
    Friend LastError As String

    Friend IsConfigured As Boolean
    Friend ConfigVersion As Integer

    Friend IsPrintSupported As Boolean

    Friend FirstIndex As Integer
    Friend LastIndex As Integer

    Friend IsReady As Boolean
    Friend ReadyState As Integer

    ' Flags and counters of the print, preview and smart-format runs
    Friend IsChangingColor, IsFirstHeadingPara, IsOutlineView, IsSkipped, ClassVariables As Boolean
    Friend IncludeKindPending, PrintAborted, TrimIndent, FontMode, SuppressPreview, bNoCheckTyp As Boolean
    Friend UseRichText, UseEditorColors, UseCodeWindowColors As Boolean
    Friend ItemPrintable, PrintCurrentItem, PrintItemLines, UseOutlining As Boolean
    ''' <summary>
    ''' These counters start at 0 and the flags above start at False when the module loads, and they
    ''' keep their values between calls.
    ''' </summary>
    Friend AutoFreeMemoryCount, AutoFreeMemoryStage, ItemCounter, MainProgressMax, TotalItemCount As Integer
    Friend ProgressCounter, ProgressPosition, ProjectCount, PrintedItemCount, PrintPass As Integer
    Friend NumberOfPreviewPages, PageNumber, CurrentLine, CurrentColumn, MemberLevel, NestingLevel As Integer
    Friend LanguageMode, CodeSegmentLineNumber, CurrentlyDimmedColumn As Integer

    ''' <summary>
    ''' This is the EnvDTE code-model language GUID for C#, for comparison with the Language
    ''' property of a code model.
    ''' </summary>
    Friend Const LanguageCSharp As String = EnvDTE.CodeModelLanguageConstants.vsCMLanguageCSharp

    ' The licence check's salt and IV strings (an IV is 16 ASCII characters). Their real values are
    ' not part of this tree, so no licence key decrypts with them.
    Friend Const CryptoKey As String = ""
    Friend Const CryptoVector As String = "0000000000000000"
    Friend Const CipherPassword As String = ""
    Friend Const CipherSalt As String = "0000000000000000"
    Friend Const CipherVector As String = "0000000000000000"

    ' Used to control the flow of the OnCloseDocument class
    Friend IsClosingDocument As Boolean

    Friend ExitCode As Integer

    Friend ActiveWindow As EnvDTE.Window

    Friend ListenPorts() As Integer = {8888, 8889, 8890, 8891, 8892, 8893}
    Friend IsServerStarted As Boolean = False
    Friend PageDocument As New System.Xml.XmlDocument
    Friend ConfigDocument As New System.Xml.XmlDocument
    ''' <summary>
    ''' Read once when the module loads, so a failing table lookup surfaces as a module
    ''' initialization error.
    ''' </summary>
    Friend SettingsName As String = StringTable.ReadString(69051)
    Friend SettingsPath As String = StringTable.ReadString(63308)
    ''' <summary>
    ''' A single space, in the form String.Split expects as its separator array.
    ''' </summary>
    Friend Separators() As Char = {" "c}
    Friend OtherProjectKind1 As String = StringTable.ReadString(69084)
    Friend OtherProjectKind2 As String = StringTable.ReadString(69161)
    Friend OtherProjectKind3 As String = StringTable.ReadString(69238)
    Friend OtherProjectKind4 As String = StringTable.ReadString(69315)
    Friend OtherProjectKind5 As String = StringTable.ReadString(69392)
    Friend OtherProjectKind6 As String = StringTable.ReadString(3184)
    Friend OtherProjectKind7 As String = StringTable.ReadString(69469)
    Friend OtherProjectKind8 As String = StringTable.ReadString(69546)
    Friend OtherProjectKind9 As String = StringTable.ReadString(69623)
    Friend VbProjectKind As String = StringTable.ReadString(69700)
    Friend CSharpProjectKind As String = StringTable.ReadString(65963)
    Friend WebProjectKind As String = StringTable.ReadString(65052)
    Friend CppProjectKind As String = StringTable.ReadString(65156)
    Friend DeployProjectKind As String = StringTable.ReadString(64956)


    ' Used to find a string in another string and split the first in two parts
    Friend Function GetTextAfter(ByRef text As String, ByRef find As String) As String
        Dim position As Integer
        ' String to compare with
        ' Item to find
        position = InStr(1, text, find, CompareMethod.Text)

        ' InStr compares with CompareMethod.Text, so the match ignores case; when there is no
        ' match the result is an empty string rather than the whole text.
        If position = 0 Then
            Return ""
        Else
            ' The result starts just past the match; for "abc=def" and "=", position is 4, start
            ' is 5 and length is 7-4=3, giving "def". Mid stops at the end of the string when the
            ' length runs past it.
            Return Mid(text, Len(find) + position, Len(text) - position)
        End If
    End Function

    ''' <summary>
    ''' Returns the text before the first case-insensitive match of find, or an empty string if find
    ''' is absent; neither ByRef argument is changed.
    ''' </summary>
    Friend Function GetTextBefore(ByRef text As String, ByRef find As String) As String
        Dim position As Integer
        ' String to compare with
        ' Item to find
        position = InStr(1, text, find, CompareMethod.Text)

        If position = 0 Then
            Return ""
        Else
            ' For "abc=def" and "=", position is 4, so the first 3 characters "abc" are returned;
            ' a match at position 1 yields an empty string.
            Return Mid(text, 1, position - 1)
        End If
    End Function

    ''' <summary>
    ''' Logs the action and returns the item's containing project; any exception, including a
    ''' Nothing item, is logged and gives Nothing instead of propagating.
    ''' </summary>
    Friend Function GetContainingProject(ByVal item As EnvDTE.ProjectItem) As EnvDTE.Project

        Dim message As String = ""

        ' Set before the Try block so that the failure path returns Nothing.
        GetContainingProject = Nothing

        Try
            Logger.BeginAction(StringTable.ReadString(27787), StringTable.ReadString(64222), "")
            GetContainingProject = item.ContainingProject

        Catch ex As Exception
            ' Passes an empty message, so only the exception's own details go to the log.
            LogError(ex, message)
        End Try
    End Function

    Friend Sub CopyDirectory(ByVal sourcePath As String, ByVal destinationPath As String, ByVal overwrite As Boolean)

        ' Copy a directory and its contents to a new location.
        ' Parameters:
        '   sourcePath:		Source path
        '   destinationPath:	Destination path
        '   overwrite:		Overwrite existing files

        Const StartIndex As Integer = 0
        ' When the source folder does not exist, the Sub returns without creating the target or
        ' raising an error; any other IO exception propagates to the caller.
        Dim sourceDir As System.IO.DirectoryInfo = New System.IO.DirectoryInfo(sourcePath)
        Dim targetDir As System.IO.DirectoryInfo = New System.IO.DirectoryInfo(destinationPath)
        Dim fileIndex As Integer
        Dim dirIndex As Integer

        ' Check the source directory.
        If sourceDir.Exists = False Then
        Else
            ' If the destination directory doesn't exist,
            ' create it.
            If targetDir.Exists = False Then
                Call targetDir.Create()
            End If

            ' Get an array of files.
            Dim files() As System.IO.FileInfo = sourceDir.GetFiles()

            ' Copy each file.
            For fileIndex = StartIndex To files.Length - 1
                ' Target paths are built by joining the folder, a string-table entry, and the file
                ' name; this same join is used for files and subfolders.
                If System.IO.File.Exists(targetDir.FullName & StringTable.ReadString(64257) & files(fileIndex).Name) = False Then
                    System.IO.File.Copy(files(fileIndex).FullName, targetDir.FullName & StringTable.ReadString(64257) & files(fileIndex).Name, True)
                Else
                    If overwrite = True Then
                        ' An existing target is reset to Normal attributes first, because
                        ' File.Copy with overwrite fails on a read-only destination; without
                        ' overwrite, existing files are left untouched.
                        System.IO.File.SetAttributes(targetDir.FullName & StringTable.ReadString(64257) & files(fileIndex).Name, System.IO.FileAttributes.Normal)
                        System.IO.File.Copy(files(fileIndex).FullName, targetDir.FullName & StringTable.ReadString(64257) & files(fileIndex).Name, True)
                    End If
                End If
            Next

            ' Process subdirectories.
            Dim directories() As System.IO.DirectoryInfo = sourceDir.GetDirectories()

            ' Each subfolder is copied depth-first through the same routine with the same
            ' overwrite setting, so the nested structure is rebuilt under the target.
            For dirIndex = StartIndex To directories.Length - 1

                ' Call CopyDirectory recursively, passing full path names as arguments.
                ' Recursive step!
                ' Passes entire path and folder name.
                CopyDirectory(directories(dirIndex).FullName, targetDir.FullName & StringTable.ReadString(64257) & directories(dirIndex).Name, overwrite)
            Next

            sourceDir = Nothing
            targetDir = Nothing
        End If
    End Sub

    ''' <summary>
    ''' Copies sourceFile over targetFile, creating the target folder if needed; it returns
    ''' targetFile on success and String.Empty after showing a critical message on failure.
    ''' </summary>
    Friend Function CopyFile(ByVal sourceFile As String, ByVal targetFile As String) As String

        ' This routine overwrites a file with the target.
        ' sourceFile 	is the full path and file name eg. C:\test\test.txt
        ' targetFile		is full path and file eg C:\test\files\test.txt
        Dim fileName, targetFolder As String
        Dim sourceInfo As System.IO.FileInfo

        Try
            ' The file name of the parameter
            sourceInfo = New System.IO.FileInfo(sourceFile)
            fileName = sourceInfo.Name

            ' Check to make sure the targetPath exist. Create them if not.
            targetFolder = New IO.FileInfo(targetFile).DirectoryName
            ' CopyTo does not create missing folders, so the target's folder is created here
            ' first.
            If Not IO.Directory.Exists(targetFolder) Then
                ' Because the routine fails (exists) when it needs to create the folder
                ' I need this step
                IO.Directory.CreateDirectory(targetFolder)
            End If

            ' Copy the file
            sourceInfo = New System.IO.FileInfo(sourceFile)

            If sourceInfo.Exists Then
                ' The overwrite argument is True, so an existing target is replaced.
                sourceInfo.CopyTo(targetFile, True)

                CopyFile = targetFile
            Else
                ' Something bad happened
                Dim errorText As String = String.Format(Messages.GetTextByEnum(FormatCommand.SymbolKind.FileMessages, StringTable.ReadString(38910)), sourceFile, targetFolder)
                ' This message is formatted with the source path and the target folder.
                ShowMessage(errorText, "", MsgBoxStyle.Critical)
                CopyFile = String.Empty
            End If

        Catch ex As Exception
            ' This message is formatted with the source path, the target path and the full
            ' exception text, so callers only need to check the result for an empty string.
            Dim errorText As String = String.Format(Messages.GetTextByEnum(FormatCommand.SymbolKind.FileMessages, StringTable.ReadString(40129)), sourceFile, targetFile, ex.ToString)
            ShowMessage(errorText, "", MsgBoxStyle.Critical)
            CopyFile = String.Empty
        End Try
    End Function

End Module
End Namespace
