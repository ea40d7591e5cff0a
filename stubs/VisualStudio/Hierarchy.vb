' Stand-in of the add-in's host, written from the add-in's calls (inventory host-api.md), not from the host's code.

' The solution service's hierarchy (SVsSolution): the solution node at VSITEMID_ROOT with one child per project,
' each child nesting the project's own hierarchy, whose items follow the project's ProjectItems. Item ids are the
' node numbers, handed out as Integer (VSITEMID_NIL as -1), as the host's VARIANTs hold them.
Public Class Hierarchy
    Implements IVsHierarchy

    Protected Const ItemRoot As UInteger = &HFFFFFFFEUI
    Private Const ItemNil As Integer = -1

    Private Class Node
        Public Name As String, CanonicalName As String, ExtObject As Object, Nested As Hierarchy
        Public Parent As Integer = -1, Children As New List(Of Integer)
    End Class
    Private ReadOnly _nodes As New List(Of Node)

    Protected Sub New(name As String, canonicalName As String, extObject As Object)
        _nodes.Add(New Node With {.Name = name, .CanonicalName = canonicalName, .ExtObject = extObject})
    End Sub

    ' A project's hierarchy: the project at the root, then its folders and files.
    Public Sub New(project As Project)
        Me.New(project.Name, project.FullName, project)
        AddItems(0, project.ProjectItems)
    End Sub

    Private Sub AddItems(parent As Integer, items As ProjectItems)
        For Each item As ProjectItem In items
            AddItems(Add(parent, item.Name, item.FileNames(1), item, Nothing), item.ProjectItems)
        Next
    End Sub

    Protected Function Add(parent As Integer, name As String, canonicalName As String, extObject As Object, nested As Hierarchy) As Integer
        _nodes.Add(New Node With {.Name = name, .CanonicalName = canonicalName, .ExtObject = extObject, .Nested = nested, .Parent = parent})
        _nodes(parent).Children.Add(_nodes.Count - 1)
        Return _nodes.Count - 1
    End Function

    Private Function NodeOf(itemid As UInteger) As Integer
        If itemid = ItemRoot Then Return 0
        Return If(itemid >= 1UI AndAlso itemid < CUInt(_nodes.Count), CInt(itemid), -1)
    End Function

    Public Function GetProperty(ByVal itemid As UInteger, ByVal propid As Integer, ByRef pvar As Object) As Integer Implements IVsHierarchy.GetProperty
        pvar = Nothing
        Dim n As Integer = NodeOf(itemid)
        If n < 0 Then Return VSConstants.E_INVALIDARG
        Dim node As Node = _nodes(n)
        ' Only the name, automation object, parent, first child and next sibling are answered
        ' here. Any other property id gives DISP_E_MEMBERNOTFOUND in this stub, whereas the host's
        ' solution and project hierarchies answer many more, such as the caption or the type GUID.
        Select Case CType(propid, __VSHPROPID)
            Case __VSHPROPID.VSHPROPID_Name
                pvar = node.Name
            Case __VSHPROPID.VSHPROPID_ExtObject
                pvar = node.ExtObject
            Case __VSHPROPID.VSHPROPID_Parent
                pvar = If(node.Parent < 0, ItemNil, If(node.Parent = 0, CInt(ItemRoot - &H100000000L), node.Parent))
            Case __VSHPROPID.VSHPROPID_FirstChild, __VSHPROPID.VSHPROPID_FirstVisibleChild
                pvar = If(node.Children.Count = 0, ItemNil, node.Children(0))
            Case __VSHPROPID.VSHPROPID_NextSibling, __VSHPROPID.VSHPROPID_NextVisibleSibling
                Dim siblings As List(Of Integer) = If(node.Parent < 0, New List(Of Integer), _nodes(node.Parent).Children)
                Dim i As Integer = siblings.IndexOf(n)
                pvar = If(i < 0 OrElse i = siblings.Count - 1, ItemNil, siblings(i + 1))
            Case Else
                Return VSConstants.DISP_E_MEMBERNOTFOUND
        End Select
        Return VSConstants.S_OK
    End Function

    ' A project node of the solution nests the project's hierarchy, from its root; other nodes nest nothing.
    Public Function GetNestedHierarchy(ByVal itemid As UInteger, ByRef iidHierarchyNested As Guid, ByRef ppHierarchyNested As IntPtr, ByRef pitemidNested As UInteger) As Integer Implements IVsHierarchy.GetNestedHierarchy
        ppHierarchyNested = IntPtr.Zero
        pitemidNested = 0
        Dim n As Integer = NodeOf(itemid)
        If n < 0 Then Return VSConstants.E_INVALIDARG
        If _nodes(n).Nested Is Nothing Then Return VSConstants.E_FAIL
        ' Only IVsHierarchy and IUnknown can be requested here. The host's solution queries the
        ' nested project hierarchy for the requested interface, so other interfaces such as
        ' IVsProject can succeed there but give E_NOINTERFACE in this stub.
        If iidHierarchyNested <> GetType(IVsHierarchy).GUID AndAlso iidHierarchyNested <> VSConstants.IID_IUnknown Then Return VSConstants.E_NOINTERFACE
        ppHierarchyNested = Marshal.GetIUnknownForObject(_nodes(n).Nested)
        pitemidNested = ItemRoot
        Return VSConstants.S_OK
    End Function

    ' The file path of the solution, project or item (a folder's ends with a slash).
    Public Function GetCanonicalName(ByVal itemid As UInteger, ByRef pbstrName As String) As Integer Implements IVsHierarchy.GetCanonicalName
        pbstrName = Nothing
        Dim n As Integer = NodeOf(itemid)
        If n < 0 Then Return VSConstants.E_INVALIDARG
        pbstrName = _nodes(n).CanonicalName
        Return VSConstants.S_OK
    End Function

    ''' <summary>
    ''' From here to the end of the class, each IVsHierarchy member throws NotImplementedException
    ''' in this stub, while the host's hierarchies implement them. Sites, closing, GUID properties,
    ''' setting properties and parsing canonical names are not available here.
    ''' </summary>
    Public Function SetSite(ByVal psp As Microsoft.VisualStudio.OLE.Interop.IServiceProvider) As Integer Implements IVsHierarchy.SetSite
        Throw New NotImplementedException()
    End Function
    Public Function GetSite(ByRef ppSP As Microsoft.VisualStudio.OLE.Interop.IServiceProvider) As Integer Implements IVsHierarchy.GetSite
        Throw New NotImplementedException()
    End Function
    Public Function QueryClose(ByRef pfCanClose As Integer) As Integer Implements IVsHierarchy.QueryClose
        Throw New NotImplementedException()
    End Function
    Public Function Close() As Integer Implements IVsHierarchy.Close
        Throw New NotImplementedException()
    End Function
    Public Function GetGuidProperty(ByVal itemid As UInteger, ByVal propid As Integer, ByRef pguid As Guid) As Integer Implements IVsHierarchy.GetGuidProperty
        Throw New NotImplementedException()
    End Function
    Public Function SetGuidProperty(ByVal itemid As UInteger, ByVal propid As Integer, ByRef rguid As Guid) As Integer Implements IVsHierarchy.SetGuidProperty
        Throw New NotImplementedException()
    End Function
    Public Function SetProperty(ByVal itemid As UInteger, ByVal propid As Integer, ByVal var As Object) As Integer Implements IVsHierarchy.SetProperty
        Throw New NotImplementedException()
    End Function
    Public Function ParseCanonicalName(ByVal pszName As String, ByRef pitemid As UInteger) As Integer Implements IVsHierarchy.ParseCanonicalName
        Throw New NotImplementedException()
    End Function
    Public Function Unused0() As Integer Implements IVsHierarchy.Unused0
        Throw New NotImplementedException()
    End Function
    ''' <summary>
    ''' Subscribing to hierarchy events throws in this stub, whereas the host accepts the sink and
    ''' returns a cookie for unadvising later.
    ''' </summary>
    Public Function AdviseHierarchyEvents(ByVal pEventSink As IVsHierarchyEvents, ByRef pdwCookie As UInteger) As Integer Implements IVsHierarchy.AdviseHierarchyEvents
        Throw New NotImplementedException()
    End Function
    Public Function UnadviseHierarchyEvents(ByVal dwCookie As UInteger) As Integer Implements IVsHierarchy.UnadviseHierarchyEvents
        Throw New NotImplementedException()
    End Function
    Public Function Unused1() As Integer Implements IVsHierarchy.Unused1
        Throw New NotImplementedException()
    End Function
    Public Function Unused2() As Integer Implements IVsHierarchy.Unused2
        Throw New NotImplementedException()
    End Function
    Public Function Unused3() As Integer Implements IVsHierarchy.Unused3
        Throw New NotImplementedException()
    End Function
    Public Function Unused4() As Integer Implements IVsHierarchy.Unused4
        Throw New NotImplementedException()
    End Function
End Class

Public Class SolutionHierarchy
    Inherits Hierarchy
    Implements IVsSolution

    Public Sub New(solution As Solution)
        MyBase.New(Path.GetFileNameWithoutExtension(solution.FullName), solution.FullName, solution)
        For Each project As Project In solution.Projects
            Add(0, project.Name, project.FullName, project, New Hierarchy(project))
        Next
    End Sub

    ''' <summary>
    ''' Every IVsSolution member of this stub throws NotImplementedException, including project
    ''' enumeration and GetSolutionInfo, which the host's solution service implements. Only the
    ''' inherited hierarchy walk works on this object.
    ''' </summary>
    Public Function GetProjectEnum(ByVal grfEnumFlags As UInteger, ByRef rguidEnumOnlyThisType As Guid, ByRef ppenum As IEnumHierarchies) As Integer Implements IVsSolution.GetProjectEnum
        Throw New NotImplementedException()
    End Function
    Public Function CreateProject(ByRef rguidProjectType As Guid, ByVal lpszMoniker As String, ByVal lpszLocation As String, ByVal lpszName As String, ByVal grfCreateFlags As UInteger, ByRef iidProject As Guid, ByRef ppProject As IntPtr) As Integer Implements IVsSolution.CreateProject
        Throw New NotImplementedException()
    End Function
    Public Function GenerateUniqueProjectName(ByVal lpszRoot As String, ByRef pbstrProjectName As String) As Integer Implements IVsSolution.GenerateUniqueProjectName
        Throw New NotImplementedException()
    End Function
    Public Function GetProjectOfGuid(ByRef rguidProjectID As Guid, ByRef ppHierarchy As IVsHierarchy) As Integer Implements IVsSolution.GetProjectOfGuid
        Throw New NotImplementedException()
    End Function
    Public Function GetGuidOfProject(ByVal pHierarchy As IVsHierarchy, ByRef pguidProjectID As Guid) As Integer Implements IVsSolution.GetGuidOfProject
        Throw New NotImplementedException()
    End Function
    Public Function GetSolutionInfo(ByRef pbstrSolutionDirectory As String, ByRef pbstrSolutionFile As String, ByRef pbstrUserOptsFile As String) As Integer Implements IVsSolution.GetSolutionInfo
        Throw New NotImplementedException()
    End Function
    Public Function AdviseSolutionEvents(ByVal pSink As IVsSolutionEvents, ByRef pdwCookie As UInteger) As Integer Implements IVsSolution.AdviseSolutionEvents
        Throw New NotImplementedException()
    End Function
    Public Function UnadviseSolutionEvents(ByVal dwCookie As UInteger) As Integer Implements IVsSolution.UnadviseSolutionEvents
        Throw New NotImplementedException()
    End Function
    Public Function SaveSolutionElement(ByVal grfSaveOpts As UInteger, ByVal pHier As IVsHierarchy, ByVal docCookie As UInteger) As Integer Implements IVsSolution.SaveSolutionElement
        Throw New NotImplementedException()
    End Function
    Public Function CloseSolutionElement(ByVal grfCloseOpts As UInteger, ByVal pHier As IVsHierarchy, ByVal docCookie As UInteger) As Integer Implements IVsSolution.CloseSolutionElement
        Throw New NotImplementedException()
    End Function
    Public Function GetProjectOfProjref(ByVal pszProjref As String, ByRef ppHierarchy As IVsHierarchy, ByRef pbstrUpdatedProjref As String, ByVal puprUpdateReason As VSUPDATEPROJREFREASON()) As Integer Implements IVsSolution.GetProjectOfProjref
        Throw New NotImplementedException()
    End Function
    Public Function GetProjrefOfProject(ByVal pHierarchy As IVsHierarchy, ByRef pbstrProjref As String) As Integer Implements IVsSolution.GetProjrefOfProject
        Throw New NotImplementedException()
    End Function
    Public Function GetProjectInfoOfProjref(ByVal pszProjref As String, ByVal propid As Integer, ByRef pvar As Object) As Integer Implements IVsSolution.GetProjectInfoOfProjref
        Throw New NotImplementedException()
    End Function
    Public Function AddVirtualProject(ByVal pHierarchy As IVsHierarchy, ByVal grfAddVPFlags As UInteger) As Integer Implements IVsSolution.AddVirtualProject
        Throw New NotImplementedException()
    End Function
    Public Function GetItemOfProjref(ByVal pszProjref As String, ByRef ppHierarchy As IVsHierarchy, ByRef pitemid As UInteger, ByRef pbstrUpdatedProjref As String, ByVal puprUpdateReason As VSUPDATEPROJREFREASON()) As Integer Implements IVsSolution.GetItemOfProjref
        Throw New NotImplementedException()
    End Function
    Public Function GetProjrefOfItem(ByVal pHierarchy As IVsHierarchy, ByVal itemid As UInteger, ByRef pbstrProjref As String) As Integer Implements IVsSolution.GetProjrefOfItem
        Throw New NotImplementedException()
    End Function
    Public Function GetItemInfoOfProjref(ByVal pszProjref As String, ByVal propid As Integer, ByRef pvar As Object) As Integer Implements IVsSolution.GetItemInfoOfProjref
        Throw New NotImplementedException()
    End Function
    Public Function GetProjectOfUniqueName(ByVal pszUniqueName As String, ByRef ppHierarchy As IVsHierarchy) As Integer Implements IVsSolution.GetProjectOfUniqueName
        Throw New NotImplementedException()
    End Function
    Public Function GetUniqueNameOfProject(ByVal pHierarchy As IVsHierarchy, ByRef pbstrUniqueName As String) As Integer Implements IVsSolution.GetUniqueNameOfProject
        Throw New NotImplementedException()
    End Function
    ''' <summary>
    ''' The solution-level GetProperty overload throws in this stub, unlike the host, which answers
    ''' solution properties such as whether a solution is open. Only the inherited item-level
    ''' GetProperty returns values here.
    ''' </summary>
    Public Overloads Function GetProperty(ByVal propid As Integer, ByRef pvar As Object) As Integer Implements IVsSolution.GetProperty
        Throw New NotImplementedException()
    End Function
    Public Overloads Function SetProperty(ByVal propid As Integer, ByVal var As Object) As Integer Implements IVsSolution.SetProperty
        Throw New NotImplementedException()
    End Function
    Public Function OpenSolutionFile(ByVal grfOpenOpts As UInteger, ByVal pszFilename As String) As Integer Implements IVsSolution.OpenSolutionFile
        Throw New NotImplementedException()
    End Function
    Public Function QueryEditSolutionFile(ByRef pdwEditResult As UInteger) As Integer Implements IVsSolution.QueryEditSolutionFile
        Throw New NotImplementedException()
    End Function
    Public Function CreateSolution(ByVal lpszLocation As String, ByVal lpszName As String, ByVal grfCreateFlags As UInteger) As Integer Implements IVsSolution.CreateSolution
        Throw New NotImplementedException()
    End Function
    Public Function GetProjectFactory(ByVal dwReserved As UInteger, ByVal pguidProjectType As Guid(), ByVal pszMkProject As String, ByRef ppProjectFactory As IVsProjectFactory) As Integer Implements IVsSolution.GetProjectFactory
        Throw New NotImplementedException()
    End Function
    Public Function GetProjectTypeGuid(ByVal dwReserved As UInteger, ByVal pszMkProject As String, ByRef pguidProjectType As Guid) As Integer Implements IVsSolution.GetProjectTypeGuid
        Throw New NotImplementedException()
    End Function
    Public Function OpenSolutionViaDlg(ByVal pszStartDirectory As String, ByVal fDefaultToAllProjectsFilter As Integer) As Integer Implements IVsSolution.OpenSolutionViaDlg
        Throw New NotImplementedException()
    End Function
    Public Function AddVirtualProjectEx(ByVal pHierarchy As IVsHierarchy, ByVal grfAddVPFlags As UInteger, ByRef rguidProjectID As Guid) As Integer Implements IVsSolution.AddVirtualProjectEx
        Throw New NotImplementedException()
    End Function
    Public Function QueryRenameProject(ByVal pProject As IVsProject, ByVal pszMkOldName As String, ByVal pszMkNewName As String, ByVal dwReserved As UInteger, ByRef pfRenameCanContinue As Integer) As Integer Implements IVsSolution.QueryRenameProject
        Throw New NotImplementedException()
    End Function
    Public Function OnAfterRenameProject(ByVal pProject As IVsProject, ByVal pszMkOldName As String, ByVal pszMkNewName As String, ByVal dwReserved As UInteger) As Integer Implements IVsSolution.OnAfterRenameProject
        Throw New NotImplementedException()
    End Function
    Public Function RemoveVirtualProject(ByVal pHierarchy As IVsHierarchy, ByVal grfRemoveVPFlags As UInteger) As Integer Implements IVsSolution.RemoveVirtualProject
        Throw New NotImplementedException()
    End Function
    Public Function CreateNewProjectViaDlg(ByVal pszExpand As String, ByVal pszSelect As String, ByVal dwReserved As UInteger) As Integer Implements IVsSolution.CreateNewProjectViaDlg
        Throw New NotImplementedException()
    End Function
    Public Function GetVirtualProjectFlags(ByVal pHierarchy As IVsHierarchy, ByRef pgrfAddVPFlags As UInteger) As Integer Implements IVsSolution.GetVirtualProjectFlags
        Throw New NotImplementedException()
    End Function
    Public Function GenerateNextDefaultProjectName(ByVal pszBaseName As String, ByVal pszLocation As String, ByRef pbstrProjectName As String) As Integer Implements IVsSolution.GenerateNextDefaultProjectName
        Throw New NotImplementedException()
    End Function
    Public Function GetProjectFilesInSolution(ByVal grfGetOpts As UInteger, ByVal cProjects As UInteger, ByVal rgbstrProjectNames As String(), ByRef pcProjectsFetched As UInteger) As Integer Implements IVsSolution.GetProjectFilesInSolution
        Throw New NotImplementedException()
    End Function
    Public Function CanCreateNewProjectAtLocation(ByVal fCreateNewSolution As Integer, ByVal pszFullProjectFilePath As String, ByRef pfCanCreate As Integer) As Integer Implements IVsSolution.CanCreateNewProjectAtLocation
        Throw New NotImplementedException()
    End Function
End Class
