' Stand-in of the add-in's host, written from the add-in's calls (inventory host-api.md), not from the host's code.

' The host's named commands; a command adds its button to a command bar (CommandBars.vb). Members nothing reaches throw
' NotImplementedException. An add-in's command is named ProgID.Name.
Public Class HostCommands
    Implements Commands
    Private ReadOnly _list As New List(Of HostCommand)

    Friend Sub Remove(command As HostCommand)
        _list.Remove(command)
    End Sub

    ''' <summary>
    ''' The ID argument is ignored in this stub, and a String index is matched only against command
    ''' names, unlike Visual Studio, where a command's GUID string together with its ID also finds
    ''' it.
    ''' </summary>
    Public Function Item(ByVal index As Object, Optional ByVal ID As Integer = -1) As Command Implements Commands.Item
        Dim found As HostCommand = If(TypeOf index Is String, _list.Find(Function(c) String.Equals(c.Name, CStr(index), StringComparison.OrdinalIgnoreCase)), If(CInt(index) >= 1 AndAlso CInt(index) <= _list.Count, _list(CInt(index) - 1), Nothing))
        If found Is Nothing Then Throw New ArgumentException("Value does not fall within the expected range.")
        Return found
    End Function
    Public Function GetEnumerator() As IEnumerator Implements Commands.GetEnumerator, System.Collections.IEnumerable.GetEnumerator
        Return _list.GetEnumerator()
    End Function
    ''' <summary>
    ''' This stub uses only the add-in's ProgID, the name, the button text and the tooltip;
    ''' MSOButton, Bitmap, ContextUIGUIDs and the disabled flags are ignored, whereas Visual Studio
    ''' uses MSOButton and Bitmap to give the command's buttons their picture.
    ''' </summary>
    Public Function AddNamedCommand(ByVal AddInInstance As AddIn, ByVal [Name] As String, ByVal ButtonText As String, ByVal Tooltip As String, ByVal MSOButton As Boolean, ByVal Bitmap As Integer, ByRef ContextUIGUIDs As Object(), Optional ByVal vsCommandDisabledFlagsValue As Integer = 16) As Command Implements Commands.AddNamedCommand
        Dim fullName As String = AddInInstance.ProgID & "." & [Name]
        If _list.Exists(Function(c) String.Equals(c.Name, fullName, StringComparison.OrdinalIgnoreCase)) Then Throw New ArgumentException("Value does not fall within the expected range.")
        Dim command As New HostCommand(Me, AddInInstance, fullName, ButtonText, Tooltip)
        _list.Add(command)
        Return command
    End Function
    Public ReadOnly Property Count As Integer Implements Commands.Count
        Get
            Return _list.Count
        End Get
    End Property
    Public Sub Add(ByVal Guid As String, ByVal ID As Integer, ByRef Control As Object) Implements Commands.Add
        Throw New NotImplementedException()
    End Sub
    Public Sub Raise(ByVal Guid As String, ByVal ID As Integer, ByRef CustomIn As Object, ByRef CustomOut As Object) Implements Commands.Raise
        Throw New NotImplementedException()
    End Sub
    Public Sub CommandInfo(ByVal CommandBarControl As Object, ByRef Guid As String, ByRef ID As Integer) Implements Commands.CommandInfo
        Throw New NotImplementedException()
    End Sub
    Public Function AddCommandBar(ByVal [Name] As String, ByVal [Type] As vsCommandBarType, Optional ByVal CommandBarParent As Object = Nothing, Optional ByVal Position As Integer = 1) As Object Implements Commands.AddCommandBar
        Throw New NotImplementedException()
    End Function
    Public Sub RemoveCommandBar(ByVal CommandBar As Object) Implements Commands.RemoveCommandBar
        Throw New NotImplementedException()
    End Sub
    Public ReadOnly Property DTE As DTE Implements Commands.DTE
        Get
            Throw New NotImplementedException()
        End Get
    End Property
    Public ReadOnly Property [Parent] As DTE Implements Commands.Parent
        Get
            Throw New NotImplementedException()
        End Get
    End Property
End Class

' A named command; its controls go when it is deleted.
Public Class HostCommand
    Implements Command
    Private ReadOnly _commands As HostCommands
    Private ReadOnly _controls As New List(Of HostBarButton)
    Private ReadOnly _addIn As AddIn
    Private ReadOnly _name As String
    Friend ReadOnly ButtonText As String, Tooltip As String

    Public Sub New(commands As HostCommands, addIn As AddIn, name As String, buttonText As String, tooltip As String)
        _commands = commands : _addIn = addIn : _name = name : Me.ButtonText = buttonText : Me.Tooltip = tooltip
    End Sub

    Public Sub Delete() Implements Command.Delete
        _commands.Remove(Me)
        For Each control As HostBarButton In _controls
            control.Delete(Nothing)
        Next
    End Sub
    Public ReadOnly Property [Name] As String Implements Command.Name
        Get
            Return _name
        End Get
    End Property
    Public ReadOnly Property LocalizedName As String Implements Command.LocalizedName
        Get
            Return _name
        End Get
    End Property
    ' A button with the command's text on the bar Owner at the 1-based Position.
    Public Function AddControl(ByVal Owner As Object, Optional ByVal Position As Integer = 1) As Object Implements Command.AddControl
        Dim bar As HostCommandBar = TryCast(MemberProxy.TargetOf(Owner), HostCommandBar)
        If bar Is Nothing Then Throw New ArgumentException("Value does not fall within the expected range.")
        Dim button As New HostBarButton(bar.ControlList) With {.Caption = ButtonText}
        _controls.Add(button)
        Return bar.ControlList.AddControl(button, Position).Proxy
    End Function
    Public ReadOnly Property Collection As Commands Implements Command.Collection
        Get
            Throw New NotImplementedException()
        End Get
    End Property
    Public ReadOnly Property DTE As DTE Implements Command.DTE
        Get
            Throw New NotImplementedException()
        End Get
    End Property
    Public ReadOnly Property Guid As String Implements Command.Guid
        Get
            Throw New NotImplementedException()
        End Get
    End Property
    Public ReadOnly Property ID As Integer Implements Command.ID
        Get
            Throw New NotImplementedException()
        End Get
    End Property
    Public ReadOnly Property IsAvailable As Boolean Implements Command.IsAvailable
        Get
            Throw New NotImplementedException()
        End Get
    End Property
    Public Property Bindings As Object Implements Command.Bindings
        Get
            Throw New NotImplementedException()
        End Get
        Set(value As Object)
            Throw New NotImplementedException()
        End Set
    End Property
End Class
