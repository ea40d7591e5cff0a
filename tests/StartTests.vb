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

End Class
