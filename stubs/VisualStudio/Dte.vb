' Stand-in of the add-in's host, written from the add-in's calls (inventory host-api.md), not from the host's code.

' The automation root: DTE2 with Version, Events, Solution, Commands, CommandBars, the open documents and their windows,
' the status bar, options pages and source control, and the service provider that answers the solution service. Members nothing reaches throw NotImplementedException.
Public Class HostDte
    Implements DTE2, Microsoft.VisualStudio.OLE.Interop.IServiceProvider

    Private ReadOnly _events As New HostEvents()
    Private ReadOnly _commands As New HostCommands()
    Private ReadOnly _commandBars As New HostCommandBars()
    Friend ReadOnly OpenDocuments As New HostDocuments()
    Private ReadOnly _windows As New HostWindows(OpenDocuments)
    Friend ReadOnly Status As New HostStatusBar()
    Private ReadOnly _sourceControl As New HostSourceControl()
    ' The options pages the host has, by category and page, with their values at the host's defaults.
    Private ReadOnly _options As New Dictionary(Of String, HostProperties)(StringComparer.OrdinalIgnoreCase)
    Private ReadOnly _solution As HostSolution
    Private _hierarchy As SolutionHierarchy

    ' Opens the solution file as the host opens it at start.
    Public Sub New(solutionFile As String)
        _solution = New HostSolution(Me, solutionFile)
        For Each page As String In {"Basic", "CSharp", "PlainText", "AllLanguages"}
            ' These values are fixed at construction, and nothing in the shown code changes them
            ' from outside. The real host reports the user's current settings for each page, so
            ' code that reads tab or indent settings sees only these constants here.
            _options.Add("TextEditor|" & page, New HostProperties(Me, New Dictionary(Of String, Object) From {{"TabSize", 4}, {"IndentSize", 4}, {"InsertTabs", False}, {"IndentStyle", 2}}))
        Next
        _options.Add("FontsAndColors|TextEditor", New HostProperties(Me, New Dictionary(Of String, Object) From {{"FontFamily", "Consolas"}, {"FontSize", CShort(10)}}))
    End Sub

    ''' <summary>
    ''' Always reports "12.0" whatever machine runs the add-in, whereas the real DTE reports the
    ''' version of the running host, so any branch the add-in takes on the version only ever follows
    ''' the "12.0" path here.
    ''' </summary>
    Public ReadOnly Property Version As String Implements DTE2.Version, EnvDTE.DTE.Version
        Get
            Return "12.0"
        End Get
    End Property
    Public ReadOnly Property Events As Events Implements DTE2.Events, EnvDTE.DTE.Events
        Get
            Return _events
        End Get
    End Property
    Public ReadOnly Property Solution As Solution Implements DTE2.Solution, EnvDTE.DTE.Solution
        Get
            Return _solution
        End Get
    End Property
    Public ReadOnly Property DTE As DTE Implements DTE2.DTE, EnvDTE.DTE.DTE
        Get
            Return Me
        End Get
    End Property

    ' The solution service (SVsSolution) is the solution's hierarchy; other services are not offered here.
    Public Function QueryService(ByRef guidService As Guid, ByRef riid As Guid, ByRef ppvObject As IntPtr) As Integer Implements Microsoft.VisualStudio.OLE.Interop.IServiceProvider.QueryService
        ppvObject = IntPtr.Zero
        If guidService <> GetType(SVsSolution).GUID Then Return VSConstants.E_NOINTERFACE
        If riid <> GetType(IVsSolution).GUID AndAlso riid <> GetType(IVsHierarchy).GUID AndAlso riid <> VSConstants.IID_IUnknown Then Return VSConstants.E_NOINTERFACE
        If _hierarchy Is Nothing Then _hierarchy = New SolutionHierarchy(_solution)
        ' Hands back the object's IUnknown pointer whichever of the three accepted riids was asked
        ' for. The QueryService contract returns the pointer for the requested interface, so a
        ' caller that uses the raw pointer as IVsSolution without first querying for that
        ' interface gets other behaviour than with the real host.
        ppvObject = Marshal.GetIUnknownForObject(_hierarchy)
        Return VSConstants.S_OK
    End Function

    Public Sub Quit() Implements DTE2.Quit, EnvDTE.DTE.Quit
        Throw New NotImplementedException()
    End Sub
    Public Function GetObject(ByVal [Name] As String) As Object Implements DTE2.GetObject, EnvDTE.DTE.GetObject
        Throw New NotImplementedException()
    End Function
    Public Function OpenFile(ByVal ViewKind As String, ByVal FileName As String) As Window Implements DTE2.OpenFile, EnvDTE.DTE.OpenFile
        Throw New NotImplementedException()
    End Function
    Public Sub ExecuteCommand(ByVal CommandName As String, Optional ByVal CommandArgs As String = "") Implements DTE2.ExecuteCommand, EnvDTE.DTE.ExecuteCommand
        Throw New NotImplementedException()
    End Sub
    Public Function LaunchWizard(ByVal VSZFile As String, ByRef ContextParams As Object()) As wizardResult Implements DTE2.LaunchWizard, EnvDTE.DTE.LaunchWizard
        Throw New NotImplementedException()
    End Function
    Public Function SatelliteDllPath(ByVal Path As String, ByVal [Name] As String) As String Implements DTE2.SatelliteDllPath, EnvDTE.DTE.SatelliteDllPath
        Throw New NotImplementedException()
    End Function
    Public Function GetThemeColor(ByVal Element As vsThemeColors) As UInteger Implements DTE2.GetThemeColor
        Throw New NotImplementedException()
    End Function
    Public ReadOnly Property [Name] As String Implements DTE2.Name, EnvDTE.DTE.Name
        Get
            Throw New NotImplementedException()
        End Get
    End Property
    Public ReadOnly Property FileName As String Implements DTE2.FileName, EnvDTE.DTE.FileName
        Get
            Throw New NotImplementedException()
        End Get
    End Property
    Public ReadOnly Property CommandBars As Object Implements DTE2.CommandBars, EnvDTE.DTE.CommandBars
        Get
            Return _commandBars.Proxy
        End Get
    End Property
    Public ReadOnly Property Windows As EnvDTE.Windows Implements DTE2.Windows, EnvDTE.DTE.Windows
        Get
            Return _windows
        End Get
    End Property
    Public ReadOnly Property AddIns As AddIns Implements DTE2.AddIns, EnvDTE.DTE.AddIns
        Get
            Throw New NotImplementedException()
        End Get
    End Property
    Public ReadOnly Property MainWindow As Window Implements DTE2.MainWindow, EnvDTE.DTE.MainWindow
        Get
            Throw New NotImplementedException()
        End Get
    End Property
    Public ReadOnly Property ActiveWindow As Window Implements DTE2.ActiveWindow, EnvDTE.DTE.ActiveWindow
        Get
            Throw New NotImplementedException()
        End Get
    End Property
    Public Property DisplayMode As vsDisplay Implements DTE2.DisplayMode, EnvDTE.DTE.DisplayMode
        Get
            Throw New NotImplementedException()
        End Get
        Set(value As vsDisplay)
            Throw New NotImplementedException()
        End Set
    End Property
    Public ReadOnly Property Commands As Commands Implements DTE2.Commands, EnvDTE.DTE.Commands
        Get
            Return _commands
        End Get
    End Property
    Public ReadOnly Property Properties(ByVal Category As String, ByVal Page As String) As Properties Implements DTE2.Properties, EnvDTE.DTE.Properties
        Get
            ' Only the category and page pairs added in the constructor exist: four TextEditor
            ' pages and FontsAndColors|TextEditor, matched without regard to case. Any other pair
            ' ends in the COMException here, although the real host has pages for its many
            ' environment, language and tool settings.
            If Not _options.ContainsKey(Category & "|" & Page) Then Throw New COMException("Member not found.", VSConstants.DISP_E_MEMBERNOTFOUND)
            Return _options(Category & "|" & Page)
        End Get
    End Property
    Public ReadOnly Property SelectedItems As SelectedItems Implements DTE2.SelectedItems, EnvDTE.DTE.SelectedItems
        Get
            Throw New NotImplementedException()
        End Get
    End Property
    Public ReadOnly Property CommandLineArguments As String Implements DTE2.CommandLineArguments, EnvDTE.DTE.CommandLineArguments
        Get
            Throw New NotImplementedException()
        End Get
    End Property
    Public ReadOnly Property IsOpenFile(ByVal ViewKind As String, ByVal FileName As String) As Boolean Implements DTE2.IsOpenFile, EnvDTE.DTE.IsOpenFile
        Get
            Throw New NotImplementedException()
        End Get
    End Property
    Public ReadOnly Property LocaleID As Integer Implements DTE2.LocaleID, EnvDTE.DTE.LocaleID
        Get
            Throw New NotImplementedException()
        End Get
    End Property
    Public ReadOnly Property WindowConfigurations As WindowConfigurations Implements DTE2.WindowConfigurations, EnvDTE.DTE.WindowConfigurations
        Get
            Throw New NotImplementedException()
        End Get
    End Property
    Public ReadOnly Property Documents As Documents Implements DTE2.Documents, EnvDTE.DTE.Documents
        Get
            Return OpenDocuments
        End Get
    End Property
    Public ReadOnly Property ActiveDocument As Document Implements DTE2.ActiveDocument, EnvDTE.DTE.ActiveDocument
        Get
            Return OpenDocuments.Active
        End Get
    End Property
    Public ReadOnly Property Globals As EnvDTE.Globals Implements DTE2.Globals, EnvDTE.DTE.Globals
        Get
            Throw New NotImplementedException()
        End Get
    End Property
    Public ReadOnly Property StatusBar As EnvDTE.StatusBar Implements DTE2.StatusBar, EnvDTE.DTE.StatusBar
        Get
            Return Status
        End Get
    End Property
    Public ReadOnly Property FullName As String Implements DTE2.FullName, EnvDTE.DTE.FullName
        Get
            Throw New NotImplementedException()
        End Get
    End Property
    Public Property UserControl As Boolean Implements DTE2.UserControl, EnvDTE.DTE.UserControl
        Get
            Throw New NotImplementedException()
        End Get
        Set(value As Boolean)
            Throw New NotImplementedException()
        End Set
    End Property
    Public ReadOnly Property ObjectExtenders As ObjectExtenders Implements DTE2.ObjectExtenders, EnvDTE.DTE.ObjectExtenders
        Get
            Throw New NotImplementedException()
        End Get
    End Property
    Public ReadOnly Property Find As Find Implements DTE2.Find, EnvDTE.DTE.Find
        Get
            Throw New NotImplementedException()
        End Get
    End Property
    Public ReadOnly Property Mode As vsIDEMode Implements DTE2.Mode, EnvDTE.DTE.Mode
        Get
            Throw New NotImplementedException()
        End Get
    End Property
    Public ReadOnly Property ItemOperations As ItemOperations Implements DTE2.ItemOperations, EnvDTE.DTE.ItemOperations
        Get
            Throw New NotImplementedException()
        End Get
    End Property
    Public ReadOnly Property UndoContext As UndoContext Implements DTE2.UndoContext, EnvDTE.DTE.UndoContext
        Get
            Throw New NotImplementedException()
        End Get
    End Property
    Public ReadOnly Property Macros As Macros Implements DTE2.Macros, EnvDTE.DTE.Macros
        Get
            Throw New NotImplementedException()
        End Get
    End Property
    Public ReadOnly Property ActiveSolutionProjects As Object Implements DTE2.ActiveSolutionProjects, EnvDTE.DTE.ActiveSolutionProjects
        Get
            Throw New NotImplementedException()
        End Get
    End Property
    Public ReadOnly Property MacrosIDE As DTE Implements DTE2.MacrosIDE, EnvDTE.DTE.MacrosIDE
        Get
            Throw New NotImplementedException()
        End Get
    End Property
    Public ReadOnly Property RegistryRoot As String Implements DTE2.RegistryRoot, EnvDTE.DTE.RegistryRoot
        Get
            Throw New NotImplementedException()
        End Get
    End Property
    Public ReadOnly Property Application As DTE Implements DTE2.Application, EnvDTE.DTE.Application
        Get
            Throw New NotImplementedException()
        End Get
    End Property
    Public ReadOnly Property ContextAttributes As ContextAttributes Implements DTE2.ContextAttributes, EnvDTE.DTE.ContextAttributes
        Get
            Throw New NotImplementedException()
        End Get
    End Property
    Public ReadOnly Property SourceControl As SourceControl Implements DTE2.SourceControl, EnvDTE.DTE.SourceControl
        Get
            Return _sourceControl
        End Get
    End Property
    Public Property SuppressUI As Boolean Implements DTE2.SuppressUI, EnvDTE.DTE.SuppressUI
        Get
            Throw New NotImplementedException()
        End Get
        Set(value As Boolean)
            Throw New NotImplementedException()
        End Set
    End Property
    Public ReadOnly Property Debugger As EnvDTE.Debugger Implements DTE2.Debugger, EnvDTE.DTE.Debugger
        Get
            Throw New NotImplementedException()
        End Get
    End Property
    Public ReadOnly Property Edition As String Implements DTE2.Edition, EnvDTE.DTE.Edition
        Get
            Throw New NotImplementedException()
        End Get
    End Property
    Public ReadOnly Property ToolWindows As ToolWindows Implements DTE2.ToolWindows
        Get
            Throw New NotImplementedException()
        End Get
    End Property
End Class

' Events.GetObject hands out the event objects under the host's own names and refuses any other name; the solution,
' project, project-item and code-model event objects are there too.
Public Class HostEvents
    Implements Events2

    Private ReadOnly _objects As New Dictionary(Of String, Object)(StringComparer.Ordinal) From {
        {"VBProjectsEvents", New ProjectsEventsSource()}, {"VBProjectItemsEvents", New ProjectItemsEventsSource()},
        {"CSharpProjectsEvents", New ProjectsEventsSource()}, {"CSharpProjectItemsEvents", New ProjectItemsEventsSource()},
        {"CodeModelEvents", New CodeModelEventsSource()}}
    Private ReadOnly _solutionEvents As New SolutionEventsSource()
    Private ReadOnly _projectItemsEvents As New ProjectItemsEventsSource()
    Private ReadOnly _projectsEvents As New ProjectsEventsSource()

    Public Function GetObject(ByVal [Name] As String) As Object Implements Events2.GetObject, Events.GetObject
        If [Name] Is Nothing OrElse Not _objects.ContainsKey([Name]) Then Throw New ArgumentException("Value does not fall within the expected range.")
        Return _objects([Name])
    End Function

    Public ReadOnly Property CommandBarEvents(ByVal CommandBarControl As Object) As EnvDTE.CommandBarEvents Implements Events.CommandBarEvents
        Get
            Throw New NotImplementedException()
        End Get
    End Property
    Public ReadOnly Property CommandBarEvents2(ByVal CommandBarControl As Object) As Object Implements Events2.CommandBarEvents
        Get
            Throw New NotImplementedException()
        End Get
    End Property
    Public ReadOnly Property CommandEvents(Optional ByVal Guid As String = "{00000000-0000-0000-0000-000000000000}", Optional ByVal ID As Integer = 0) As CommandEvents Implements Events2.CommandEvents, Events.CommandEvents
        Get
            Throw New NotImplementedException()
        End Get
    End Property
    Public ReadOnly Property SelectionEvents As SelectionEvents Implements Events2.SelectionEvents, Events.SelectionEvents
        Get
            Throw New NotImplementedException()
        End Get
    End Property
    Public ReadOnly Property SolutionEvents As SolutionEvents Implements Events2.SolutionEvents, Events.SolutionEvents
        Get
            Return _solutionEvents
        End Get
    End Property
    Public ReadOnly Property BuildEvents As BuildEvents Implements Events2.BuildEvents, Events.BuildEvents
        Get
            Throw New NotImplementedException()
        End Get
    End Property
    Public ReadOnly Property WindowEvents(Optional ByVal WindowFilter As Window = Nothing) As WindowEvents Implements Events2.WindowEvents, Events.WindowEvents
        Get
            Throw New NotImplementedException()
        End Get
    End Property
    Public ReadOnly Property OutputWindowEvents(Optional ByVal Pane As String = "") As OutputWindowEvents Implements Events2.OutputWindowEvents, Events.OutputWindowEvents
        Get
            Throw New NotImplementedException()
        End Get
    End Property
    Public ReadOnly Property FindEvents As FindEvents Implements Events2.FindEvents, Events.FindEvents
        Get
            Throw New NotImplementedException()
        End Get
    End Property
    Public ReadOnly Property TaskListEvents(Optional ByVal Filter As String = "") As TaskListEvents Implements Events2.TaskListEvents, Events.TaskListEvents
        Get
            Throw New NotImplementedException()
        End Get
    End Property
    Public ReadOnly Property DTEEvents As DTEEvents Implements Events2.DTEEvents, Events.DTEEvents
        Get
            Throw New NotImplementedException()
        End Get
    End Property
    Public ReadOnly Property DocumentEvents(Optional ByVal Document As Document = Nothing) As DocumentEvents Implements Events2.DocumentEvents, Events.DocumentEvents
        Get
            Throw New NotImplementedException()
        End Get
    End Property
    Public ReadOnly Property SolutionItemsEvents As ProjectItemsEvents Implements Events2.SolutionItemsEvents, Events.SolutionItemsEvents
        Get
            Throw New NotImplementedException()
        End Get
    End Property
    Public ReadOnly Property MiscFilesEvents As ProjectItemsEvents Implements Events2.MiscFilesEvents, Events.MiscFilesEvents
        Get
            Throw New NotImplementedException()
        End Get
    End Property
    Public ReadOnly Property DebuggerEvents As DebuggerEvents Implements Events2.DebuggerEvents, Events.DebuggerEvents
        Get
            Throw New NotImplementedException()
        End Get
    End Property
    Public ReadOnly Property TextEditorEvents(Optional ByVal TextDocumentFilter As TextDocument = Nothing) As TextEditorEvents Implements Events2.TextEditorEvents, Events.TextEditorEvents
        Get
            Throw New NotImplementedException()
        End Get
    End Property
    Public ReadOnly Property ProjectItemsEvents As ProjectItemsEvents Implements Events2.ProjectItemsEvents
        Get
            Return _projectItemsEvents
        End Get
    End Property
    Public ReadOnly Property ProjectsEvents As ProjectsEvents Implements Events2.ProjectsEvents
        Get
            Return _projectsEvents
        End Get
    End Property
    Public ReadOnly Property TextDocumentKeyPressEvents(Optional ByVal TextDocument As TextDocument = Nothing) As TextDocumentKeyPressEvents Implements Events2.TextDocumentKeyPressEvents
        Get
            Throw New NotImplementedException()
        End Get
    End Property
    Public ReadOnly Property CodeModelEvents(Optional ByVal Reserved As CodeElement = Nothing) As CodeModelEvents Implements Events2.CodeModelEvents
        Get
            Return _objects("CodeModelEvents")
        End Get
    End Property
    Public ReadOnly Property WindowVisibilityEvents(Optional ByVal WindowFilter As Window = Nothing) As WindowVisibilityEvents Implements Events2.WindowVisibilityEvents
        Get
            Throw New NotImplementedException()
        End Get
    End Property
    Public ReadOnly Property DebuggerProcessEvents As DebuggerProcessEvents Implements Events2.DebuggerProcessEvents
        Get
            Throw New NotImplementedException()
        End Get
    End Property
    Public ReadOnly Property DebuggerExpressionEvaluationEvents As DebuggerExpressionEvaluationEvents Implements Events2.DebuggerExpressionEvaluationEvents
        Get
            Throw New NotImplementedException()
        End Get
    End Property
    Public ReadOnly Property PublishEvents As PublishEvents Implements Events2.PublishEvents
        Get
            Throw New NotImplementedException()
        End Get
    End Property
End Class

' The event sources the add-in may subscribe to; nothing here changes a project, so they never fire.
Public Class ProjectsEventsSource
    Implements ProjectsEvents
    Public Event ItemAdded As _dispProjectsEvents_ItemAddedEventHandler Implements _dispProjectsEvents_Event.ItemAdded
    Public Event ItemRemoved As _dispProjectsEvents_ItemRemovedEventHandler Implements _dispProjectsEvents_Event.ItemRemoved
    Public Event ItemRenamed As _dispProjectsEvents_ItemRenamedEventHandler Implements _dispProjectsEvents_Event.ItemRenamed
End Class

Public Class ProjectItemsEventsSource
    Implements ProjectItemsEvents
    Public Event ItemAdded As _dispProjectItemsEvents_ItemAddedEventHandler Implements _dispProjectItemsEvents_Event.ItemAdded
    Public Event ItemRemoved As _dispProjectItemsEvents_ItemRemovedEventHandler Implements _dispProjectItemsEvents_Event.ItemRemoved
    Public Event ItemRenamed As _dispProjectItemsEvents_ItemRenamedEventHandler Implements _dispProjectItemsEvents_Event.ItemRenamed
End Class

Public Class CodeModelEventsSource
    Implements CodeModelEvents
    Public Event ElementAdded As _dispCodeModelEvents_ElementAddedEventHandler Implements _dispCodeModelEvents_Event.ElementAdded
    Public Event ElementChanged As _dispCodeModelEvents_ElementChangedEventHandler Implements _dispCodeModelEvents_Event.ElementChanged
    Public Event ElementDeleted As _dispCodeModelEvents_ElementDeletedEventHandler Implements _dispCodeModelEvents_Event.ElementDeleted
End Class

' The add-in as the host knows it, from its registration file.
Public Class HostAddIn
    Implements AddIn

    Private ReadOnly _dte As HostDte
    Private ReadOnly _progId As String, _name As String, _description As String
    Public Instance As Object

    Public Sub New(dte As HostDte, progId As String, name As String, description As String)
        _dte = dte : _progId = progId : _name = name : _description = description
    End Sub

    Public ReadOnly Property ProgID As String Implements AddIn.ProgID
        Get
            Return _progId
        End Get
    End Property
    ''' <summary>
    ''' Setting Name throws here, as does setting Description, while the real AddIn accepts new
    ''' values for both.
    ''' </summary>
    Public Property [Name] As String Implements AddIn.Name
        Get
            Return _name
        End Get
        Set(value As String)
            Throw New NotImplementedException()
        End Set
    End Property
    Public Property Description As String Implements AddIn.Description
        Get
            Return _description
        End Get
        Set(value As String)
            Throw New NotImplementedException()
        End Set
    End Property
    ''' <summary>
    ''' True exactly when Instance has been assigned, and assigning Connected throws. On the real
    ''' AddIn, setting Connected loads or unloads the add-in, and here only a direct write to
    ''' Instance changes the value.
    ''' </summary>
    Public Property Connected As Boolean Implements AddIn.Connected
        Get
            Return Instance IsNot Nothing
        End Get
        Set(value As Boolean)
            Throw New NotImplementedException()
        End Set
    End Property
    ''' <summary>
    ''' Returns whatever was put in Instance, and setting Object throws. The real AddIn lets the
    ''' add-in set the object it exposes through this property.
    ''' </summary>
    Public Property [Object] As Object Implements AddIn.Object
        Get
            Return Instance
        End Get
        Set(value As Object)
            Throw New NotImplementedException()
        End Set
    End Property
    Public ReadOnly Property DTE As DTE Implements AddIn.DTE
        Get
            Return _dte
        End Get
    End Property

    Public Sub Remove() Implements AddIn.Remove
        Throw New NotImplementedException()
    End Sub
    Public ReadOnly Property Collection As AddIns Implements AddIn.Collection
        Get
            Throw New NotImplementedException()
        End Get
    End Property
    Public ReadOnly Property Guid As String Implements AddIn.Guid
        Get
            Throw New NotImplementedException()
        End Get
    End Property
    Public ReadOnly Property SatelliteDllPath As String Implements AddIn.SatelliteDllPath
        Get
            Throw New NotImplementedException()
        End Get
    End Property
End Class
