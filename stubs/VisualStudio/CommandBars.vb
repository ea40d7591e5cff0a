' Stand-in of the add-in's host, written from the add-in's calls (inventory host-api.md), not from the host's code.

' The host's command bars: the menu bar with its menus, the Standard tool bar and the code window's context menu, each
' found by its name; a name the host has no bar for is refused as Visual Studio refuses it. A bar's controls are popups
' (each with its own bar) and buttons, added, found and deleted. The command-bar interfaces carry IAccessible's
' accHelpTopic, a property with a ByRef parameter, which Visual Basic cannot implement; so each object is a plain class
' here, handed out as a transparent proxy of its interface (MemberProxy) that calls the class's member of the same name.
' Members the classes leave out throw NotImplementedException.
Public Class HostCommandBars
    Friend ReadOnly Proxy As CommandBars = MemberProxy.Create(Of CommandBars)(Me)
    Private ReadOnly _bars As New Dictionary(Of String, HostCommandBar)(StringComparer.OrdinalIgnoreCase)

    Public Sub New()
        Dim menuBar As New HostCommandBar()
        _bars.Add("MenuBar", menuBar)
        ' Each menu of the menu bar is a popup whose bar goes by the menu's name.
        For Each menu As String In {"File", "Edit", "View", "Project", "Build", "Debug", "Tools", "Window", "Help"}
            Dim popup As HostBarPopup = menuBar.ControlList.AddControl(New HostBarPopup(menuBar.ControlList), Nothing)
            popup.Caption = menu
            _bars.Add(menu, popup.Bar)
        Next
        _bars.Add("Standard", New HostCommandBar())
        _bars.Add("Code Window", New HostCommandBar())
    End Sub

    Public ReadOnly Property Item(ByVal Index As Object) As CommandBar
        Get
            Dim bar As HostCommandBar = Nothing
            If Not _bars.TryGetValue(CStr(Index), bar) Then Throw New ArgumentException("Value does not fall within the expected range.")
            Return bar.Proxy
        End Get
    End Property
End Class

' A bar and its controls.
Public Class HostCommandBar
    Friend ReadOnly Proxy As CommandBar = MemberProxy.Create(Of CommandBar)(Me)
    Friend ReadOnly ControlList As New HostBarControls()

    Public ReadOnly Property Controls As CommandBarControls
        Get
            Return ControlList.Proxy
        End Get
    End Property
End Class

' A bar's controls in their order; Add makes a popup or a button, before the 1-based position Before or at the end, and
' For Each goes through them.
Public Class HostBarControls
    Friend ReadOnly Proxy As CommandBarControls = MemberProxy.Create(Of CommandBarControls)(Me)
    Private ReadOnly _list As New List(Of HostBarControl)

    Friend Function AddControl(control As HostBarControl, before As Object) As HostBarControl
        Dim position As Integer = If(before Is Nothing, _list.Count + 1, CInt(before))
        _list.Insert(Math.Max(0, Math.Min(position, _list.Count + 1) - 1), control)
        Return control
    End Function
    Friend Sub Remove(control As HostBarControl)
        _list.Remove(control)
    End Sub

    Public Function Add(Optional ByVal Type As Object = Nothing, Optional ByVal Id As Object = Nothing, Optional ByVal Parameter As Object = Nothing, Optional ByVal Before As Object = Nothing, Optional ByVal Temporary As Object = Nothing) As CommandBarControl
        Dim control As HostBarControl
        Select Case If(Type Is Nothing, MsoControlType.msoControlButton, CType(Type, MsoControlType))
            Case MsoControlType.msoControlPopup
                control = New HostBarPopup(Me)
            Case MsoControlType.msoControlButton
                control = New HostBarButton(Me)
            Case Else
                Throw New NotImplementedException()
        End Select
        If TypeOf Parameter Is String Then control.Parameter = CStr(Parameter)
        Return AddControl(control, Before).Proxy
    End Function
    Public ReadOnly Property Count As Integer
        Get
            Return _list.Count
        End Get
    End Property
    Public Function GetEnumerator() As IEnumerator
        Return _list.ConvertAll(Function(c) c.Proxy).GetEnumerator()
    End Function
End Class

' What popups and buttons share: the caption, the parameter, the group line, visibility and enabling; Delete takes the
' control off its bar.
Public MustInherit Class HostBarControl
    Friend Proxy As CommandBarControl
    Private ReadOnly _owner As HostBarControls
    Public Property Caption As String = ""
    Public Property Parameter As String = ""
    Public Property BeginGroup As Boolean
    Public Property Visible As Boolean = True
    Public Property Enabled As Boolean = True

    Protected Sub New(owner As HostBarControls)
        _owner = owner
    End Sub

    Public Sub Delete(Optional ByVal Temporary As Object = Nothing)
        _owner.Remove(Me)
    End Sub
End Class

' A popup: a control with a bar of its own.
Public Class HostBarPopup
    Inherits HostBarControl
    Friend ReadOnly Bar As New HostCommandBar()

    Public Sub New(owner As HostBarControls)
        MyBase.New(owner)
        Proxy = MemberProxy.Create(Of CommandBarPopup)(Me)
    End Sub

    Public ReadOnly Property CommandBar As CommandBar
        Get
            Return Bar.Proxy
        End Get
    End Property
    Public ReadOnly Property Controls As CommandBarControls
        Get
            Return Bar.ControlList.Proxy
        End Get
    End Property
End Class

' A button, added by Controls.Add or by a command's AddControl (then with the command's button text); its Click can be
' hooked.
Public Class HostBarButton
    Inherits HostBarControl
    Public Event Click As _CommandBarButtonEvents_ClickEventHandler

    Public Sub New(owner As HostBarControls)
        MyBase.New(owner)
        Proxy = MemberProxy.Create(Of CommandBarButton)(Me)
    End Sub
End Class

' A transparent proxy of a command-bar interface whose calls go to the target's public member of the same name
' (get_/set_/add_/remove_ and methods); an argument left out (Missing) takes the member's default, Nothing. A member the
' target does not have throws NotImplementedException.
Public Class MemberProxy
    Inherits Runtime.Remoting.Proxies.RealProxy
    Friend ReadOnly Target As Object

    Private Sub New(type As Type, target As Object)
        MyBase.New(type)
        Me.Target = target
    End Sub

    Friend Shared Function Create(Of T)(target As Object) As T
        Return CType(New MemberProxy(GetType(T), target).GetTransparentProxy(), T)
    End Function

    ' The plain object behind a proxy this host handed out, or Nothing.
    Friend Shared Function TargetOf(proxy As Object) As Object
        If proxy Is Nothing OrElse Not Runtime.Remoting.RemotingServices.IsTransparentProxy(proxy) Then Return Nothing
        Dim real As MemberProxy = TryCast(Runtime.Remoting.RemotingServices.GetRealProxy(proxy), MemberProxy)
        Return If(real Is Nothing, Nothing, real.Target)
    End Function

    Public Overrides Function Invoke(msg As Runtime.Remoting.Messaging.IMessage) As Runtime.Remoting.Messaging.IMessage
        Dim methodCall As Runtime.Remoting.Messaging.IMethodCallMessage = CType(msg, Runtime.Remoting.Messaging.IMethodCallMessage)
        Dim name As String = methodCall.MethodName
        Dim method As Reflection.MethodInfo = Target.GetType().GetMethod(name, Reflection.BindingFlags.Public Or Reflection.BindingFlags.Instance)
        If method Is Nothing Then Return New Runtime.Remoting.Messaging.ReturnMessage(New NotImplementedException(), methodCall)
        Dim args As Object() = methodCall.Args
        Try
            Dim result As Object = method.Invoke(Target, args)
            Return New Runtime.Remoting.Messaging.ReturnMessage(result, args, args.Length, methodCall.LogicalCallContext, methodCall)
        Catch ex As Reflection.TargetInvocationException
            Return New Runtime.Remoting.Messaging.ReturnMessage(ex.InnerException, methodCall)
        End Try
    End Function
End Class
