Option Compare Text
Imports Microsoft.VisualStudio.CommandBars
Imports EnvDTE80
Imports EnvDTE
Imports System.Resources
Imports System.Reflection
Imports System.Runtime.CompilerServices
Imports System.Runtime.InteropServices
Imports System.Windows.Forms
Imports App

Namespace VScodePrint
''' <summary>The object for implementing an Add-in.</summary>
Public Class Connect
    Implements Extensibility.IDTExtensibility2, IDTCommandTarget, IDisposable
    Private Const ms_clsName As String = "clsConnect"
    Private WithEvents m_VBProjectItemsEvents As ProjectItemsEvents
    Private WithEvents m_CSharpProjectItemsEvents As ProjectItemsEvents
    Private WithEvents m_VBProjectsEvents As ProjectsEvents
    Private WithEvents m_CSharpProjectsEvents As ProjectsEvents
    Dim m_addInInstance As AddIn
    Dim bMenuExists As Boolean
    Private m_standardItem As CommandBarControl
    Private m_customItem As CommandBarControl
    ''' <summary>
    ''' m_PermissionData and m_ThisLicenceKey are written only by the validator event handlers,
    ''' during CheckRegistration.
    ''' </summary>
    Private m_PermissionData As ValidationConstants.ResultCode
    Private m_ThisLicenceKey As String
    Private m_ReadLicenceVersion As String, m_ReadMode As String
    Private m_printItem As CommandBarButton
    Private m_addinMenu As CommandBarPopup
    Private m_fleCodeModel As CodeElementPrinter
    Private m_fleProjectItemMembers As clsProjectItemMembers
    Private m_CustomMenu As Boolean
    Private displayAddinMenu As AddInCommandBars
    ''' <summary>
    ''' Assigning any of these WithEvents fields attaches its Handles methods. Assigning Nothing
    ''' detaches them.
    ''' </summary>
    Private WithEvents m_frmCustomSelection As frmCustomSelection
    Private WithEvents m_CodeModelEvents As CodeModelEvents
    Private WithEvents m_CheckRegistration As LicenseValidator2
    Private WithEvents m_frmDetectSystemColorChange As ColorWatcherForm
    Private disposedValue As Boolean

    Public Sub New()
        MyBase.New()
        m_addinMenu = Nothing
    End Sub

#Region "Definition of Subs and Function in relation to Post Prints"
    <System.Diagnostics.CodeAnalysis.SuppressMessage("Microsoft.Usage", "CA2214:DoNotCallOverridableMethodsInConstructors")> _
    <MethodImpl(MethodImplOptions.NoInlining Or MethodImplOptions.NoOptimization)> _
    Private Function IsLicenceValid(ByVal productName As String, ByVal Key As String) As ValidationConstants.ResultCode

        ' The result is None unless every check below passes.
        m_PermissionData = ValidationConstants.ResultCode.None
        m_ThisLicenceKey = ""
        Me.CheckRegistration(productName, Key)

        Dim bIsIdentical As Boolean = False
        Dim v As Integer
        Dim i1 As Integer
        Dim aryLicenceKey() As Byte = FormatCommand.KeyBytes
        Dim arystring() As String = FormatCommand.GetDefaultFilters()
        Dim aryTmp() As Char
        Dim aryProductName() As Char = productName.ToCharArray
        Dim aryVersionInfo() As String
        Dim sBuildNumber As String
        Dim MajorVersionInKey As Integer
        Dim MinorVersionInKey As Integer

        ' Each default filter entry is decrypted and compared with the product name character by
        ' character, but only when the lengths are equal. An entry of another length leaves the
        ' flag as it was. The flag keeps the outcome of the last equal-length entry.
        For v = 0 To (arystring.Length - 1)
            aryTmp = AesDecryptor.DecryptString(arystring(v), aryLicenceKey, _
                            FormatCommand.CryptoKey, _
                            FormatCommand.CryptoVector).ToCharArray

            If (aryTmp.Length = productName.Length) Then
                bIsIdentical = True
                For i1 = 0 To (aryTmp.Length - 1)
                    If Not (aryProductName(i1) = aryTmp(i1)) Then bIsIdentical = False : Exit For
                Next i1
            End If
        Next

        ' A product name that matches a filter entry always yields None, whatever the key says.
        If bIsIdentical Then
            Return ValidationConstants.ResultCode.None
        End If

        If Key Is Nothing Then
            Return ValidationConstants.ResultCode.None
        End If

        ' The key must have exactly five dash-separated segments, and the third one must be four
        ' characters long. Any other shape yields None. Because of this check, the segment index
        ' used below stays in range.
        aryVersionInfo = Key.Split(New Char() {"-"c})

        If (aryVersionInfo.Length <> 5) Then
            Return ValidationConstants.ResultCode.None
        End If

        sBuildNumber = aryVersionInfo(2)

        If (sBuildNumber.Length <> 4) Then
            Return ValidationConstants.ResultCode.None
        End If

        ' The third key segment holds four hex digits: two for the major version, then two for the
        ' minor, each divided by 8. CInt rounds to even, so "1028" gives 0x10 = 16 / 8 = 2 and
        ' 0x28 = 40 / 8 = 5, which is version 2.5. "0C" gives 12 / 8 = 1.5, which rounds to 2. A
        ' field that is not hex throws here, and OnConnection's outer handler catches it.
        MajorVersionInKey = CInt(Int32.Parse(sBuildNumber.Substring(0, 2), System.Globalization.NumberStyles.HexNumber) / 8)
        MinorVersionInKey = CInt(Int32.Parse(sBuildNumber.Substring(2), System.Globalization.NumberStyles.HexNumber) / 8)

        ' The key's version has to match the running assembly's major and minor version. Only then
        ' does the code returned by the validator events count.
        If MajorVersionInKey = My.Application.Info.Version.Major And _
           MinorVersionInKey = My.Application.Info.Version.Minor Then
            Return m_PermissionData
        Else
            Return ValidationConstants.ResultCode.None
        End If

    End Function

    ''' <summary>
    ''' The result code goes out through LicenceKeyRet. The return value is True exactly when that
    ''' code is Code8897.
    ''' </summary>
    Private Function ReadLicenceKeyFromApp(ByVal ProductName As String, ByVal Key As String, ByRef LicenceKeyRet As ValidationConstants.ResultCode) As Boolean

        Dim lngKeyValue As Long
        Dim i As Integer
        Dim validator As New LicenseValidator()
        Dim aryVersionInfo() As String
        Dim bFound As Boolean = False
        Dim bParsed As Boolean = False

        Try
            aryVersionInfo = Key.Split(New Char() {"-"c})
            ' The first key segment is appended to a fixed prefix and parsed as a Long. A missing
            ' key, an empty segment or non-numeric text makes it throw. That is caught, and the
            ' key then counts as not found, giving Code9999 and False.
            lngKeyValue = CLng(StringTable.ReadString(3772) & aryVersionInfo(0))
            bParsed = True
        Catch ex As Exception
        End Try

        If bParsed Then
            ' The parsed number must equal one entry of ListenPorts. The first match ends the
            ' search.
            For i = 0 To (FormatCommand.ListenPorts.Length - 1)
                If lngKeyValue = FormatCommand.ListenPorts(i) Then
                    bFound = True
                    Exit For
                End If
            Next
        End If

        If bFound Then
            LicenceKeyRet = ValidationConstants.ResultCode.Code8897
        Else
            LicenceKeyRet = ValidationConstants.ResultCode.Code9999
        End If

        Return bFound

    End Function

    Private Sub CheckRegistration(ByVal ProductName As String, ByVal Key As String)
        Me.m_CheckRegistration = New LicenseValidator2()
        m_CheckRegistration.ValidateKey(ProductName, Key)
        ' Setting a WithEvents field to Nothing removes its Handles bindings, so events raised by
        ' this validator after the check no longer reach this class.
        Me.m_CheckRegistration = Nothing
    End Sub

    Private Sub ReadLicence()
        Dim Permission As ValidationConstants.ResultCode
        Dim sKey As String, sNetworkKey As String
        Dim sProduct As String = ""
        sKey = ""

        ' Printing starts disabled and is enabled only on two paths: Code8896 on one of the listed
        ' host versions, or Code8897 with a network key that ReadLicenceKeyFromApp finds. An empty
        ' key or any other result code leaves printing off.
        FormatCommand.IsPrintSupported = False

        sProduct = Trim(FormatCommand.Options.Shading.User)
        sKey = Trim(FormatCommand.Options.Shading.Key)
        sNetworkKey = Trim(FormatCommand.Options.Shading.UpgradeCode)

        Dim NetworkPermission As ValidationConstants.ResultCode

        ' Option Compare Text makes this string comparison case-insensitive. A key made only of
        ' spaces has been trimmed to empty, so it skips the check.
        If Not sKey = "" Then
            Permission = IsLicenceValid(sProduct, sKey)

            Select Case Permission
                Case ValidationConstants.ResultCode.Code8896
                    ' This is the same host version list that sets m_CustomMenu in OnConnection.
                    If FormatCommand.Dte.Version.StartsWith(StringTable.ReadString(2750)) Or _
                       FormatCommand.Dte.Version.StartsWith(StringTable.ReadString(2745)) Or _
                       FormatCommand.Dte.Version.StartsWith(StringTable.ReadString(2740)) Or _
                       FormatCommand.Dte.Version.StartsWith(StringTable.ReadString(2737)) Or _
                       FormatCommand.Dte.Version.StartsWith(StringTable.ReadString(14347)) Then
                        FormatCommand.IsPrintSupported = True
                    Else
                        FormatCommand.IsPrintSupported = False
                    End If
                Case ValidationConstants.ResultCode.Code8897
                    If Not sNetworkKey = "" Then
                        If ReadLicenceKeyFromApp(sProduct, Trim(sNetworkKey), NetworkPermission) Then
                            FormatCommand.IsPrintSupported = True
                        End If
                    End If
            End Select
        End If
    End Sub

    ''' <summary>
    ''' The key arrives ByRef from the validator, and only its value is kept.
    ''' </summary>
    Private Sub m_CheckRegistration_KeyChanged(ByRef LicenceKey As String) Handles m_CheckRegistration.KeyChanged
        m_ThisLicenceKey = LicenceKey
    End Sub

    Private Sub m_CheckRegistration_ProductCodeChanged(ByRef Permission As ValidationConstants.ResultCode) Handles m_CheckRegistration.ProductCodeChanged
        m_PermissionData = Permission
    End Sub

    Private Sub m_CheckRegistration_VersionChanged(ByRef Version As Short) Handles m_CheckRegistration.VersionChanged

    End Sub

    Private Sub ProjectsEvents_vb_ItemRemoved(ByVal Project As Project) Handles m_VBProjectsEvents.ItemRemoved
        FormatCommand.IsReady = True
    End Sub

    Private Sub ProjectRenamed(ByVal Project As Project, ByVal OldName As String)
        FormatCommand.IsReady = True
    End Sub

    Private Sub CodeElementAdded(ByVal element As CodeElement) Handles m_CodeModelEvents.ElementAdded
        FormatCommand.IsReady = True
    End Sub

    Private Sub CodeElementChanged(ByVal element As CodeElement, ByVal change As vsCMChangeKind) Handles m_CodeModelEvents.ElementChanged
        FormatCommand.IsReady = True
    End Sub

    Private Sub DeletedCodeElement(ByVal parent As Object, ByVal element As CodeElement) Handles m_CodeModelEvents.ElementDeleted
        FormatCommand.IsReady = True
    End Sub

#End Region

    <System.CLSCompliant(False)> _
    Public Sub Exec(ByVal CmdName As String, ByVal ExecuteOption As vsCommandExecOption, ByRef VariantIn As Object, ByRef VariantOut As Object, ByRef handled As Boolean) Implements IDTCommandTarget.Exec
        ' handled is set to True after this call, whatever HandleCommand wrote to it.
        displayAddinMenu.HandleCommand(CmdName, handled)

        handled = True
    End Sub

    Public Sub OnAddInsUpdate(ByRef custom As System.Array) Implements Extensibility.IDTExtensibility2.OnAddInsUpdate

    End Sub

    Public Sub OnBeginShutdown(ByRef custom As System.Array) Implements Extensibility.IDTExtensibility2.OnBeginShutdown

    End Sub

    <System.CLSCompliant(False)> _
    Public Sub OnConnection(ByVal application As Object, ByVal connectMode As Extensibility.ext_ConnectMode, ByVal addInInst As Object, ByRef custom As System.Array) Implements Extensibility.IDTExtensibility2.OnConnection
        Dim info As Microsoft.VisualBasic.ApplicationServices.AssemblyInfo
        Dim strSettingsFile As String
        Dim strException As String = StringTable.ReadString(10500)
        Dim strMsg As String
        Dim currentCulture As System.Globalization.CultureInfo
        Dim strLocalVersion As String, strDefaultVersion As String
        Dim xmlSync As XmlSyncer
        Dim iPage1Value As Integer
        Dim iPage2Value As Integer
        Dim iPage3Value As Integer
        Dim iPage4Value As Integer
        Dim iPage5Value As Integer
        Dim iPage6Value As Integer
        Dim iPage7Value As Integer
        Dim strTitle As String
        Dim strErrorMsg As String

        Try

            FormatCommand.Logger.BeginAction(StringTable.ReadString(14350), StringTable.ReadString(14371), "")
            FormatCommand.Logger.WriteEntry(StringTable.ReadString(14350), _
                        StringTable.ReadString(14371), _
                        StringTable.ReadString(10500))
            Cursor.Current = Cursors.WaitCursor

            info = New Microsoft.VisualBasic.ApplicationServices.AssemblyInfo(System.Reflection.Assembly.GetExecutingAssembly())

            FormatCommand.IsReady = True

            FormatCommand.ApplicationObject = CType(application, DTE2)
            m_addInInstance = CType(addInInst, AddIn)
            FormatCommand.SuppressOptionEvents = True
            FormatCommand.AddIn = CType(addInInst, AddIn)
            FormatCommand.Dte = CType(application, DTE2)
            FormatCommand.HostApplicationCopy = CType(application, DTE2)
            FormatCommand.HostApplication = FormatCommand.ApplicationObject
            FormatCommand.SelectedItem = addInInst
            FormatCommand.IsStarted = True
            FormatCommand.Logger.Enabled = True

            ' If an event source fails to hook up, the failure is only logged and startup goes on.
            ' The handlers for that source then never fire.
            Try
                FormatCommand.Logger.WriteEntry(StringTable.ReadString(14350), _
                            StringTable.ReadString(14371), _
                            StringTable.ReadString(14396))

                strException = StringTable.ReadString(14467)

                m_VBProjectItemsEvents = CType(FormatCommand.Dte.Events.GetObject("VBProjectItemsEvents"), ProjectItemsEvents)
                m_CodeModelEvents = CType(FormatCommand.Dte.Events, EnvDTE80.Events2).CodeModelEvents

                strException = StringTable.ReadString(14520)

                m_CSharpProjectItemsEvents = CType(FormatCommand.Dte.Events.GetObject(StringTable.ReadString(14573)), ProjectItemsEvents)

                strException = StringTable.ReadString(14622)

                m_VBProjectsEvents = CType(FormatCommand.Dte.Events.GetObject(StringTable.ReadString(14661)), ProjectsEvents)

                strException = StringTable.ReadString(14694)

                m_CSharpProjectsEvents = CType(FormatCommand.Dte.Events.GetObject(StringTable.ReadString(14739)), ProjectsEvents)

            Catch ex As Exception
                strMsg = String.Format(StringTable.ReadString(14780), strException, ex.ToString)
                FormatCommand.Logger.WriteEntry(StringTable.ReadString(14350), _
                                StringTable.ReadString(14371), strMsg)
            End Try

            FormatCommand.Logger.WriteEntry(StringTable.ReadString(14350), _
                            StringTable.ReadString(14371), _
                            StringTable.ReadString(10067))

            ' Only the host versions listed here get the menu, the colour watcher and the
            ' settings. Any other version gets an information message, and IsStarted is set to
            ' False.
            m_CustomMenu = FormatCommand.Dte.Version.StartsWith(StringTable.ReadString(2750)) Or _
                           FormatCommand.Dte.Version.StartsWith(StringTable.ReadString(2745)) Or _
                           FormatCommand.Dte.Version.StartsWith(StringTable.ReadString(2740)) Or _
                           FormatCommand.Dte.Version.StartsWith(StringTable.ReadString(2737)) Or _
                           FormatCommand.Dte.Version.StartsWith(StringTable.ReadString(14347))

            FormatCommand.Logger.LogMessage(StringTable.ReadString(14871), True)
            ' Options, Messages and CultureSettings are created before InitializeConfig and
            ' ApplyUiCulture run. LoadDocument below uses the culture's LanguageSuffix, so the
            ' culture must be applied first.
            FormatCommand.Options = New DocumentPropertySync()
            FormatCommand.Logger.LogMessage(StringTable.ReadString(14906), True)
            FormatCommand.Messages = New clsMessages()
            FormatCommand.Logger.LogMessage(StringTable.ReadString(14943), True)
            FormatCommand.CultureSettings = New clsCulture()

            FormatCommand.Logger.WriteEntry(StringTable.ReadString(14350), _
                            StringTable.ReadString(14371), _
                            StringTable.ReadString(14978))

            FormatCommand.Options.InitializeConfig()

            FormatCommand.Logger.WriteEntry(StringTable.ReadString(14350), _
                            StringTable.ReadString(14371), _
                            StringTable.ReadString(10067))
            FormatCommand.Logger.LogMessage(StringTable.ReadString(15013), True)
            FormatCommand.CultureSettings.ApplyUiCulture()
            FormatCommand.Logger.LogMessage(StringTable.ReadString(15058), True)
            FormatCommand.Logger.WriteEntry(StringTable.ReadString(14350), _
                            StringTable.ReadString(14371), _
                            StringTable.ReadString(15083))

            ' If the message texts for the current language fail to load, the add-in reports the
            ' suffix and stays unstarted. Menus, settings and the colour key are then skipped.
            If FormatCommand.Messages.LoadDocument(FormatCommand.CultureSettings.LanguageSuffix, False) Then

                FormatCommand.Logger.WriteEntry(StringTable.ReadString(14350), _
                                StringTable.ReadString(14371), _
                                StringTable.ReadString(10067))

                currentCulture = System.Threading.Thread.CurrentThread.CurrentCulture

                Select Case connectMode
                    Case Extensibility.ext_ConnectMode.ext_cm_AfterStartup, Extensibility.ext_ConnectMode.ext_cm_Startup

                        If m_CustomMenu Then
                            ' The watcher is a borderless form that stays out of the taskbar. It
                            ' exists to receive SystemColorsChanged, which SysColorChange handles.
                            m_frmDetectSystemColorChange = New ColorWatcherForm()
                            m_frmDetectSystemColorChange.ShowInTaskbar = False
                            m_frmDetectSystemColorChange.FormBorderStyle = FormBorderStyle.None
                            m_frmDetectSystemColorChange.Show()

                            If FormatCommand.IsStarted Then

                                ' If the settings file already exists in the app-data folder, it
                                ' is synced only when its version differs from the shipped
                                ' default. Otherwise the default is copied there. The existence
                                ' check keeps File.Copy from meeting an existing target.
                                If FormatCommand.FileExists(FormatCommand.GetAppDataFolder()) Then
                                    xmlSync = New XmlSyncer()
                                    strLocalVersion = xmlSync.ReadVersion(FormatCommand.GetAppDataFolder())
                                    strDefaultVersion = xmlSync.ReadVersion(FormatCommand.GetAssemblyRelativePath())

                                    If Not strLocalVersion = strDefaultVersion Then
                                        FormatCommand.Logger.WriteEntry(StringTable.ReadString(14350), _
                                                        StringTable.ReadString(14371), _
                                                        StringTable.ReadString(15120))
                                        xmlSync.SyncFiles(FormatCommand.GetAppDataFolder(), FormatCommand.GetAppDataFolder())
                                        FormatCommand.Logger.WriteEntry(StringTable.ReadString(14350), _
                                                        StringTable.ReadString(14371), _
                                                        StringTable.ReadString(10067))
                                    End If
                                Else
                                    FormatCommand.Logger.WriteEntry(StringTable.ReadString(14350), _
                                                    StringTable.ReadString(14371), _
                                                    StringTable.ReadString(15167))
                                    System.IO.File.Copy(FormatCommand.GetAssemblyRelativePath(), FormatCommand.GetAppDataFolder())
                                    FormatCommand.Logger.WriteEntry(StringTable.ReadString(14350), _
                                                    StringTable.ReadString(14371), _
                                                    StringTable.ReadString(10067))
                                End If

                                FormatCommand.Logger.WriteEntry(StringTable.ReadString(14350), _
                                                StringTable.ReadString(14371), _
                                                StringTable.ReadString(15230))

                                m_fleCodeModel = New CodeElementPrinter()
                                m_fleProjectItemMembers = New clsProjectItemMembers()
                                m_frmCustomSelection = New frmCustomSelection()
                                m_frmCustomSelection.Actions = m_fleCodeModel
                                m_fleCodeModel.ProjectMembers = m_fleProjectItemMembers

                                FormatCommand.Logger.WriteEntry(StringTable.ReadString(14350), _
                                                StringTable.ReadString(14371), _
                                                StringTable.ReadString(10067))

                                ' These are the defaults before probing the editor options. Each
                                ' probe below that reads its value sets its flag to True. Pages 2
                                ' and 3 start as True, so a failed read leaves them True.
                                FormatCommand.DocumentState.HasEditorPage4 = False
                                FormatCommand.DocumentState.HasEditorPage5 = False
                                FormatCommand.DocumentState.HasDefaultPage1 = True
                                FormatCommand.DocumentState.HasEditorPage1 = False
                                FormatCommand.DocumentState.HasDefaultPage2 = True
                                FormatCommand.DocumentState.HasEditorPage6 = False
                                FormatCommand.DocumentState.HasEditorPage3 = True
                                FormatCommand.DocumentState.HasEditorPage2 = True
                                FormatCommand.DocumentState.HasEditorPage7 = False

                                FormatCommand.Extensions = New clsFleExtensions()
                                FormatCommand.Logger.AppendLog(StringTable.ReadString(15269))
                                FormatCommand.Extensions.LoadExtensionsFromRegistry()

                                strSettingsFile = StringTable.ReadString(15320)

                                FormatCommand.IsBusy2 = True

                                FormatCommand.Logger.BeginAction(StringTable.ReadString(14350), StringTable.ReadString(14371), "")
                                FormatCommand.Logger.AppendLog(StringTable.ReadString(15347))

                                ' Each editor option is read in its own Try, so a missing option
                                ' page only logs a message and does not stop startup.
                                Try
                                    iPage1Value = CInt(FormatCommand.Dte.Properties(StringTable.ReadString(15408), StringTable.ReadString(15429)).Item(StringTable.ReadString(15438)).Value)
                                    FormatCommand.DocumentState.HasEditorPage1 = True
                                Catch ex As Exception
                                    FormatCommand.Logger.AppendLog(StringTable.ReadString(15453))
                                End Try

                                Try
                                    iPage2Value = CInt(FormatCommand.Dte.Properties(StringTable.ReadString(15408), StringTable.ReadString(15496)).Item(StringTable.ReadString(15438)).Value)
                                    FormatCommand.DocumentState.HasEditorPage2 = True
                                Catch ex As Exception
                                    FormatCommand.Logger.AppendLog(StringTable.ReadString(15503))
                                End Try

                                Try
                                    iPage3Value = CInt(FormatCommand.Dte.Properties(StringTable.ReadString(15408), StringTable.ReadString(15544)).Item(StringTable.ReadString(15438)).Value)
                                    FormatCommand.DocumentState.HasEditorPage3 = True
                                Catch ex As Exception
                                    FormatCommand.Logger.AppendLog(StringTable.ReadString(15553))
                                End Try

                                Try
                                    iPage4Value = CInt(FormatCommand.Dte.Properties(StringTable.ReadString(15408), StringTable.ReadString(15596)).Item(StringTable.ReadString(15607)).Value)
                                    FormatCommand.Logger.AppendLog(StringTable.ReadString(15628))
                                    FormatCommand.DocumentState.HasEditorPage4 = True
                                Catch ex As Exception
                                    FormatCommand.Logger.AppendLog(StringTable.ReadString(15665))
                                End Try

                                Try
                                    iPage5Value = CInt(FormatCommand.Dte.Properties(StringTable.ReadString(15408), StringTable.ReadString(15710)).Item(StringTable.ReadString(15607)).Value)
                                    FormatCommand.DocumentState.HasEditorPage5 = True
                                Catch ex As Exception
                                    FormatCommand.Logger.AppendLog(StringTable.ReadString(15723))
                                End Try

                                Try
                                    iPage6Value = CInt(FormatCommand.Dte.Properties(StringTable.ReadString(15408), StringTable.ReadString(15762)).Item(StringTable.ReadString(15607)).Value)
                                    FormatCommand.DocumentState.HasEditorPage6 = True
                                Catch ex As Exception
                                    FormatCommand.Logger.AppendLog(StringTable.ReadString(15789))
                                End Try

                                Try
                                    iPage7Value = CInt(FormatCommand.Dte.Properties(StringTable.ReadString(15408), StringTable.ReadString(15828)).Item(StringTable.ReadString(15607)).Value)
                                    FormatCommand.DocumentState.HasEditorPage7 = True
                                Catch ex As Exception
                                    FormatCommand.Logger.AppendLog(StringTable.ReadString(15789))
                                End Try

                                FormatCommand.Logger.WriteEntry(StringTable.ReadString(14350), _
                                                StringTable.ReadString(14371), _
                                                StringTable.ReadString(15839))

                                If FormatCommand.Options.LoadPrintSettings() Then
                                    FormatCommand.Logger.WriteEntry(StringTable.ReadString(14350), _
                                                    StringTable.ReadString(14371), _
                                                    StringTable.ReadString(10067))

                                    If FormatCommand.Options.ReadAttributeValue(strSettingsFile, StringTable.ReadString(15864), 0, -1L, -1L).Equals(StringTable.ReadString(15875)) Then
                                        FormatCommand.Logger.Enabled = True
                                    End If

                                    strException = StringTable.ReadString(15878)

                                    ' An empty assembly title falls back to the assembly file name
                                    ' without its extension.
                                    If info.Title.Length > 0 Then
                                        strTitle = info.Title
                                    Else
                                        strTitle = System.IO.Path.GetFileNameWithoutExtension(info.AssemblyName)
                                    End If

                                    FormatCommand.ProductName = info.ProductName
                                    ' The status text shows all four parts of the assembly
                                    ' version: major, minor, build and revision.
                                    FormatCommand.StatusMessage = String.Format(StringTable.ReadString(15917), _
                                                                                info.Version.Major, _
                                                                                info.Version.Minor, _
                                                                                info.Version.Build, _
                                                                                info.Version.Revision)

                                    FormatCommand.Logger.WriteEntry(StringTable.ReadString(14350), _
                                                    StringTable.ReadString(14371), _
                                                    FormatCommand.StatusMessage)

                                    ' ReadLicence reads the product name and keys from
                                    ' Options.Shading, so it must run after LoadPrintSettings has
                                    ' succeeded.
                                    ReadLicence()

                                    FormatCommand.StatusPrefix = StringTable.ReadString(8289)

                                    FormatCommand.Logger.WriteEntry(StringTable.ReadString(14350), _
                                                    StringTable.ReadString(14371), _
                                                    StringTable.ReadString(15982))
                                    FormatCommand.Logger.AppendLog(StringTable.ReadString(16007))

                                    displayAddinMenu = New AddInCommandBars()

                                    ' If InitializeAddIn fails, IsStarted is set to False, and
                                    ' OnDisconnection then skips its cleanup.
                                    If displayAddinMenu.InitializeAddIn() Then
                                        FormatCommand.Logger.LogMessage(StringTable.ReadString(16042), True)
                                    Else
                                        FormatCommand.Logger.LogMessage(StringTable.ReadString(16089), True)
                                        FormatCommand.IsStarted = False
                                    End If
                                Else
                                    FormatCommand.Logger.LogMessage(StringTable.ReadString(16144), True)
                                    MsgBox(StringTable.ReadString(16189), MsgBoxStyle.Critical)
                                    FormatCommand.IsStarted = False
                                End If
                            End If
                        Else
                            FormatCommand.ShowMessage(StringTable.ReadString(16282), "", MsgBoxStyle.Information)
                            FormatCommand.IsStarted = False
                        End If
                End Select

                FormatCommand.Logger.WriteEntry(StringTable.ReadString(14350), _
                                StringTable.ReadString(14371), _
                                StringTable.ReadString(16508))

                ' This runs for every connect mode, including modes that skip the Select Case
                ' above. SysColorChange compares against the value it stores.
                FormatCommand.Options.SystemColorValue = ReadRegistryKey()

                FormatCommand.Logger.WriteEntry(StringTable.ReadString(14350), _
                                StringTable.ReadString(14371), _
                                String.Format(StringTable.ReadString(16531), FormatCommand.Options.SystemColorValue))
                FormatCommand.Logger.AppendLog(StringTable.ReadString(16554) & FormatCommand.IsStarted.ToString())

                FormatCommand.IsBusy2 = False
                Cursor.Current = Cursors.Default

                FormatCommand.Logger.WriteEntry(StringTable.ReadString(14350), _
                                StringTable.ReadString(14371), _
                                StringTable.ReadString(16621))
            Else
                FormatCommand.ShowMessage(String.Format(StringTable.ReadString(16656), FormatCommand.CultureSettings.LanguageSuffix), "", MsgBoxStyle.Critical)
                FormatCommand.IsStarted = False
            End If

        Catch ex As Exception
            strErrorMsg = String.Format(StringTable.ReadString(16753), strException, ex.ToString)
            FormatCommand.Logger.WriteEntry(StringTable.ReadString(14350), _
                        StringTable.ReadString(14371), strErrorMsg)
            MsgBox(strErrorMsg, MsgBoxStyle.OkOnly)
            FormatCommand.IsStarted = False
            FormatCommand.IsBusy2 = False
            ' Finally still runs Logger.Reset after this Return, so every BeginAction in this
            ' method is matched.
            Return
        Finally
            FormatCommand.Logger.Reset()
        End Try

    End Sub

    <System.CLSCompliant(False)> _
    Public Sub OnDisconnection(ByVal RemoveMode As Extensibility.ext_DisconnectMode, ByRef custom As System.Array) Implements Extensibility.IDTExtensibility2.OnDisconnection
        Dim strException As String = ""

        Try
            FormatCommand.Logger.LogStep(StringTable.ReadString(16866))
            FormatCommand.Logger.BeginAction(StringTable.ReadString(14350), StringTable.ReadString(16866), "")

            ' Cleanup runs only if startup finished with IsStarted True. After a failed start
            ' these objects stay as they were.
            If FormatCommand.IsStarted Then
                If Not (displayAddinMenu Is Nothing) Then
                    FormatCommand.Logger.LogMessage(StringTable.ReadString(16897), True)

                    ' The menu is shut down before the settings are saved. Options is cleared only
                    ' after SaveSettingsFile has used it.
                    displayAddinMenu.ShutdownAddIn()
                End If

                displayAddinMenu = Nothing

                If Not (FormatCommand.Options Is Nothing) Then
                    FormatCommand.Options.SaveSettingsFile(StringTable.ReadString(16922), "")
                End If

                m_fleCodeModel = Nothing
                m_fleProjectItemMembers = Nothing

                FormatCommand.HostApplicationCopy = Nothing

                ' Closing the active window without saving may fail if the window is already gone.
                ' That failure is ignored so the rest of the cleanup still runs.
                Try
                    If Not (FormatCommand.ActiveWindow Is Nothing) Then
                        FormatCommand.ActiveWindow.Close(vsSaveChanges.vsSaveChangesNo)
                        FormatCommand.ActiveWindow = Nothing
                    End If
                Catch
                End Try

                Try
                    If Not (FormatCommand.Options2 Is Nothing) Then
                        FormatCommand.Options2.Dispose()
                        FormatCommand.Options2 = Nothing
                    End If

                    If Not (FormatCommand.Messages Is Nothing) Then
                        FormatCommand.Messages.Dispose()
                        FormatCommand.Messages = Nothing
                    End If

                    FormatCommand.CommandBarHelper = Nothing
                    FormatCommand.Options = Nothing

                    FormatCommand.IsStarted = False

                    If Not m_frmDetectSystemColorChange Is Nothing Then
                        m_frmDetectSystemColorChange.Close()
                        m_frmDetectSystemColorChange = Nothing
                    End If

                    If Not (FormatCommand.CultureSettings Is Nothing) Then
                        FormatCommand.CultureSettings = Nothing
                    End If

                Catch excp As Exception
                End Try

            End If

        Catch exnull As NullReferenceException

        Catch exp As Exception

        Finally
            FormatCommand.Logger.Reset()
        End Try

    End Sub

    Public Sub OnStartupComplete(ByRef custom As System.Array) Implements Extensibility.IDTExtensibility2.OnStartupComplete
        Dim strException As String = ""
        Try

            FormatCommand.Logger.BeginAction(StringTable.ReadString(14350), StringTable.ReadString(16977), "")

        Catch ex As Exception
        End Try

    End Sub

    Private Function ReadRegistryKey() As String

        Dim strColorValue As String = ""

        Try

            ' Only two host versions have a registry location for the colour value. Any other
            ' version yields an empty string.
            If FormatCommand.Dte.Version.StartsWith(StringTable.ReadString(2745)) Then
                strColorValue = Microsoft.Win32.Registry.GetValue(StringTable.ReadString(17012), _
                                                              StringTable.ReadString(17137), "").ToString
            ElseIf FormatCommand.Dte.Version.StartsWith(StringTable.ReadString(2750)) Then
                strColorValue = Microsoft.Win32.Registry.GetValue(StringTable.ReadString(17162), _
                                                              StringTable.ReadString(17137), "").ToString
            Else
                strColorValue = ""
            End If
        Catch exp As Exception
            strColorValue = ""
        End Try

        ' ColorTransform maps the two recognised values and returns "" for everything else.
        ' SystemColorValue therefore holds one of two lowercase strings or "".
        Return ColorTransform(strColorValue).ToLower

    End Function

    'Function is called by Event System_ColorChanged
    Private Sub SysColorChange(ByVal sender As Object, ByVal e As EventArgs) Handles m_frmDetectSystemColorChange.SystemColorsChanged

        Dim SystemColor As String
        SystemColor = ReadRegistryKey()

        ' Colours are reapplied only when the mapped registry value differs from the stored one.
        ' Repeated system colour events with no change do nothing.
        If Not SystemColor = FormatCommand.Options.SystemColorValue Then
            FormatCommand.Options.SystemColorValue = SystemColor
            ' System colours reapply the defaults, theme colours reapply the custom colours, and
            ' any other setting reloads the custom fonts.
            If FormatCommand.Options.Fonts.ColorUsing = BelveNex.PrintPreview.enColorUsing.SystemColor Then
                FormatCommand.Options.ApplyDefaultColors()
            ElseIf FormatCommand.Options.Fonts.ColorUsing = BelveNex.PrintPreview.enColorUsing.ThemeColor Then
                FormatCommand.Options.ApplyCustomColors()
            Else
                FormatCommand.Options.LoadCustomFonts()
            End If
        End If
    End Sub

    Private Function ColorTransform(ByVal strColor As String) As String

        ' Select Case follows Option Compare Text, so the registry value matches without regard to
        ' case.
        Select Case strColor

            Case StringTable.ReadString(17287)
                Return StringTable.ReadString(17360)
            Case StringTable.ReadString(17369)
                Return StringTable.ReadString(17442)
            Case Else
                Return ""
        End Select

    End Function

    <System.CLSCompliant(False)> _
    Public Sub QueryStatus(ByVal CmdName As String, ByVal NeededText As vsCommandStatusTextWanted, ByRef StatusOption As vsCommandStatus, ByRef CommandText As Object) Implements IDTCommandTarget.QueryStatus
        ' Every command name is reported as enabled and supported, whether or not the add-in
        ' started.
        StatusOption = vsCommandStatus.vsCommandStatusEnabled Or vsCommandStatus.vsCommandStatusSupported
    End Sub

    Friend WriteOnly Property PrintMenuEnabled() As Boolean
        Set(ByVal value As Boolean)
            Dim strException As String = ""
            Dim objCommandBar As CommandBarControl
            Dim ccb As CommandBars
            Dim cb As CommandBar

            Try

                FormatCommand.Logger.BeginAction(StringTable.ReadString(14350), StringTable.ReadString(17453), "")

                ccb = CType(FormatCommand.HostApplicationCopy.CommandBars, CommandBars)
                cb = ccb.Item(StringTable.ReadString(17474))
                ' The search stops at the first control with the matching caption. If the command
                ' bar is missing, the resulting error is logged with an empty context string.
                For Each objCommandBar In cb.Controls
                    If objCommandBar.Caption = StringTable.ReadString(17489) Then
                        objCommandBar.Enabled = True
                        Exit For
                    End If
                Next
            Catch ex As Exception
                FormatCommand.LogError(ex, strException)
            End Try
        End Set
    End Property

#Region " IDisposable Support "
    ' Do not change or add Overridable to these methods.
    ' Put cleanup code in Dispose(ByVal disposing As Boolean).
    Protected Overridable Sub Dispose(ByVal disposing As Boolean)
        ' disposedValue is set even when disposing is False, so a later call with True does
        ' nothing. Only the custom selection form is disposed here.
        If Not Me.disposedValue Then
            If disposing Then
                If Not Me.m_frmCustomSelection Is Nothing Then
                    Me.m_frmCustomSelection.Dispose()
                    Me.m_frmCustomSelection = Nothing
                End If
            End If
        End If
        Me.disposedValue = True
    End Sub

    ' This code added by Visual Basic to correctly implement the disposable pattern.
    Public Sub Dispose() Implements IDisposable.Dispose
        ' Do not change this code.  Put cleanup code in Dispose(ByVal disposing As Boolean) above.
        Dispose(True)
        GC.SuppressFinalize(Me)
    End Sub
#End Region

#Region "Events of Projects"

    ''' <summary>
    ''' Every project or project item change sets IsReady to True. No other state is touched.
    ''' </summary>
    Private Sub ProjectsEvents_vb_ItemAdded(ByVal Project As Project) Handles m_VBProjectsEvents.ItemAdded
        FormatCommand.IsReady = True
    End Sub

    Private Sub ProjectsEvents_vb_ItemRenamed(ByVal Project As Project, ByVal OldName As String) Handles m_VBProjectsEvents.ItemRenamed
        FormatCommand.IsReady = True
    End Sub

    Private Sub ProjectsEvents_csharp_ItemAdded(ByVal Project As Project) Handles m_CSharpProjectsEvents.ItemAdded
        FormatCommand.IsReady = True
    End Sub

    Private Sub ProjectsEvents_csharp_ItemRemoved(ByVal Project As Project) Handles m_CSharpProjectsEvents.ItemRemoved
        FormatCommand.IsReady = True
    End Sub

    Private Sub ProjectsEvents_csharp_ItemRenamed(ByVal Project As Project, ByVal OldName As String) Handles m_CSharpProjectsEvents.ItemRenamed
        FormatCommand.IsReady = True
    End Sub

#End Region

    Private Sub VBProjectItemsEvents_ItemAdded(ByVal ProjectItem As ProjectItem) Handles m_VBProjectItemsEvents.ItemAdded
        FormatCommand.IsReady = True
    End Sub

    Private Sub VBProjectItemsEvents_ItemRemoved(ByVal ProjectItem As ProjectItem) Handles m_VBProjectItemsEvents.ItemRemoved
        ' This Event fires , if a Projektitem is deleted.
        FormatCommand.IsReady = True
    End Sub

    Private Sub VBProjectItemsEvents_ItemRenamed(ByVal ProjectItem As ProjectItem, ByVal OldName As String) Handles m_VBProjectItemsEvents.ItemRenamed
        FormatCommand.IsReady = True
    End Sub

    Private Sub CSharpProjectItemsEvents_ItemAdded(ByVal ProjectItem As ProjectItem) Handles m_CSharpProjectItemsEvents.ItemAdded
        FormatCommand.IsReady = True
    End Sub

    Private Sub CSharpProjectItemsEvents_ItemRemoved(ByVal ProjectItem As ProjectItem) Handles m_CSharpProjectItemsEvents.ItemRemoved
        FormatCommand.IsReady = True
    End Sub

    Private Sub CSharpProjectItemsEvents_ItemRenamed(ByVal ProjectItem As ProjectItem, ByVal OldName As String) Handles m_CSharpProjectItemsEvents.ItemRenamed
        FormatCommand.IsReady = True
    End Sub

End Class
End Namespace
