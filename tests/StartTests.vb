' The add-in's start through the host stand-in (stubs/VisualStudio): OnConnection as the host calls it.
Public Class StartTests

    <Fact>
    Public Sub OnConnectionReturnsUnstartedAfterItsOwnMessages()
        Dim dir As String = AppDomain.CurrentDomain.BaseDirectory
        Dim dte As New VsHost.HostDte(System.IO.Path.Combine(dir, "Sample", "Sample.sln"))
        Dim connect As New VScodePrint.Connect()
        Dim host As New VsHost.HostAddIn(dte, "VScodePrint.Connect", "VScodePrint", "")
        host.Instance = connect
        Dim closed As Integer = 0
        ' The message boxes are modal forms; the timer ticks in their message loop and closes each one.
        Using timer As New Timer With {.Interval = 200}
            AddHandler timer.Tick, Sub()
                                       Dim forms As New List(Of Form)
                                       For Each form As Form In Application.OpenForms
                                           forms.Add(form)
                                       Next
                                       For Each form As Form In forms
                                           If form.Modal Then
                                               form.Close()
                                               closed += 1
                                           End If
                                       Next
                                   End Sub
            timer.Start()
            connect.OnConnection(dte, Extensibility.ext_ConnectMode.ext_cm_AfterStartup, host, New Object() {})
        End Using
        Assert.Equal(2, closed)
        Assert.False(FormatCommand.IsStarted)
    End Sub

    ' The menus the start builds once its settings load (InitializeAddIn, Connect.OnConnection): the host refuses the bar
    ' the menu is added to (README: hidden bar names), so no menu is built and the start must not report success.
    <Fact>
    Public Sub AMenuBuildThatFailsReportsTheAddInNotInitialized()
        Dim dte As New VsHost.HostDte(System.IO.Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "Sample", "Sample.sln"))
        FormatCommand.Dte = dte
        FormatCommand.HostApplication = dte
        FormatCommand.Messages = New VScodePrint.clsMessages()
        FormatCommand.Options = New DocumentPropertySync()
        Dim initialized As Boolean
        ' The add-in's error report is a modal form; the timer closes it.
        Using timer As Timer = StartClosingModalForms()
            initialized = New AddInCommandBars().InitializeAddIn()
        End Using
        Assert.False(initialized)
    End Sub

End Class
