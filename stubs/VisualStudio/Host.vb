' Stand-in of the add-in's host, written from the add-in's calls (inventory host-api.md), not from the host's code.

' VsHost.exe [SOLUTION.sln]: opens the solution (default: Sample/Sample.sln beside the program), reads the add-in
' registrations (*.AddIn beside the program), creates each add-in's class by reflection and connects it as the host
' does for an add-in loaded after start-up. The main window shows the host's own log of those calls. Closing it
' calls OnBeginShutdown and OnDisconnection. The status bar under the log shows the host's status-bar text.
Public Module Program

    <STAThread>
    Public Function Main(args As String()) As Integer
        Application.EnableVisualStyles()
        Dim dir As String = AppDomain.CurrentDomain.BaseDirectory
        Dim solutionFile As String = If(args.Length > 0, args(0), Path.Combine(dir, "Sample", "Sample.sln"))
        Dim dte As HostDte
        Try
            dte = New HostDte(solutionFile)
        Catch ex As Exception
            Console.Error.WriteLine("VsHost: cannot open the solution " & solutionFile & ": " & ex.GetType().FullName & ": " & ex.Message)
            Return 1
        End Try
        Application.Run(New MainWindow(dte, dir))
        Return 0
    End Function

End Module

Public Class MainWindow
    Inherits Form

    Private ReadOnly _dte As HostDte
    Private ReadOnly _dir As String
    Private ReadOnly _log As New TextBox With {.Multiline = True, .ReadOnly = True, .ScrollBars = ScrollBars.Both, .WordWrap = False, .Dock = DockStyle.Fill, .Font = New Drawing.Font(Drawing.FontFamily.GenericMonospace, 9)}
    Private ReadOnly _addIns As New List(Of Extensibility.IDTExtensibility2)

    Public Sub New(dte As HostDte, dir As String)
        _dte = dte
        _dir = dir
        Text = Path.GetFileNameWithoutExtension(dte.Solution.FullName) & " - VsHost (host stand-in, version " & dte.Version & ")"
        Size = New Drawing.Size(900, 500)
        Controls.Add(_log)
        Dim status As New Label With {.Dock = DockStyle.Bottom, .Height = 20}
        Controls.Add(status)
        AddHandler dte.Status.TextChanged, Sub() status.Text = dte.Status.Text
    End Sub

    Private Sub Log(line As String)
        Console.WriteLine(line)
        _log.AppendText(line & Environment.NewLine)
    End Sub

    ' Runs the call and logs what it returned (when showResult) or threw.
    Private Function Logged(name As String, action As Func(Of Object), Optional showResult As Boolean = True) As Object
        Try
            Dim result As Object = action()
            Log(name & " returned" & If(Not showResult, "", If(result Is Nothing, " Nothing", " " & result.ToString())))
            Return result
        Catch ex As Exception
            Dim inner As Exception = If(TypeOf ex Is Reflection.TargetInvocationException AndAlso ex.InnerException IsNot Nothing, ex.InnerException, ex)
            Log(name & " threw " & inner.GetType().FullName & ": " & inner.Message)
            If inner.InnerException IsNot Nothing Then Log("  because " & inner.InnerException.GetType().FullName & ": " & inner.InnerException.Message)
            Return Nothing
        End Try
    End Function

    Protected Overrides Sub OnShown(e As EventArgs)
        MyBase.OnShown(e)
        Log("Solution " & _dte.Solution.FullName & ": " & _dte.Solution.Projects.Count & " projects")
        Dim files() As String = Directory.GetFiles(_dir, "*.AddIn")
        If files.Length = 0 Then Log("No add-in registration (*.AddIn) in " & _dir)
        For Each file As String In files
            Connect(file)
        Next
    End Sub

    ' Reads one registration, creates the class and calls OnConnection and OnStartupComplete.
    Private Sub Connect(file As String)
        Dim doc As XDocument = Logged("Read " & Path.GetFileName(file), Function() XDocument.Load(file), False)
        If doc Is Nothing Then Return
        Dim value As Func(Of String, String) = Function(name) doc.Descendants().Where(Function(x) x.Name.LocalName = name).Select(Function(x) x.Value.Trim()).FirstOrDefault()
        Dim assemblyFile As String = Path.Combine(_dir, value("Assembly"))
        Dim className As String = value("FullClassName")
        Log("Add-in " & value("FriendlyName") & ": assembly " & value("Assembly") & ", class " & className & ", LoadBehavior " & value("LoadBehavior"))
        If Not IO.File.Exists(assemblyFile) Then
            Log("The add-in's assembly " & assemblyFile & " is missing: the add-in is not loaded.")
            Return
        End If
        Dim asm As Reflection.Assembly = Logged("Assembly.LoadFrom(" & Path.GetFileName(assemblyFile) & ")", Function() Reflection.Assembly.LoadFrom(assemblyFile))
        If asm Is Nothing Then Return
        Dim type As Type = Logged("GetType(" & className & ")", Function() asm.GetType(className, False))
        If type Is Nothing Then
            Log("The add-in's assembly has no class " & className & " yet: the add-in is not loaded.")
            Return
        End If
        Dim instance As Object = Logged("Create " & className, Function() Activator.CreateInstance(type), False)
        Dim addIn As Extensibility.IDTExtensibility2 = TryCast(instance, Extensibility.IDTExtensibility2)
        If addIn Is Nothing Then
            If instance IsNot Nothing Then Log(className & " does not implement IDTExtensibility2: the add-in is not loaded.")
            Return
        End If
        Dim host As New HostAddIn(_dte, className, value("FriendlyName"), value("Description")) With {.Instance = instance}
        Dim custom As Array = New Object() {}
        ' An add-in whose OnConnection throws stays unconnected, as the host leaves it.
        If Logged("OnConnection(DTE, ext_cm_AfterStartup, AddIn, custom)", Function()
                                                                               ' Every add-in is connected with ext_cm_AfterStartup
                                                                               ' whatever its LoadBehavior says, where Visual
                                                                               ' Studio connects an add-in registered to load at
                                                                               ' start-up with ext_cm_Startup.
                                                                               addIn.OnConnection(_dte, Extensibility.ext_ConnectMode.ext_cm_AfterStartup, host, custom)
                                                                               Return True
                                                                           End Function, False) Is Nothing Then
            Log("The add-in is not connected.")
            Return
        End If
        _addIns.Add(addIn)
        Logged("OnStartupComplete(custom)", Function()
                                                ' OnStartupComplete is called here for an add-in
                                                ' connected after start-up, unlike Visual Studio,
                                                ' which calls it only for add-ins loaded while the
                                                ' environment starts.
                                                addIn.OnStartupComplete(custom)
                                                Return True
                                            End Function, False)
    End Sub

    Protected Overrides Sub OnFormClosing(e As FormClosingEventArgs)
        For Each addIn As Extensibility.IDTExtensibility2 In _addIns
            Dim custom As Array = New Object() {}
            Logged("OnBeginShutdown(custom)", Function()
                                                  addIn.OnBeginShutdown(custom)
                                                  Return True
                                              End Function, False)
            Logged("OnDisconnection(ext_dm_HostShutdown, custom)", Function()
                                                                      addIn.OnDisconnection(Extensibility.ext_DisconnectMode.ext_dm_HostShutdown, custom)
                                                                      Return True
                                                                  End Function, False)
        Next
        MyBase.OnFormClosing(e)
    End Sub

End Class
