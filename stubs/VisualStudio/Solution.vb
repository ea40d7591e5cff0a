' Stand-in of the add-in's host, written from the add-in's calls (inventory host-api.md), not from the host's code.

' The solution read plainly from a .sln file: its Project lines (solution folders left out) and, for each project file,
' its Compile items; a project that lists none (an SDK-style project) gets the language's source files under its folder.
Public Class HostSolution
    Implements Solution, Solution2

    Private ReadOnly _dte As HostDte
    Private ReadOnly _fullName As String
    Private ReadOnly _projects As HostProjects
    Private Const SolutionFolderType As String = "{2150E333-8FDC-42A3-9474-1A3956D46DE8}"

    Public Sub New(dte As HostDte, fileName As String)
        _dte = dte
        _fullName = Path.GetFullPath(fileName)
        Dim dir As String = Path.GetDirectoryName(_fullName)
        Dim list As New List(Of HostProject)
        For Each m As Match In Regex.Matches(File.ReadAllText(_fullName), "^Project\(""(\{[^}]+\})""\)\s*=\s*""([^""]*)""\s*,\s*""([^""]*)""", RegexOptions.Multiline)
            ' Solution folders are skipped here, so Projects holds only projects, and a project
            ' nested in a solution folder still appears at the top level; Visual Studio lists a
            ' solution folder among Solution.Projects and reaches the projects inside it through
            ' that folder's items.
            If String.Equals(m.Groups(1).Value, SolutionFolderType, StringComparison.OrdinalIgnoreCase) Then Continue For
            Dim unique As String = m.Groups(3).Value
            list.Add(New HostProject(Me, m.Groups(2).Value, Path.GetFullPath(Path.Combine(dir, unique.Replace("\"c, "/"c))), unique, m.Groups(1).Value))
        Next
        _projects = New HostProjects(Me, list)
    End Sub

    Public ReadOnly Property FullName As String Implements _Solution.FullName, Solution2.FullName
        Get
            Return _fullName
        End Get
    End Property
    Public ReadOnly Property FileName As String Implements _Solution.FileName, Solution2.FileName
        Get
            Return _fullName
        End Get
    End Property
    Public ReadOnly Property IsOpen As Boolean Implements _Solution.IsOpen, Solution2.IsOpen
        Get
            Return True
        End Get
    End Property
    Public ReadOnly Property Projects As Projects Implements _Solution.Projects, Solution2.Projects
        Get
            Return _projects
        End Get
    End Property
    Public ReadOnly Property Count As Integer Implements _Solution.Count, Solution2.Count
        Get
            Return _projects.Count
        End Get
    End Property
    Public Function Item(ByVal index As Object) As Project Implements _Solution.Item, Solution2.Item
        Return _projects.Item(index)
    End Function
    Public Function GetEnumerator() As IEnumerator Implements IEnumerable.GetEnumerator, _Solution.GetEnumerator, Solution2.GetEnumerator
        Return _projects.GetEnumerator()
    End Function
    Public ReadOnly Property DTE As DTE Implements _Solution.DTE, Solution2.DTE
        Get
            Return _dte
        End Get
    End Property
    Public ReadOnly Property [Parent] As DTE Implements _Solution.Parent, Solution2.Parent
        Get
            Return _dte
        End Get
    End Property

    ''' <summary>
    ''' This member and the others below that throw NotImplementedException fail on every call,
    ''' where the real Solution carries out the call or returns a value.
    ''' </summary>
    Public Sub SaveAs(ByVal FileName As String) Implements _Solution.SaveAs, Solution2.SaveAs
        Throw New NotImplementedException()
    End Sub
    Public Function AddFromTemplate(ByVal FileName As String, ByVal Destination As String, ByVal ProjectName As String, Optional ByVal Exclusive As Boolean = False) As Project Implements _Solution.AddFromTemplate, Solution2.AddFromTemplate
        Throw New NotImplementedException()
    End Function
    Public Function AddFromFile(ByVal FileName As String, Optional ByVal Exclusive As Boolean = False) As Project Implements _Solution.AddFromFile, Solution2.AddFromFile
        Throw New NotImplementedException()
    End Function
    Public Sub [Open](ByVal FileName As String) Implements _Solution.Open, Solution2.Open
        Throw New NotImplementedException()
    End Sub
    Public Sub Close(Optional ByVal SaveFirst As Boolean = False) Implements _Solution.Close, Solution2.Close
        Throw New NotImplementedException()
    End Sub
    Public Sub Remove(ByVal proj As Project) Implements _Solution.Remove, Solution2.Remove
        Throw New NotImplementedException()
    End Sub
    Public Sub Create(ByVal Destination As String, ByVal [Name] As String) Implements _Solution.Create, Solution2.Create
        Throw New NotImplementedException()
    End Sub
    Public Function FindProjectItem(ByVal FileName As String) As ProjectItem Implements _Solution.FindProjectItem, Solution2.FindProjectItem
        Throw New NotImplementedException()
    End Function
    Public Function ProjectItemsTemplatePath(ByVal ProjectKind As String) As String Implements _Solution.ProjectItemsTemplatePath, Solution2.ProjectItemsTemplatePath
        Throw New NotImplementedException()
    End Function
    Public ReadOnly Property Properties As Properties Implements _Solution.Properties, Solution2.Properties
        Get
            Throw New NotImplementedException()
        End Get
    End Property
    Public Property IsDirty As Boolean Implements _Solution.IsDirty, Solution2.IsDirty
        Get
            Throw New NotImplementedException()
        End Get
        Set(value As Boolean)
            Throw New NotImplementedException()
        End Set
    End Property
    Public ReadOnly Property TemplatePath(ByVal ProjectType As String) As String Implements _Solution.TemplatePath
        Get
            Throw New NotImplementedException()
        End Get
    End Property
    Public Property Saved As Boolean Implements _Solution.Saved, Solution2.Saved
        Get
            Throw New NotImplementedException()
        End Get
        Set(value As Boolean)
            Throw New NotImplementedException()
        End Set
    End Property
    Public ReadOnly Property Globals As EnvDTE.Globals Implements _Solution.Globals, Solution2.Globals
        Get
            Throw New NotImplementedException()
        End Get
    End Property
    Public ReadOnly Property AddIns As AddIns Implements _Solution.AddIns, Solution2.AddIns
        Get
            Throw New NotImplementedException()
        End Get
    End Property
    Public ReadOnly Property Extender(ByVal ExtenderName As String) As Object Implements _Solution.Extender
        Get
            Throw New NotImplementedException()
        End Get
    End Property
    Public ReadOnly Property ExtenderNames As Object Implements _Solution.ExtenderNames, Solution2.ExtenderNames
        Get
            Throw New NotImplementedException()
        End Get
    End Property
    Public ReadOnly Property ExtenderCATID As String Implements _Solution.ExtenderCATID, Solution2.ExtenderCATID
        Get
            Throw New NotImplementedException()
        End Get
    End Property
    Public ReadOnly Property SolutionBuild As SolutionBuild Implements _Solution.SolutionBuild, Solution2.SolutionBuild
        Get
            Throw New NotImplementedException()
        End Get
    End Property
    Public Function GetTemplatePath(ByVal projectType As String) As String Implements Solution2.get_TemplatePath
        Throw New NotImplementedException()
    End Function
    Public Function GetExtender(ByVal extenderName As String) As Object Implements Solution2.get_Extender
        Throw New NotImplementedException()
    End Function
    Public Function AddSolutionFolder(ByVal [Name] As String) As Project Implements Solution2.AddSolutionFolder
        Throw New NotImplementedException()
    End Function
    Public Function GetProjectTemplate(ByVal TemplateName As String, ByVal Language As String) As String Implements Solution2.GetProjectTemplate
        Throw New NotImplementedException()
    End Function
    Public Function GetProjectItemTemplate(ByVal TemplateName As String, ByVal Language As String) As String Implements Solution2.GetProjectItemTemplate
        Throw New NotImplementedException()
    End Function
End Class

Public Class HostProjects
    Implements Projects

    Private ReadOnly _solution As HostSolution
    Private ReadOnly _list As List(Of HostProject)

    Public Sub New(solution As HostSolution, list As List(Of HostProject))
        _solution = solution : _list = list
    End Sub

    Public ReadOnly Property Count As Integer Implements Projects.Count
        Get
            Return _list.Count
        End Get
    End Property
    ' By position (from 1) or by name; anything else is refused.
    Public Function Item(ByVal index As Object) As Project Implements Projects.Item
        Dim found As HostProject = If(TypeOf index Is String, _list.Find(Function(p) String.Equals(p.Name, CStr(index), StringComparison.OrdinalIgnoreCase)), If(CInt(index) >= 1 AndAlso CInt(index) <= _list.Count, _list(CInt(index) - 1), Nothing))
        If found Is Nothing Then Throw New ArgumentException("Value does not fall within the expected range.")
        Return found
    End Function
    Public Function GetEnumerator() As IEnumerator Implements Projects.GetEnumerator, IEnumerable.GetEnumerator
        Return _list.GetEnumerator()
    End Function
    Public ReadOnly Property DTE As DTE Implements Projects.DTE
        Get
            Return _solution.DTE
        End Get
    End Property
    Public ReadOnly Property [Parent] As DTE Implements Projects.Parent
        Get
            Return _solution.DTE
        End Get
    End Property

    Public ReadOnly Property Properties As Properties Implements Projects.Properties
        Get
            Throw New NotImplementedException()
        End Get
    End Property
    Public ReadOnly Property Kind As String Implements Projects.Kind
        Get
            Throw New NotImplementedException()
        End Get
    End Property
End Class

Public Class HostProject
    Implements Project

    Private ReadOnly _solution As HostSolution
    Private ReadOnly _name As String, _fullName As String, _uniqueName As String, _kind As String
    Private ReadOnly _items As HostProjectItems
    Private _properties As HostProperties

    Public Sub New(solution As HostSolution, name As String, fullName As String, uniqueName As String, kind As String)
        _solution = solution : _name = name : _fullName = fullName : _uniqueName = uniqueName : _kind = kind
        _items = New HostProjectItems(Me, Me)
        Dim dir As String = Path.GetDirectoryName(fullName)
        For Each relative As String In SourceFiles(fullName)
            Dim parts() As String = relative.Split("/"c)
            Dim items As HostProjectItems = _items
            For i As Integer = 0 To parts.Length - 2
                Dim folder As HostProjectItem = items.Find(parts(i))
                If folder Is Nothing Then folder = items.Add(New HostProjectItem(Me, items, parts(i), Path.Combine(dir, String.Join("/", parts, 0, i + 1)) & "/", True))
                items = folder.Children
            Next
            items.Add(New HostProjectItem(Me, items, parts(parts.Length - 1), Path.Combine(dir, relative), False))
        Next
    End Sub

    Private Shared Function SourceFiles(projectFile As String) As List(Of String)
        If Not File.Exists(projectFile) Then Return New List(Of String)
        ' Only Compile items become project items, and an Include holding a wildcard is dropped
        ' rather than expanded; in Visual Studio, ProjectItems also holds the project's other
        ' items, such as resources and content files, and shows globbed files expanded.
        Dim listed As List(Of String) = XDocument.Load(projectFile).Descendants().Where(Function(e) e.Name.LocalName = "Compile" AndAlso e.Attribute("Include") IsNot Nothing).Select(Function(e) e.Attribute("Include").Value.Replace("\"c, "/"c)).Where(Function(f) Not f.Contains("*")).ToList()
        If listed.Count > 0 Then Return listed
        Dim dir As String = Path.GetDirectoryName(projectFile)
        Dim pattern As String = If(projectFile.EndsWith(".csproj", StringComparison.OrdinalIgnoreCase), "*.cs", "*.vb")
        ' With no Compile item listed, every .cs or .vb file under the project's folder is taken,
        ' chosen by the project file's extension, leaving out bin/ and obj/ and sorting ordinally;
        ' exclusions written in the project file are not applied, unlike Visual Studio.
        Return Directory.GetFiles(dir, pattern, SearchOption.AllDirectories).Select(Function(f) f.Substring(dir.Length + 1).Replace("\"c, "/"c)).Where(Function(f) Not f.StartsWith("bin/") AndAlso Not f.StartsWith("obj/")).OrderBy(Function(f) f, StringComparer.Ordinal).ToList()
    End Function

    ' The properties the project file gives, with the defaults an SDK-style project takes.
    Private Function ProjectProperties() As Dictionary(Of String, Object)
        Dim xml As XDocument = If(File.Exists(_fullName), XDocument.Load(_fullName), New XDocument(New XElement("Project")))
        Dim value As Func(Of String, String, String) = Function(name, fallback) If(xml.Descendants().Where(Function(e) e.Name.LocalName = name).Select(Function(e) e.Value).FirstOrDefault(), fallback)
        Dim baseName As String = Path.GetFileNameWithoutExtension(_fullName)
        ' Only these seven properties exist, read from the project file's text with fallbacks,
        ' while the real Project.Properties offers many more; DefaultNamespace is always the same
        ' value as RootNamespace.
        Return New Dictionary(Of String, Object) From {{"AssemblyName", value("AssemblyName", baseName)}, {"RootNamespace", value("RootNamespace", baseName)}, {"DefaultNamespace", value("RootNamespace", baseName)},
            {"OutputType", value("OutputType", "Library")}, {"FileName", Path.GetFileName(_fullName)}, {"FullPath", Path.GetDirectoryName(_fullName) & Path.DirectorySeparatorChar}, {"LocalPath", Path.GetDirectoryName(_fullName) & Path.DirectorySeparatorChar}}
    End Function

    Public Property [Name] As String Implements Project.Name
        Get
            Return _name
        End Get
        Set(value As String)
            Throw New NotImplementedException()
        End Set
    End Property
    Public ReadOnly Property FullName As String Implements Project.FullName
        Get
            Return _fullName
        End Get
    End Property
    Public ReadOnly Property FileName As String Implements Project.FileName
        Get
            Return _fullName
        End Get
    End Property
    Public ReadOnly Property UniqueName As String Implements Project.UniqueName
        Get
            Return _uniqueName
        End Get
    End Property
    Public ReadOnly Property Kind As String Implements Project.Kind
        Get
            Return _kind
        End Get
    End Property
    Public ReadOnly Property ProjectItems As ProjectItems Implements Project.ProjectItems
        Get
            Return _items
        End Get
    End Property
    Public ReadOnly Property DTE As DTE Implements Project.DTE
        Get
            Return _solution.DTE
        End Get
    End Property
    Public ReadOnly Property Collection As Projects Implements Project.Collection
        Get
            Return _solution.Projects
        End Get
    End Property
    Public ReadOnly Property ParentProjectItem As ProjectItem Implements Project.ParentProjectItem
        Get
            Return Nothing
        End Get
    End Property

    ''' <summary>
    ''' This member and the others below that throw NotImplementedException fail on every call,
    ''' where the real Project saves, deletes or reports its state.
    ''' </summary>
    Public Sub SaveAs(ByVal NewFileName As String) Implements Project.SaveAs
        Throw New NotImplementedException()
    End Sub
    Public Sub Save(Optional ByVal FileName As String = "") Implements Project.Save
        Throw New NotImplementedException()
    End Sub
    Public Sub Delete() Implements Project.Delete
        Throw New NotImplementedException()
    End Sub
    Public Property IsDirty As Boolean Implements Project.IsDirty
        Get
            Throw New NotImplementedException()
        End Get
        Set(value As Boolean)
            Throw New NotImplementedException()
        End Set
    End Property
    Public ReadOnly Property Properties As Properties Implements Project.Properties
        Get
            ' The properties are built on first use and then kept, so edits made later to the
            ' project file are not seen, unlike the real project, whose properties follow its
            ' current settings.
            If _properties Is Nothing Then _properties = New HostProperties(Me, ProjectProperties())
            Return _properties
        End Get
    End Property
    Public ReadOnly Property [Object] As Object Implements Project.Object
        Get
            Throw New NotImplementedException()
        End Get
    End Property
    Public ReadOnly Property Extender(ByVal ExtenderName As String) As Object Implements Project.Extender
        Get
            Throw New NotImplementedException()
        End Get
    End Property
    Public ReadOnly Property ExtenderNames As Object Implements Project.ExtenderNames
        Get
            Throw New NotImplementedException()
        End Get
    End Property
    Public ReadOnly Property ExtenderCATID As String Implements Project.ExtenderCATID
        Get
            Throw New NotImplementedException()
        End Get
    End Property
    Public Property Saved As Boolean Implements Project.Saved
        Get
            Throw New NotImplementedException()
        End Get
        Set(value As Boolean)
            Throw New NotImplementedException()
        End Set
    End Property
    Public ReadOnly Property ConfigurationManager As ConfigurationManager Implements Project.ConfigurationManager
        Get
            Throw New NotImplementedException()
        End Get
    End Property
    Public ReadOnly Property Globals As EnvDTE.Globals Implements Project.Globals
        Get
            Throw New NotImplementedException()
        End Get
    End Property
    Public ReadOnly Property CodeModel As CodeModel Implements Project.CodeModel
        Get
            Throw New NotImplementedException()
        End Get
    End Property
End Class

Public Class HostProjectItems
    Implements ProjectItems

    Private ReadOnly _parent As Object
    Private ReadOnly _project As HostProject
    Private ReadOnly _list As New List(Of HostProjectItem)

    Public Sub New(parent As Object, project As HostProject)
        _parent = parent : _project = project
    End Sub

    Friend Function Add(item As HostProjectItem) As HostProjectItem
        _list.Add(item)
        Return item
    End Function
    Friend Function Find(name As String) As HostProjectItem
        Return _list.Find(Function(i) String.Equals(i.Name, name, StringComparison.OrdinalIgnoreCase))
    End Function

    Public ReadOnly Property Count As Integer Implements ProjectItems.Count
        Get
            Return _list.Count
        End Get
    End Property
    ' By position (from 1) or by name; anything else is refused.
    Public Function Item(ByVal index As Object) As ProjectItem Implements ProjectItems.Item
        Dim found As HostProjectItem = If(TypeOf index Is String, Find(CStr(index)), If(CInt(index) >= 1 AndAlso CInt(index) <= _list.Count, _list(CInt(index) - 1), Nothing))
        If found Is Nothing Then Throw New ArgumentException("Value does not fall within the expected range.")
        Return found
    End Function
    Public Function GetEnumerator() As IEnumerator Implements ProjectItems.GetEnumerator, IEnumerable.GetEnumerator
        Return _list.GetEnumerator()
    End Function
    Public ReadOnly Property [Parent] As Object Implements ProjectItems.Parent
        Get
            Return _parent
        End Get
    End Property
    Public ReadOnly Property ContainingProject As Project Implements ProjectItems.ContainingProject
        Get
            Return _project
        End Get
    End Property
    Public ReadOnly Property DTE As DTE Implements ProjectItems.DTE
        Get
            Return _project.DTE
        End Get
    End Property
    Public ReadOnly Property Kind As String Implements ProjectItems.Kind
        Get
            Throw New NotImplementedException()
        End Get
    End Property

    Public Function AddFromFile(ByVal FileName As String) As ProjectItem Implements ProjectItems.AddFromFile
        Throw New NotImplementedException()
    End Function
    Public Function AddFromTemplate(ByVal FileName As String, ByVal [Name] As String) As ProjectItem Implements ProjectItems.AddFromTemplate
        Throw New NotImplementedException()
    End Function
    Public Function AddFromDirectory(ByVal Directory As String) As ProjectItem Implements ProjectItems.AddFromDirectory
        Throw New NotImplementedException()
    End Function
    Public Function AddFolder(ByVal [Name] As String, Optional ByVal Kind As String = "{6BB5F8EF-4483-11D3-8BCF-00C04F8EC28C}") As ProjectItem Implements ProjectItems.AddFolder
        Throw New NotImplementedException()
    End Function
    Public Function AddFromFileCopy(ByVal FilePath As String) As ProjectItem Implements ProjectItems.AddFromFileCopy
        Throw New NotImplementedException()
    End Function
End Class

' A file or a folder of a project.
Public Class HostProjectItem
    Implements ProjectItem

    Private ReadOnly _project As HostProject
    Private ReadOnly _collection As HostProjectItems
    Private ReadOnly _name As String, _path As String, _isFolder As Boolean
    Friend ReadOnly Children As HostProjectItems
    Private _codeModel As HostFileCodeModel

    Public Sub New(project As HostProject, collection As HostProjectItems, name As String, path As String, isFolder As Boolean)
        _project = project : _collection = collection : _name = name : _path = path : _isFolder = isFolder
        Children = New HostProjectItems(Me, project)
    End Sub

    Private ReadOnly Property Documents As HostDocuments
        Get
            Return CType(_project.DTE, HostDte).OpenDocuments
        End Get
    End Property
    Private ReadOnly Property OpenDocument As HostDocument
        Get
            Return Documents.List.Find(Function(d) d.ProjectItem Is Me)
        End Get
    End Property

    ' The views a source file has: the code and text views, the primary view and any view; other kinds are refused.
    Private Shared Sub CheckViewKind(viewKind As String)
        If Not {EnvDTE.Constants.vsViewKindCode, EnvDTE.Constants.vsViewKindTextView, EnvDTE.Constants.vsViewKindPrimary, EnvDTE.Constants.vsViewKindAny, "{00000000-0000-0000-0000-000000000000}"}.Contains(viewKind, StringComparer.OrdinalIgnoreCase) Then Throw New ArgumentException("Value does not fall within the expected range.")
    End Sub

    Public Property [Name] As String Implements ProjectItem.Name
        Get
            Return _name
        End Get
        Set(value As String)
            Throw New NotImplementedException()
        End Set
    End Property
    Public ReadOnly Property Kind As String Implements ProjectItem.Kind
        Get
            Return If(_isFolder, EnvDTE.Constants.vsProjectItemKindPhysicalFolder, EnvDTE.Constants.vsProjectItemKindPhysicalFile)
        End Get
    End Property
    Public ReadOnly Property FileCount As Short Implements ProjectItem.FileCount
        Get
            Return 1
        End Get
    End Property
    Public ReadOnly Property FileNames(ByVal index As Short) As String Implements ProjectItem.FileNames
        Get
            ' The index is ignored, so every index gives this item's one path, and FileCount is
            ' fixed at 1, unlike the real item, which gives each of its files by index.
            Return _path
        End Get
    End Property
    Public ReadOnly Property ProjectItems As ProjectItems Implements ProjectItem.ProjectItems
        Get
            Return Children
        End Get
    End Property
    Public ReadOnly Property Collection As ProjectItems Implements ProjectItem.Collection
        Get
            Return _collection
        End Get
    End Property
    Public ReadOnly Property ContainingProject As Project Implements ProjectItem.ContainingProject
        Get
            Return _project
        End Get
    End Property
    Public ReadOnly Property SubProject As Project Implements ProjectItem.SubProject
        Get
            Return Nothing
        End Get
    End Property
    Public ReadOnly Property DTE As DTE Implements ProjectItem.DTE
        Get
            Return _project.DTE
        End Get
    End Property

    Public Function SaveAs(ByVal NewFileName As String) As Boolean Implements ProjectItem.SaveAs
        Throw New NotImplementedException()
    End Function
    Public Function [Open](Optional ByVal ViewKind As String = "{00000000-0000-0000-0000-000000000000}") As Window Implements ProjectItem.Open
        CheckViewKind(ViewKind)
        If _isFolder Then Throw New COMException("Unspecified error", VSConstants.E_FAIL)
        Return Documents.Open(Me).ActiveWindow
    End Function
    Public Sub Remove() Implements ProjectItem.Remove
        Throw New NotImplementedException()
    End Sub
    Public Sub ExpandView() Implements ProjectItem.ExpandView
        Throw New NotImplementedException()
    End Sub
    Public Sub Save(Optional ByVal FileName As String = "") Implements ProjectItem.Save
        Throw New NotImplementedException()
    End Sub
    Public Sub Delete() Implements ProjectItem.Delete
        Throw New NotImplementedException()
    End Sub
    Public Property IsDirty As Boolean Implements ProjectItem.IsDirty
        Get
            Throw New NotImplementedException()
        End Get
        Set(value As Boolean)
            Throw New NotImplementedException()
        End Set
    End Property
    Public ReadOnly Property Properties As Properties Implements ProjectItem.Properties
        Get
            Throw New NotImplementedException()
        End Get
    End Property
    Public ReadOnly Property IsOpen(Optional ByVal ViewKind As String = "{FFFFFFFF-FFFF-FFFF-FFFF-FFFFFFFFFFFF}") As Boolean Implements ProjectItem.IsOpen
        Get
            CheckViewKind(ViewKind)
            Return OpenDocument IsNot Nothing
        End Get
    End Property
    Public ReadOnly Property [Object] As Object Implements ProjectItem.Object
        Get
            Throw New NotImplementedException()
        End Get
    End Property
    Public ReadOnly Property Extender(ByVal ExtenderName As String) As Object Implements ProjectItem.Extender
        Get
            Throw New NotImplementedException()
        End Get
    End Property
    Public ReadOnly Property ExtenderNames As Object Implements ProjectItem.ExtenderNames
        Get
            Throw New NotImplementedException()
        End Get
    End Property
    Public ReadOnly Property ExtenderCATID As String Implements ProjectItem.ExtenderCATID
        Get
            Throw New NotImplementedException()
        End Get
    End Property
    Public Property Saved As Boolean Implements ProjectItem.Saved
        Get
            Throw New NotImplementedException()
        End Get
        Set(value As Boolean)
            Throw New NotImplementedException()
        End Set
    End Property
    Public ReadOnly Property ConfigurationManager As ConfigurationManager Implements ProjectItem.ConfigurationManager
        Get
            Throw New NotImplementedException()
        End Get
    End Property
    Public ReadOnly Property FileCodeModel As FileCodeModel Implements ProjectItem.FileCodeModel
        Get
            ' Source files have a code model, read from the open document's text or else from the file.
            If _isFolder OrElse Not (_path.EndsWith(".vb", StringComparison.OrdinalIgnoreCase) OrElse _path.EndsWith(".cs", StringComparison.OrdinalIgnoreCase)) Then Return Nothing
            Dim text As HostTextDocument = If(OpenDocument Is Nothing, New HostTextDocument(Nothing, _path, File.ReadAllText(_path)), OpenDocument.Text)
            If _codeModel Is Nothing OrElse _codeModel.Text IsNot text OrElse _codeModel.Source <> text.AllText Then _codeModel = New HostFileCodeModel(Me, text)
            Return _codeModel
        End Get
    End Property
    Public ReadOnly Property Document As Document Implements ProjectItem.Document
        Get
            Return OpenDocument
        End Get
    End Property
End Class
