' Stand-in of the add-in's host, written from the add-in's calls (inventory host-api.md), not from the host's code.

' The code model of a source file, parsed with Roslyn (Microsoft.CodeAnalysis.VisualBasic / .CSharp): its namespaces,
' classes (modules too), structures, interfaces, procedures and properties, nested as in the file, with their start and
' end points in the file's text. Members nothing reaches throw NotImplementedException.
Public Class HostFileCodeModel
    Implements FileCodeModel
    Private ReadOnly _item As ProjectItem
    Friend ReadOnly Text As HostTextDocument
    Friend ReadOnly Source As String
    Private ReadOnly _elements As HostCodeElements

    Public Sub New(item As ProjectItem, text As HostTextDocument)
        _item = item : Me.Text = text : Source = text.AllText
        _elements = New HostCodeElements(Me)
        ' The elements and their start and end points are read once, here, from the text as it
        ' stands. Later edits to the text do not show in this model or in the points it hands out.
        ' The host's code model, by contrast, follows the document as it changes.
        CodeElementData.Collect(Me, text.Parse().GetRoot(), _elements, Me, "")
    End Sub


    ' The innermost element of the kind that holds the point.
    Private Function Find(elements As HostCodeElements, line As Integer, offset As Integer, kind As vsCMElement) As CodeElement
        Dim found As CodeElement = Nothing
        For Each element As CodeElement In elements
            Dim data As CodeElementData = CodeElementData.Of(element)
            If Not data.Holds(line, offset) Then Continue For
            If data.Kind = kind Then found = element
            Dim inner As CodeElement = Find(data.Children, line, offset, kind)
            If inner IsNot Nothing Then found = inner
        Next
        Return found
    End Function

    Public Function CodeElementFromPoint(ByVal Point As TextPoint, ByVal Scope As vsCMElement) As CodeElement Implements FileCodeModel.CodeElementFromPoint
        Dim found As CodeElement = Find(_elements, Point.Line, Point.LineCharOffset, Scope)
        If found Is Nothing Then Throw New COMException("Unspecified error", VSConstants.E_FAIL)
        Return found
    End Function
    Public ReadOnly Property [Parent] As ProjectItem Implements FileCodeModel.Parent
        Get
            Return _item
        End Get
    End Property
    Public ReadOnly Property Language As String Implements FileCodeModel.Language
        Get
            Return Text.LanguageName
        End Get
    End Property
    Public ReadOnly Property CodeElements As CodeElements Implements FileCodeModel.CodeElements
        Get
            Return _elements
        End Get
    End Property
    Public Function AddNamespace(ByVal [Name] As String, Optional ByVal Position As Object = Nothing) As CodeNamespace Implements FileCodeModel.AddNamespace
        Throw New NotImplementedException()
    End Function
    Public Function AddClass(ByVal [Name] As String, Optional ByVal Position As Object = Nothing, Optional ByVal Bases As Object = Nothing, Optional ByVal ImplementedInterfaces As Object = Nothing, Optional ByVal Access As vsCMAccess = vsCMAccess.vsCMAccessDefault) As CodeClass Implements FileCodeModel.AddClass
        Throw New NotImplementedException()
    End Function
    Public Function AddInterface(ByVal [Name] As String, Optional ByVal Position As Object = Nothing, Optional ByVal Bases As Object = Nothing, Optional ByVal Access As vsCMAccess = vsCMAccess.vsCMAccessDefault) As CodeInterface Implements FileCodeModel.AddInterface
        Throw New NotImplementedException()
    End Function
    Public Function AddFunction(ByVal [Name] As String, ByVal Kind As vsCMFunction, ByVal [Type] As Object, Optional ByVal Position As Object = Nothing, Optional ByVal Access As vsCMAccess = vsCMAccess.vsCMAccessDefault) As CodeFunction Implements FileCodeModel.AddFunction
        Throw New NotImplementedException()
    End Function
    Public Function AddVariable(ByVal [Name] As String, ByVal [Type] As Object, Optional ByVal Position As Object = Nothing, Optional ByVal Access As vsCMAccess = vsCMAccess.vsCMAccessDefault) As CodeVariable Implements FileCodeModel.AddVariable
        Throw New NotImplementedException()
    End Function
    Public Function AddAttribute(ByVal [Name] As String, ByVal Value As String, Optional ByVal Position As Object = Nothing) As CodeAttribute Implements FileCodeModel.AddAttribute
        Throw New NotImplementedException()
    End Function
    Public Function AddStruct(ByVal [Name] As String, Optional ByVal Position As Object = Nothing, Optional ByVal Bases As Object = Nothing, Optional ByVal ImplementedInterfaces As Object = Nothing, Optional ByVal Access As vsCMAccess = vsCMAccess.vsCMAccessDefault) As CodeStruct Implements FileCodeModel.AddStruct
        Throw New NotImplementedException()
    End Function
    Public Function AddEnum(ByVal [Name] As String, Optional ByVal Position As Object = Nothing, Optional ByVal Bases As Object = Nothing, Optional ByVal Access As vsCMAccess = vsCMAccess.vsCMAccessDefault) As CodeEnum Implements FileCodeModel.AddEnum
        Throw New NotImplementedException()
    End Function
    Public Function AddDelegate(ByVal [Name] As String, ByVal [Type] As Object, Optional ByVal Position As Object = Nothing, Optional ByVal Access As vsCMAccess = vsCMAccess.vsCMAccessDefault) As CodeDelegate Implements FileCodeModel.AddDelegate
        Throw New NotImplementedException()
    End Function
    Public Sub Remove(ByVal Element As Object) Implements FileCodeModel.Remove
        Throw New NotImplementedException()
    End Sub
    Public ReadOnly Property DTE As DTE Implements FileCodeModel.DTE
        Get
            Throw New NotImplementedException()
        End Get
    End Property
End Class

' A list of code elements, by position (from 1) or name.
Public Class HostCodeElements
    Implements CodeElements
    Private ReadOnly _parent As Object
    Friend ReadOnly List As New List(Of CodeElement)

    Public Sub New(parent As Object)
        _parent = parent
    End Sub

    Public Function GetEnumerator() As IEnumerator Implements CodeElements.GetEnumerator, System.Collections.IEnumerable.GetEnumerator
        Return List.GetEnumerator()
    End Function
    Public Function Item(ByVal index As Object) As CodeElement Implements CodeElements.Item
        Dim found As CodeElement = If(TypeOf index Is String, List.Find(Function(e) e.Name = CStr(index)), If(CInt(index) >= 1 AndAlso CInt(index) <= List.Count, List(CInt(index) - 1), Nothing))
        If found Is Nothing Then Throw New ArgumentException("Value does not fall within the expected range.")
        Return found
    End Function
    Public ReadOnly Property [Parent] As Object Implements CodeElements.Parent
        Get
            Return _parent
        End Get
    End Property
    Public ReadOnly Property Count As Integer Implements CodeElements.Count
        Get
            Return List.Count
        End Get
    End Property
    Public Sub Reserved1(ByVal Element As Object) Implements CodeElements.Reserved1
        Throw New NotImplementedException()
    End Sub
    Public Function CreateUniqueID(ByVal Prefix As String, ByRef NewName As String) As Boolean Implements CodeElements.CreateUniqueID
        Throw New NotImplementedException()
    End Function
    Public ReadOnly Property DTE As DTE Implements CodeElements.DTE
        Get
            Throw New NotImplementedException()
        End Get
    End Property
End Class

Public Class HostCodeNamespace
    Implements CodeElement, CodeNamespace
    Public ReadOnly E As CodeElementData

    Public Sub New(data As CodeElementData)
        E = data
    End Sub

    Public Function GetStartPoint(Optional ByVal Part As vsCMPart = vsCMPart.vsCMPartWholeWithAttributes) As TextPoint Implements CodeElement.GetStartPoint, CodeNamespace.GetStartPoint
        Return E.PointAt(If(Part = vsCMPart.vsCMPartBody, E.BodyStart, If(Part = vsCMPart.vsCMPartHeader OrElse Part = vsCMPart.vsCMPartWhole OrElse Part = vsCMPart.vsCMPartNavigate, E.HeaderStart, E.WholeStart)))
    End Function
    Public Function GetEndPoint(Optional ByVal Part As vsCMPart = vsCMPart.vsCMPartWholeWithAttributes) As TextPoint Implements CodeElement.GetEndPoint, CodeNamespace.GetEndPoint
        Return E.PointAt(If(Part = vsCMPart.vsCMPartBody, E.BodyEnd, E.WholeEnd))
    End Function
    Public ReadOnly Property Collection As CodeElements Implements CodeElement.Collection, CodeNamespace.Collection
        Get
            Return E.Collection
        End Get
    End Property
    Public Property [Name] As String Implements CodeElement.Name, CodeNamespace.Name
        Get
            Return E.Name
        End Get
        Set(value As String)
            Throw New NotImplementedException()
        End Set
    End Property
    Public ReadOnly Property FullName As String Implements CodeElement.FullName, CodeNamespace.FullName
        Get
            Return E.FullName
        End Get
    End Property
    Public ReadOnly Property ProjectItem As ProjectItem Implements CodeElement.ProjectItem, CodeNamespace.ProjectItem
        Get
            Return E.Model.Parent
        End Get
    End Property
    Public ReadOnly Property Kind As vsCMElement Implements CodeElement.Kind, CodeNamespace.Kind
        Get
            Return E.Kind
        End Get
    End Property
    Public ReadOnly Property IsCodeType As Boolean Implements CodeElement.IsCodeType, CodeNamespace.IsCodeType
        Get
            Return E.Kind = vsCMElement.vsCMElementClass OrElse E.Kind = vsCMElement.vsCMElementModule OrElse E.Kind = vsCMElement.vsCMElementStruct OrElse E.Kind = vsCMElement.vsCMElementInterface
        End Get
    End Property
    Public ReadOnly Property InfoLocation As vsCMInfoLocation Implements CodeElement.InfoLocation, CodeNamespace.InfoLocation
        Get
            Return vsCMInfoLocation.vsCMInfoLocationProject
        End Get
    End Property
    Public ReadOnly Property Children As CodeElements Implements CodeElement.Children, CodeNamespace.Children
        Get
            Return E.Children
        End Get
    End Property
    Public ReadOnly Property Language As String Implements CodeElement.Language, CodeNamespace.Language
        Get
            Return E.Model.Language
        End Get
    End Property
    Public ReadOnly Property StartPoint As TextPoint Implements CodeElement.StartPoint, CodeNamespace.StartPoint
        Get
            Return E.PointAt(E.WholeStart)
        End Get
    End Property
    Public ReadOnly Property EndPoint As TextPoint Implements CodeElement.EndPoint, CodeNamespace.EndPoint
        Get
            Return E.PointAt(E.WholeEnd)
        End Get
    End Property
    Public ReadOnly Property [Parent] As Object Implements CodeNamespace.Parent
        Get
            Return E.Parent
        End Get
    End Property
    Public ReadOnly Property Members As CodeElements Implements CodeNamespace.Members
        Get
            Return E.Children
        End Get
    End Property
    Public ReadOnly Property DTE As DTE Implements CodeElement.DTE, CodeNamespace.DTE
        Get
            Throw New NotImplementedException()
        End Get
    End Property
    Public ReadOnly Property ExtenderNames As Object Implements CodeElement.ExtenderNames, CodeNamespace.ExtenderNames
        Get
            Throw New NotImplementedException()
        End Get
    End Property
    Public ReadOnly Property Extender(ByVal ExtenderName As String) As Object Implements CodeElement.Extender, CodeNamespace.Extender
        Get
            Throw New NotImplementedException()
        End Get
    End Property
    Public ReadOnly Property ExtenderCATID As String Implements CodeElement.ExtenderCATID, CodeNamespace.ExtenderCATID
        Get
            Throw New NotImplementedException()
        End Get
    End Property
    Public Function AddNamespace(ByVal [Name] As String, Optional ByVal Position As Object = Nothing) As CodeNamespace Implements CodeNamespace.AddNamespace
        Throw New NotImplementedException()
    End Function
    Public Function AddClass(ByVal [Name] As String, Optional ByVal Position As Object = Nothing, Optional ByVal Bases As Object = Nothing, Optional ByVal ImplementedInterfaces As Object = Nothing, Optional ByVal Access As vsCMAccess = vsCMAccess.vsCMAccessDefault) As CodeClass Implements CodeNamespace.AddClass
        Throw New NotImplementedException()
    End Function
    Public Function AddInterface(ByVal [Name] As String, Optional ByVal Position As Object = Nothing, Optional ByVal Bases As Object = Nothing, Optional ByVal Access As vsCMAccess = vsCMAccess.vsCMAccessDefault) As CodeInterface Implements CodeNamespace.AddInterface
        Throw New NotImplementedException()
    End Function
    Public Function AddStruct(ByVal [Name] As String, Optional ByVal Position As Object = Nothing, Optional ByVal Bases As Object = Nothing, Optional ByVal ImplementedInterfaces As Object = Nothing, Optional ByVal Access As vsCMAccess = vsCMAccess.vsCMAccessDefault) As CodeStruct Implements CodeNamespace.AddStruct
        Throw New NotImplementedException()
    End Function
    Public Function AddEnum(ByVal [Name] As String, Optional ByVal Position As Object = Nothing, Optional ByVal Bases As Object = Nothing, Optional ByVal Access As vsCMAccess = vsCMAccess.vsCMAccessDefault) As CodeEnum Implements CodeNamespace.AddEnum
        Throw New NotImplementedException()
    End Function
    Public Function AddDelegate(ByVal [Name] As String, ByVal [Type] As Object, Optional ByVal Position As Object = Nothing, Optional ByVal Access As vsCMAccess = vsCMAccess.vsCMAccessDefault) As CodeDelegate Implements CodeNamespace.AddDelegate
        Throw New NotImplementedException()
    End Function
    Public Sub Remove(ByVal Element As Object) Implements CodeNamespace.Remove
        Throw New NotImplementedException()
    End Sub
    Public Property DocComment As String Implements CodeNamespace.DocComment
        Get
            Throw New NotImplementedException()
        End Get
        Set(value As String)
            Throw New NotImplementedException()
        End Set
    End Property
    Public Property Comment As String Implements CodeNamespace.Comment
        Get
            Throw New NotImplementedException()
        End Get
        Set(value As String)
            Throw New NotImplementedException()
        End Set
    End Property
End Class

Public Class HostCodeClass
    Implements CodeElement, CodeClass, CodeType
    Public ReadOnly E As CodeElementData

    Public Sub New(data As CodeElementData)
        E = data
    End Sub

    Public Function GetStartPoint(Optional ByVal Part As vsCMPart = vsCMPart.vsCMPartWholeWithAttributes) As TextPoint Implements CodeElement.GetStartPoint, CodeClass.GetStartPoint, CodeType.GetStartPoint
        Return E.PointAt(If(Part = vsCMPart.vsCMPartBody, E.BodyStart, If(Part = vsCMPart.vsCMPartHeader OrElse Part = vsCMPart.vsCMPartWhole OrElse Part = vsCMPart.vsCMPartNavigate, E.HeaderStart, E.WholeStart)))
    End Function
    Public Function GetEndPoint(Optional ByVal Part As vsCMPart = vsCMPart.vsCMPartWholeWithAttributes) As TextPoint Implements CodeElement.GetEndPoint, CodeClass.GetEndPoint, CodeType.GetEndPoint
        Return E.PointAt(If(Part = vsCMPart.vsCMPartBody, E.BodyEnd, E.WholeEnd))
    End Function
    Public ReadOnly Property Collection As CodeElements Implements CodeElement.Collection, CodeClass.Collection, CodeType.Collection
        Get
            Return E.Collection
        End Get
    End Property
    Public Property [Name] As String Implements CodeElement.Name, CodeClass.Name, CodeType.Name
        Get
            Return E.Name
        End Get
        Set(value As String)
            Throw New NotImplementedException()
        End Set
    End Property
    Public ReadOnly Property FullName As String Implements CodeElement.FullName, CodeClass.FullName, CodeType.FullName
        Get
            Return E.FullName
        End Get
    End Property
    Public ReadOnly Property ProjectItem As ProjectItem Implements CodeElement.ProjectItem, CodeClass.ProjectItem, CodeType.ProjectItem
        Get
            Return E.Model.Parent
        End Get
    End Property
    Public ReadOnly Property Kind As vsCMElement Implements CodeElement.Kind, CodeClass.Kind, CodeType.Kind
        Get
            Return E.Kind
        End Get
    End Property
    Public ReadOnly Property IsCodeType As Boolean Implements CodeElement.IsCodeType, CodeClass.IsCodeType, CodeType.IsCodeType
        Get
            Return E.Kind = vsCMElement.vsCMElementClass OrElse E.Kind = vsCMElement.vsCMElementModule OrElse E.Kind = vsCMElement.vsCMElementStruct OrElse E.Kind = vsCMElement.vsCMElementInterface
        End Get
    End Property
    Public ReadOnly Property InfoLocation As vsCMInfoLocation Implements CodeElement.InfoLocation, CodeClass.InfoLocation, CodeType.InfoLocation
        Get
            Return vsCMInfoLocation.vsCMInfoLocationProject
        End Get
    End Property
    Public ReadOnly Property Children As CodeElements Implements CodeElement.Children, CodeClass.Children, CodeType.Children
        Get
            Return E.Children
        End Get
    End Property
    Public ReadOnly Property Language As String Implements CodeElement.Language, CodeClass.Language, CodeType.Language
        Get
            Return E.Model.Language
        End Get
    End Property
    Public ReadOnly Property StartPoint As TextPoint Implements CodeElement.StartPoint, CodeClass.StartPoint, CodeType.StartPoint
        Get
            Return E.PointAt(E.WholeStart)
        End Get
    End Property
    Public ReadOnly Property EndPoint As TextPoint Implements CodeElement.EndPoint, CodeClass.EndPoint, CodeType.EndPoint
        Get
            Return E.PointAt(E.WholeEnd)
        End Get
    End Property
    Public ReadOnly Property [Parent] As Object Implements CodeClass.Parent, CodeType.Parent
        Get
            Return E.Parent
        End Get
    End Property
    Public ReadOnly Property Members As CodeElements Implements CodeClass.Members, CodeType.Members
        Get
            Return E.Children
        End Get
    End Property
    Public ReadOnly Property DTE As DTE Implements CodeElement.DTE, CodeClass.DTE, CodeType.DTE
        Get
            Throw New NotImplementedException()
        End Get
    End Property
    Public ReadOnly Property ExtenderNames As Object Implements CodeElement.ExtenderNames, CodeClass.ExtenderNames, CodeType.ExtenderNames
        Get
            Throw New NotImplementedException()
        End Get
    End Property
    Public ReadOnly Property Extender(ByVal ExtenderName As String) As Object Implements CodeElement.Extender, CodeClass.Extender, CodeType.Extender
        Get
            Throw New NotImplementedException()
        End Get
    End Property
    Public ReadOnly Property ExtenderCATID As String Implements CodeElement.ExtenderCATID, CodeClass.ExtenderCATID, CodeType.ExtenderCATID
        Get
            Throw New NotImplementedException()
        End Get
    End Property
    Public Function AddBase(ByVal Base As Object, Optional ByVal Position As Object = Nothing) As CodeElement Implements CodeClass.AddBase, CodeType.AddBase
        Throw New NotImplementedException()
    End Function
    Public Function AddAttribute(ByVal [Name] As String, ByVal Value As String, Optional ByVal Position As Object = Nothing) As CodeAttribute Implements CodeClass.AddAttribute, CodeType.AddAttribute
        Throw New NotImplementedException()
    End Function
    Public Sub RemoveBase(ByVal Element As Object) Implements CodeClass.RemoveBase, CodeType.RemoveBase
        Throw New NotImplementedException()
    End Sub
    Public Sub RemoveMember(ByVal Element As Object) Implements CodeClass.RemoveMember, CodeType.RemoveMember
        Throw New NotImplementedException()
    End Sub
    Public Function AddImplementedInterface(ByVal Base As Object, Optional ByVal Position As Object = Nothing) As CodeInterface Implements CodeClass.AddImplementedInterface
        Throw New NotImplementedException()
    End Function
    Public Function AddFunction(ByVal [Name] As String, ByVal Kind As vsCMFunction, ByVal [Type] As Object, Optional ByVal Position As Object = Nothing, Optional ByVal Access As vsCMAccess = vsCMAccess.vsCMAccessDefault, Optional ByVal Location As Object = Nothing) As CodeFunction Implements CodeClass.AddFunction
        Throw New NotImplementedException()
    End Function
    Public Function AddVariable(ByVal [Name] As String, ByVal [Type] As Object, Optional ByVal Position As Object = Nothing, Optional ByVal Access As vsCMAccess = vsCMAccess.vsCMAccessDefault, Optional ByVal Location As Object = Nothing) As CodeVariable Implements CodeClass.AddVariable
        Throw New NotImplementedException()
    End Function
    Public Function AddProperty(ByVal GetterName As String, ByVal PutterName As String, ByVal [Type] As Object, Optional ByVal Position As Object = Nothing, Optional ByVal Access As vsCMAccess = vsCMAccess.vsCMAccessDefault, Optional ByVal Location As Object = Nothing) As CodeProperty Implements CodeClass.AddProperty
        Throw New NotImplementedException()
    End Function
    Public Function AddClass(ByVal [Name] As String, Optional ByVal Position As Object = Nothing, Optional ByVal Bases As Object = Nothing, Optional ByVal ImplementedInterfaces As Object = Nothing, Optional ByVal Access As vsCMAccess = vsCMAccess.vsCMAccessDefault) As CodeClass Implements CodeClass.AddClass
        Throw New NotImplementedException()
    End Function
    Public Function AddStruct(ByVal [Name] As String, Optional ByVal Position As Object = Nothing, Optional ByVal Bases As Object = Nothing, Optional ByVal ImplementedInterfaces As Object = Nothing, Optional ByVal Access As vsCMAccess = vsCMAccess.vsCMAccessDefault) As CodeStruct Implements CodeClass.AddStruct
        Throw New NotImplementedException()
    End Function
    Public Function AddEnum(ByVal [Name] As String, Optional ByVal Position As Object = Nothing, Optional ByVal Bases As Object = Nothing, Optional ByVal Access As vsCMAccess = vsCMAccess.vsCMAccessDefault) As CodeEnum Implements CodeClass.AddEnum
        Throw New NotImplementedException()
    End Function
    Public Function AddDelegate(ByVal [Name] As String, ByVal [Type] As Object, Optional ByVal Position As Object = Nothing, Optional ByVal Access As vsCMAccess = vsCMAccess.vsCMAccessDefault) As CodeDelegate Implements CodeClass.AddDelegate
        Throw New NotImplementedException()
    End Function
    Public Sub RemoveInterface(ByVal Element As Object) Implements CodeClass.RemoveInterface
        Throw New NotImplementedException()
    End Sub
    Public ReadOnly Property [Namespace] As CodeNamespace Implements CodeClass.Namespace, CodeType.Namespace
        Get
            Throw New NotImplementedException()
        End Get
    End Property
    Public ReadOnly Property Bases As CodeElements Implements CodeClass.Bases, CodeType.Bases
        Get
            Throw New NotImplementedException()
        End Get
    End Property
    Public Property Access As vsCMAccess Implements CodeClass.Access, CodeType.Access
        Get
            Throw New NotImplementedException()
        End Get
        Set(value As vsCMAccess)
            Throw New NotImplementedException()
        End Set
    End Property
    Public ReadOnly Property Attributes As CodeElements Implements CodeClass.Attributes, CodeType.Attributes
        Get
            Throw New NotImplementedException()
        End Get
    End Property
    Public Property DocComment As String Implements CodeClass.DocComment, CodeType.DocComment
        Get
            Throw New NotImplementedException()
        End Get
        Set(value As String)
            Throw New NotImplementedException()
        End Set
    End Property
    Public Property Comment As String Implements CodeClass.Comment, CodeType.Comment
        Get
            Throw New NotImplementedException()
        End Get
        Set(value As String)
            Throw New NotImplementedException()
        End Set
    End Property
    Public ReadOnly Property IsDerivedFrom(ByVal FullName As String) As Boolean Implements CodeClass.IsDerivedFrom, CodeType.IsDerivedFrom
        Get
            Throw New NotImplementedException()
        End Get
    End Property
    Public ReadOnly Property DerivedTypes As CodeElements Implements CodeClass.DerivedTypes, CodeType.DerivedTypes
        Get
            Throw New NotImplementedException()
        End Get
    End Property
    Public ReadOnly Property ImplementedInterfaces As CodeElements Implements CodeClass.ImplementedInterfaces
        Get
            Throw New NotImplementedException()
        End Get
    End Property
    Public Property IsAbstract As Boolean Implements CodeClass.IsAbstract
        Get
            Throw New NotImplementedException()
        End Get
        Set(value As Boolean)
            Throw New NotImplementedException()
        End Set
    End Property
End Class

Public Class HostCodeStruct
    Implements CodeElement, CodeStruct, CodeType
    Public ReadOnly E As CodeElementData

    Public Sub New(data As CodeElementData)
        E = data
    End Sub

    Public Function GetStartPoint(Optional ByVal Part As vsCMPart = vsCMPart.vsCMPartWholeWithAttributes) As TextPoint Implements CodeElement.GetStartPoint, CodeStruct.GetStartPoint, CodeType.GetStartPoint
        Return E.PointAt(If(Part = vsCMPart.vsCMPartBody, E.BodyStart, If(Part = vsCMPart.vsCMPartHeader OrElse Part = vsCMPart.vsCMPartWhole OrElse Part = vsCMPart.vsCMPartNavigate, E.HeaderStart, E.WholeStart)))
    End Function
    Public Function GetEndPoint(Optional ByVal Part As vsCMPart = vsCMPart.vsCMPartWholeWithAttributes) As TextPoint Implements CodeElement.GetEndPoint, CodeStruct.GetEndPoint, CodeType.GetEndPoint
        Return E.PointAt(If(Part = vsCMPart.vsCMPartBody, E.BodyEnd, E.WholeEnd))
    End Function
    Public ReadOnly Property Collection As CodeElements Implements CodeElement.Collection, CodeStruct.Collection, CodeType.Collection
        Get
            Return E.Collection
        End Get
    End Property
    Public Property [Name] As String Implements CodeElement.Name, CodeStruct.Name, CodeType.Name
        Get
            Return E.Name
        End Get
        Set(value As String)
            Throw New NotImplementedException()
        End Set
    End Property
    Public ReadOnly Property FullName As String Implements CodeElement.FullName, CodeStruct.FullName, CodeType.FullName
        Get
            Return E.FullName
        End Get
    End Property
    Public ReadOnly Property ProjectItem As ProjectItem Implements CodeElement.ProjectItem, CodeStruct.ProjectItem, CodeType.ProjectItem
        Get
            Return E.Model.Parent
        End Get
    End Property
    Public ReadOnly Property Kind As vsCMElement Implements CodeElement.Kind, CodeStruct.Kind, CodeType.Kind
        Get
            Return E.Kind
        End Get
    End Property
    Public ReadOnly Property IsCodeType As Boolean Implements CodeElement.IsCodeType, CodeStruct.IsCodeType, CodeType.IsCodeType
        Get
            Return E.Kind = vsCMElement.vsCMElementClass OrElse E.Kind = vsCMElement.vsCMElementModule OrElse E.Kind = vsCMElement.vsCMElementStruct OrElse E.Kind = vsCMElement.vsCMElementInterface
        End Get
    End Property
    Public ReadOnly Property InfoLocation As vsCMInfoLocation Implements CodeElement.InfoLocation, CodeStruct.InfoLocation, CodeType.InfoLocation
        Get
            Return vsCMInfoLocation.vsCMInfoLocationProject
        End Get
    End Property
    Public ReadOnly Property Children As CodeElements Implements CodeElement.Children, CodeStruct.Children, CodeType.Children
        Get
            Return E.Children
        End Get
    End Property
    Public ReadOnly Property Language As String Implements CodeElement.Language, CodeStruct.Language, CodeType.Language
        Get
            Return E.Model.Language
        End Get
    End Property
    Public ReadOnly Property StartPoint As TextPoint Implements CodeElement.StartPoint, CodeStruct.StartPoint, CodeType.StartPoint
        Get
            Return E.PointAt(E.WholeStart)
        End Get
    End Property
    Public ReadOnly Property EndPoint As TextPoint Implements CodeElement.EndPoint, CodeStruct.EndPoint, CodeType.EndPoint
        Get
            Return E.PointAt(E.WholeEnd)
        End Get
    End Property
    Public ReadOnly Property [Parent] As Object Implements CodeStruct.Parent, CodeType.Parent
        Get
            Return E.Parent
        End Get
    End Property
    Public ReadOnly Property Members As CodeElements Implements CodeStruct.Members, CodeType.Members
        Get
            Return E.Children
        End Get
    End Property
    Public ReadOnly Property DTE As DTE Implements CodeElement.DTE, CodeStruct.DTE, CodeType.DTE
        Get
            Throw New NotImplementedException()
        End Get
    End Property
    Public ReadOnly Property ExtenderNames As Object Implements CodeElement.ExtenderNames, CodeStruct.ExtenderNames, CodeType.ExtenderNames
        Get
            Throw New NotImplementedException()
        End Get
    End Property
    Public ReadOnly Property Extender(ByVal ExtenderName As String) As Object Implements CodeElement.Extender, CodeStruct.Extender, CodeType.Extender
        Get
            Throw New NotImplementedException()
        End Get
    End Property
    Public ReadOnly Property ExtenderCATID As String Implements CodeElement.ExtenderCATID, CodeStruct.ExtenderCATID, CodeType.ExtenderCATID
        Get
            Throw New NotImplementedException()
        End Get
    End Property
    Public Function AddBase(ByVal Base As Object, Optional ByVal Position As Object = Nothing) As CodeElement Implements CodeStruct.AddBase, CodeType.AddBase
        Throw New NotImplementedException()
    End Function
    Public Function AddAttribute(ByVal [Name] As String, ByVal Value As String, Optional ByVal Position As Object = Nothing) As CodeAttribute Implements CodeStruct.AddAttribute, CodeType.AddAttribute
        Throw New NotImplementedException()
    End Function
    Public Sub RemoveBase(ByVal Element As Object) Implements CodeStruct.RemoveBase, CodeType.RemoveBase
        Throw New NotImplementedException()
    End Sub
    Public Sub RemoveMember(ByVal Element As Object) Implements CodeStruct.RemoveMember, CodeType.RemoveMember
        Throw New NotImplementedException()
    End Sub
    Public Function AddImplementedInterface(ByVal Base As Object, Optional ByVal Position As Object = Nothing) As CodeInterface Implements CodeStruct.AddImplementedInterface
        Throw New NotImplementedException()
    End Function
    Public Function AddFunction(ByVal [Name] As String, ByVal Kind As vsCMFunction, ByVal [Type] As Object, Optional ByVal Position As Object = Nothing, Optional ByVal Access As vsCMAccess = vsCMAccess.vsCMAccessDefault, Optional ByVal Location As Object = Nothing) As CodeFunction Implements CodeStruct.AddFunction
        Throw New NotImplementedException()
    End Function
    Public Function AddVariable(ByVal [Name] As String, ByVal [Type] As Object, Optional ByVal Position As Object = Nothing, Optional ByVal Access As vsCMAccess = vsCMAccess.vsCMAccessDefault, Optional ByVal Location As Object = Nothing) As CodeVariable Implements CodeStruct.AddVariable
        Throw New NotImplementedException()
    End Function
    Public Function AddProperty(ByVal GetterName As String, ByVal PutterName As String, ByVal [Type] As Object, Optional ByVal Position As Object = Nothing, Optional ByVal Access As vsCMAccess = vsCMAccess.vsCMAccessDefault, Optional ByVal Location As Object = Nothing) As CodeProperty Implements CodeStruct.AddProperty
        Throw New NotImplementedException()
    End Function
    Public Function AddClass(ByVal [Name] As String, Optional ByVal Position As Object = Nothing, Optional ByVal Bases As Object = Nothing, Optional ByVal ImplementedInterfaces As Object = Nothing, Optional ByVal Access As vsCMAccess = vsCMAccess.vsCMAccessDefault) As CodeClass Implements CodeStruct.AddClass
        Throw New NotImplementedException()
    End Function
    Public Function AddStruct(ByVal [Name] As String, Optional ByVal Position As Object = Nothing, Optional ByVal Bases As Object = Nothing, Optional ByVal ImplementedInterfaces As Object = Nothing, Optional ByVal Access As vsCMAccess = vsCMAccess.vsCMAccessDefault) As CodeStruct Implements CodeStruct.AddStruct
        Throw New NotImplementedException()
    End Function
    Public Function AddEnum(ByVal [Name] As String, Optional ByVal Position As Object = Nothing, Optional ByVal Bases As Object = Nothing, Optional ByVal Access As vsCMAccess = vsCMAccess.vsCMAccessDefault) As CodeEnum Implements CodeStruct.AddEnum
        Throw New NotImplementedException()
    End Function
    Public Function AddDelegate(ByVal [Name] As String, ByVal [Type] As Object, Optional ByVal Position As Object = Nothing, Optional ByVal Access As vsCMAccess = vsCMAccess.vsCMAccessDefault) As CodeDelegate Implements CodeStruct.AddDelegate
        Throw New NotImplementedException()
    End Function
    Public Sub RemoveInterface(ByVal Element As Object) Implements CodeStruct.RemoveInterface
        Throw New NotImplementedException()
    End Sub
    Public ReadOnly Property [Namespace] As CodeNamespace Implements CodeStruct.Namespace, CodeType.Namespace
        Get
            Throw New NotImplementedException()
        End Get
    End Property
    Public ReadOnly Property Bases As CodeElements Implements CodeStruct.Bases, CodeType.Bases
        Get
            Throw New NotImplementedException()
        End Get
    End Property
    Public Property Access As vsCMAccess Implements CodeStruct.Access, CodeType.Access
        Get
            Throw New NotImplementedException()
        End Get
        Set(value As vsCMAccess)
            Throw New NotImplementedException()
        End Set
    End Property
    Public ReadOnly Property Attributes As CodeElements Implements CodeStruct.Attributes, CodeType.Attributes
        Get
            Throw New NotImplementedException()
        End Get
    End Property
    Public Property DocComment As String Implements CodeStruct.DocComment, CodeType.DocComment
        Get
            Throw New NotImplementedException()
        End Get
        Set(value As String)
            Throw New NotImplementedException()
        End Set
    End Property
    Public Property Comment As String Implements CodeStruct.Comment, CodeType.Comment
        Get
            Throw New NotImplementedException()
        End Get
        Set(value As String)
            Throw New NotImplementedException()
        End Set
    End Property
    Public ReadOnly Property IsDerivedFrom(ByVal FullName As String) As Boolean Implements CodeStruct.IsDerivedFrom, CodeType.IsDerivedFrom
        Get
            Throw New NotImplementedException()
        End Get
    End Property
    Public ReadOnly Property DerivedTypes As CodeElements Implements CodeStruct.DerivedTypes, CodeType.DerivedTypes
        Get
            Throw New NotImplementedException()
        End Get
    End Property
    Public ReadOnly Property ImplementedInterfaces As CodeElements Implements CodeStruct.ImplementedInterfaces
        Get
            Throw New NotImplementedException()
        End Get
    End Property
    Public Property IsAbstract As Boolean Implements CodeStruct.IsAbstract
        Get
            Throw New NotImplementedException()
        End Get
        Set(value As Boolean)
            Throw New NotImplementedException()
        End Set
    End Property
End Class

Public Class HostCodeInterface
    Implements CodeElement, CodeInterface, CodeType
    Public ReadOnly E As CodeElementData

    Public Sub New(data As CodeElementData)
        E = data
    End Sub

    Public Function GetStartPoint(Optional ByVal Part As vsCMPart = vsCMPart.vsCMPartWholeWithAttributes) As TextPoint Implements CodeElement.GetStartPoint, CodeInterface.GetStartPoint, CodeType.GetStartPoint
        Return E.PointAt(If(Part = vsCMPart.vsCMPartBody, E.BodyStart, If(Part = vsCMPart.vsCMPartHeader OrElse Part = vsCMPart.vsCMPartWhole OrElse Part = vsCMPart.vsCMPartNavigate, E.HeaderStart, E.WholeStart)))
    End Function
    Public Function GetEndPoint(Optional ByVal Part As vsCMPart = vsCMPart.vsCMPartWholeWithAttributes) As TextPoint Implements CodeElement.GetEndPoint, CodeInterface.GetEndPoint, CodeType.GetEndPoint
        Return E.PointAt(If(Part = vsCMPart.vsCMPartBody, E.BodyEnd, E.WholeEnd))
    End Function
    Public ReadOnly Property Collection As CodeElements Implements CodeElement.Collection, CodeInterface.Collection, CodeType.Collection
        Get
            Return E.Collection
        End Get
    End Property
    Public Property [Name] As String Implements CodeElement.Name, CodeInterface.Name, CodeType.Name
        Get
            Return E.Name
        End Get
        Set(value As String)
            Throw New NotImplementedException()
        End Set
    End Property
    Public ReadOnly Property FullName As String Implements CodeElement.FullName, CodeInterface.FullName, CodeType.FullName
        Get
            Return E.FullName
        End Get
    End Property
    Public ReadOnly Property ProjectItem As ProjectItem Implements CodeElement.ProjectItem, CodeInterface.ProjectItem, CodeType.ProjectItem
        Get
            Return E.Model.Parent
        End Get
    End Property
    Public ReadOnly Property Kind As vsCMElement Implements CodeElement.Kind, CodeInterface.Kind, CodeType.Kind
        Get
            Return E.Kind
        End Get
    End Property
    Public ReadOnly Property IsCodeType As Boolean Implements CodeElement.IsCodeType, CodeInterface.IsCodeType, CodeType.IsCodeType
        Get
            Return E.Kind = vsCMElement.vsCMElementClass OrElse E.Kind = vsCMElement.vsCMElementModule OrElse E.Kind = vsCMElement.vsCMElementStruct OrElse E.Kind = vsCMElement.vsCMElementInterface
        End Get
    End Property
    Public ReadOnly Property InfoLocation As vsCMInfoLocation Implements CodeElement.InfoLocation, CodeInterface.InfoLocation, CodeType.InfoLocation
        Get
            Return vsCMInfoLocation.vsCMInfoLocationProject
        End Get
    End Property
    Public ReadOnly Property Children As CodeElements Implements CodeElement.Children, CodeInterface.Children, CodeType.Children
        Get
            Return E.Children
        End Get
    End Property
    Public ReadOnly Property Language As String Implements CodeElement.Language, CodeInterface.Language, CodeType.Language
        Get
            Return E.Model.Language
        End Get
    End Property
    Public ReadOnly Property StartPoint As TextPoint Implements CodeElement.StartPoint, CodeInterface.StartPoint, CodeType.StartPoint
        Get
            Return E.PointAt(E.WholeStart)
        End Get
    End Property
    Public ReadOnly Property EndPoint As TextPoint Implements CodeElement.EndPoint, CodeInterface.EndPoint, CodeType.EndPoint
        Get
            Return E.PointAt(E.WholeEnd)
        End Get
    End Property
    Public ReadOnly Property [Parent] As Object Implements CodeInterface.Parent, CodeType.Parent
        Get
            Return E.Parent
        End Get
    End Property
    Public ReadOnly Property Members As CodeElements Implements CodeInterface.Members, CodeType.Members
        Get
            Return E.Children
        End Get
    End Property
    Public ReadOnly Property DTE As DTE Implements CodeElement.DTE, CodeInterface.DTE, CodeType.DTE
        Get
            Throw New NotImplementedException()
        End Get
    End Property
    Public ReadOnly Property ExtenderNames As Object Implements CodeElement.ExtenderNames, CodeInterface.ExtenderNames, CodeType.ExtenderNames
        Get
            Throw New NotImplementedException()
        End Get
    End Property
    Public ReadOnly Property Extender(ByVal ExtenderName As String) As Object Implements CodeElement.Extender, CodeInterface.Extender, CodeType.Extender
        Get
            Throw New NotImplementedException()
        End Get
    End Property
    Public ReadOnly Property ExtenderCATID As String Implements CodeElement.ExtenderCATID, CodeInterface.ExtenderCATID, CodeType.ExtenderCATID
        Get
            Throw New NotImplementedException()
        End Get
    End Property
    Public Function AddBase(ByVal Base As Object, Optional ByVal Position As Object = Nothing) As CodeElement Implements CodeInterface.AddBase, CodeType.AddBase
        Throw New NotImplementedException()
    End Function
    Public Function AddAttribute(ByVal [Name] As String, ByVal Value As String, Optional ByVal Position As Object = Nothing) As CodeAttribute Implements CodeInterface.AddAttribute, CodeType.AddAttribute
        Throw New NotImplementedException()
    End Function
    Public Sub RemoveBase(ByVal Element As Object) Implements CodeInterface.RemoveBase, CodeType.RemoveBase
        Throw New NotImplementedException()
    End Sub
    Public Sub RemoveMember(ByVal Element As Object) Implements CodeInterface.RemoveMember, CodeType.RemoveMember
        Throw New NotImplementedException()
    End Sub
    Public Function AddFunction(ByVal [Name] As String, ByVal Kind As vsCMFunction, ByVal [Type] As Object, Optional ByVal Position As Object = Nothing, Optional ByVal Access As vsCMAccess = vsCMAccess.vsCMAccessDefault) As CodeFunction Implements CodeInterface.AddFunction
        Throw New NotImplementedException()
    End Function
    Public Function AddProperty(ByVal GetterName As String, ByVal PutterName As String, ByVal [Type] As Object, Optional ByVal Position As Object = Nothing, Optional ByVal Access As vsCMAccess = vsCMAccess.vsCMAccessDefault, Optional ByVal Location As Object = Nothing) As CodeProperty Implements CodeInterface.AddProperty
        Throw New NotImplementedException()
    End Function
    Public ReadOnly Property [Namespace] As CodeNamespace Implements CodeInterface.Namespace, CodeType.Namespace
        Get
            Throw New NotImplementedException()
        End Get
    End Property
    Public ReadOnly Property Bases As CodeElements Implements CodeInterface.Bases, CodeType.Bases
        Get
            Throw New NotImplementedException()
        End Get
    End Property
    Public Property Access As vsCMAccess Implements CodeInterface.Access, CodeType.Access
        Get
            Throw New NotImplementedException()
        End Get
        Set(value As vsCMAccess)
            Throw New NotImplementedException()
        End Set
    End Property
    Public ReadOnly Property Attributes As CodeElements Implements CodeInterface.Attributes, CodeType.Attributes
        Get
            Throw New NotImplementedException()
        End Get
    End Property
    Public Property DocComment As String Implements CodeInterface.DocComment, CodeType.DocComment
        Get
            Throw New NotImplementedException()
        End Get
        Set(value As String)
            Throw New NotImplementedException()
        End Set
    End Property
    Public Property Comment As String Implements CodeInterface.Comment, CodeType.Comment
        Get
            Throw New NotImplementedException()
        End Get
        Set(value As String)
            Throw New NotImplementedException()
        End Set
    End Property
    Public ReadOnly Property IsDerivedFrom(ByVal FullName As String) As Boolean Implements CodeInterface.IsDerivedFrom, CodeType.IsDerivedFrom
        Get
            Throw New NotImplementedException()
        End Get
    End Property
    Public ReadOnly Property DerivedTypes As CodeElements Implements CodeInterface.DerivedTypes, CodeType.DerivedTypes
        Get
            Throw New NotImplementedException()
        End Get
    End Property
End Class

Public Class HostCodeFunction
    Implements CodeElement, CodeFunction
    Public ReadOnly E As CodeElementData

    Public Sub New(data As CodeElementData)
        E = data
    End Sub

    Public Function GetStartPoint(Optional ByVal Part As vsCMPart = vsCMPart.vsCMPartWholeWithAttributes) As TextPoint Implements CodeElement.GetStartPoint, CodeFunction.GetStartPoint
        Return E.PointAt(If(Part = vsCMPart.vsCMPartBody, E.BodyStart, If(Part = vsCMPart.vsCMPartHeader OrElse Part = vsCMPart.vsCMPartWhole OrElse Part = vsCMPart.vsCMPartNavigate, E.HeaderStart, E.WholeStart)))
    End Function
    Public Function GetEndPoint(Optional ByVal Part As vsCMPart = vsCMPart.vsCMPartWholeWithAttributes) As TextPoint Implements CodeElement.GetEndPoint, CodeFunction.GetEndPoint
        Return E.PointAt(If(Part = vsCMPart.vsCMPartBody, E.BodyEnd, E.WholeEnd))
    End Function
    Public ReadOnly Property Collection As CodeElements Implements CodeElement.Collection, CodeFunction.Collection
        Get
            Return E.Collection
        End Get
    End Property
    Public Property [Name] As String Implements CodeElement.Name, CodeFunction.Name
        Get
            Return E.Name
        End Get
        Set(value As String)
            Throw New NotImplementedException()
        End Set
    End Property
    Public ReadOnly Property FullName As String Implements CodeElement.FullName, CodeFunction.FullName
        Get
            Return E.FullName
        End Get
    End Property
    Public ReadOnly Property ProjectItem As ProjectItem Implements CodeElement.ProjectItem, CodeFunction.ProjectItem
        Get
            Return E.Model.Parent
        End Get
    End Property
    Public ReadOnly Property Kind As vsCMElement Implements CodeElement.Kind, CodeFunction.Kind
        Get
            Return E.Kind
        End Get
    End Property
    Public ReadOnly Property IsCodeType As Boolean Implements CodeElement.IsCodeType, CodeFunction.IsCodeType
        Get
            Return E.Kind = vsCMElement.vsCMElementClass OrElse E.Kind = vsCMElement.vsCMElementModule OrElse E.Kind = vsCMElement.vsCMElementStruct OrElse E.Kind = vsCMElement.vsCMElementInterface
        End Get
    End Property
    Public ReadOnly Property InfoLocation As vsCMInfoLocation Implements CodeElement.InfoLocation, CodeFunction.InfoLocation
        Get
            Return vsCMInfoLocation.vsCMInfoLocationProject
        End Get
    End Property
    Public ReadOnly Property Children As CodeElements Implements CodeElement.Children, CodeFunction.Children
        Get
            Return E.Children
        End Get
    End Property
    Public ReadOnly Property Language As String Implements CodeElement.Language, CodeFunction.Language
        Get
            Return E.Model.Language
        End Get
    End Property
    Public ReadOnly Property StartPoint As TextPoint Implements CodeElement.StartPoint, CodeFunction.StartPoint
        Get
            Return E.PointAt(E.WholeStart)
        End Get
    End Property
    Public ReadOnly Property EndPoint As TextPoint Implements CodeElement.EndPoint, CodeFunction.EndPoint
        Get
            Return E.PointAt(E.WholeEnd)
        End Get
    End Property
    Public ReadOnly Property [Parent] As Object Implements CodeFunction.Parent
        Get
            Return E.Parent
        End Get
    End Property
    Public Property [Type] As CodeTypeRef Implements CodeFunction.Type
        Get
            Return New HostCodeTypeRef(E.TypeName)
        End Get
        Set(value As CodeTypeRef)
            Throw New NotImplementedException()
        End Set
    End Property
    Public ReadOnly Property Parameters As CodeElements Implements CodeFunction.Parameters
        Get
            Return E.Parameters
        End Get
    End Property
    Public ReadOnly Property DTE As DTE Implements CodeElement.DTE, CodeFunction.DTE
        Get
            Throw New NotImplementedException()
        End Get
    End Property
    Public ReadOnly Property ExtenderNames As Object Implements CodeElement.ExtenderNames, CodeFunction.ExtenderNames
        Get
            Throw New NotImplementedException()
        End Get
    End Property
    Public ReadOnly Property Extender(ByVal ExtenderName As String) As Object Implements CodeElement.Extender, CodeFunction.Extender
        Get
            Throw New NotImplementedException()
        End Get
    End Property
    Public ReadOnly Property ExtenderCATID As String Implements CodeElement.ExtenderCATID, CodeFunction.ExtenderCATID
        Get
            Throw New NotImplementedException()
        End Get
    End Property
    Public Function AddParameter(ByVal [Name] As String, ByVal [Type] As Object, Optional ByVal Position As Object = Nothing) As CodeParameter Implements CodeFunction.AddParameter
        Throw New NotImplementedException()
    End Function
    Public Function AddAttribute(ByVal [Name] As String, ByVal Value As String, Optional ByVal Position As Object = Nothing) As CodeAttribute Implements CodeFunction.AddAttribute
        Throw New NotImplementedException()
    End Function
    Public Sub RemoveParameter(ByVal Element As Object) Implements CodeFunction.RemoveParameter
        Throw New NotImplementedException()
    End Sub
    Public ReadOnly Property FunctionKind As vsCMFunction Implements CodeFunction.FunctionKind
        Get
            Throw New NotImplementedException()
        End Get
    End Property
    Public ReadOnly Property Prototype(Optional ByVal Flags As Integer = 0) As String Implements CodeFunction.Prototype
        Get
            Throw New NotImplementedException()
        End Get
    End Property
    Public Property Access As vsCMAccess Implements CodeFunction.Access
        Get
            Throw New NotImplementedException()
        End Get
        Set(value As vsCMAccess)
            Throw New NotImplementedException()
        End Set
    End Property
    Public ReadOnly Property IsOverloaded As Boolean Implements CodeFunction.IsOverloaded
        Get
            Throw New NotImplementedException()
        End Get
    End Property
    Public Property IsShared As Boolean Implements CodeFunction.IsShared
        Get
            Throw New NotImplementedException()
        End Get
        Set(value As Boolean)
            Throw New NotImplementedException()
        End Set
    End Property
    Public Property MustImplement As Boolean Implements CodeFunction.MustImplement
        Get
            Throw New NotImplementedException()
        End Get
        Set(value As Boolean)
            Throw New NotImplementedException()
        End Set
    End Property
    Public ReadOnly Property [Overloads] As CodeElements Implements CodeFunction.Overloads
        Get
            Throw New NotImplementedException()
        End Get
    End Property
    Public ReadOnly Property Attributes As CodeElements Implements CodeFunction.Attributes
        Get
            Throw New NotImplementedException()
        End Get
    End Property
    Public Property DocComment As String Implements CodeFunction.DocComment
        Get
            Throw New NotImplementedException()
        End Get
        Set(value As String)
            Throw New NotImplementedException()
        End Set
    End Property
    Public Property Comment As String Implements CodeFunction.Comment
        Get
            Throw New NotImplementedException()
        End Get
        Set(value As String)
            Throw New NotImplementedException()
        End Set
    End Property
    Public Property CanOverride As Boolean Implements CodeFunction.CanOverride
        Get
            Throw New NotImplementedException()
        End Get
        Set(value As Boolean)
            Throw New NotImplementedException()
        End Set
    End Property
End Class

Public Class HostCodeProperty
    Implements CodeElement, CodeProperty
    Public ReadOnly E As CodeElementData

    Public Sub New(data As CodeElementData)
        E = data
    End Sub

    Public Function GetStartPoint(Optional ByVal Part As vsCMPart = vsCMPart.vsCMPartWholeWithAttributes) As TextPoint Implements CodeElement.GetStartPoint, CodeProperty.GetStartPoint
        Return E.PointAt(If(Part = vsCMPart.vsCMPartBody, E.BodyStart, If(Part = vsCMPart.vsCMPartHeader OrElse Part = vsCMPart.vsCMPartWhole OrElse Part = vsCMPart.vsCMPartNavigate, E.HeaderStart, E.WholeStart)))
    End Function
    Public Function GetEndPoint(Optional ByVal Part As vsCMPart = vsCMPart.vsCMPartWholeWithAttributes) As TextPoint Implements CodeElement.GetEndPoint, CodeProperty.GetEndPoint
        Return E.PointAt(If(Part = vsCMPart.vsCMPartBody, E.BodyEnd, E.WholeEnd))
    End Function
    Public ReadOnly Property Collection As CodeElements Implements CodeElement.Collection, CodeProperty.Collection
        Get
            Return E.Collection
        End Get
    End Property
    Public Property [Name] As String Implements CodeElement.Name, CodeProperty.Name
        Get
            Return E.Name
        End Get
        Set(value As String)
            Throw New NotImplementedException()
        End Set
    End Property
    Public ReadOnly Property FullName As String Implements CodeElement.FullName, CodeProperty.FullName
        Get
            Return E.FullName
        End Get
    End Property
    Public ReadOnly Property ProjectItem As ProjectItem Implements CodeElement.ProjectItem, CodeProperty.ProjectItem
        Get
            Return E.Model.Parent
        End Get
    End Property
    Public ReadOnly Property Kind As vsCMElement Implements CodeElement.Kind, CodeProperty.Kind
        Get
            Return E.Kind
        End Get
    End Property
    Public ReadOnly Property IsCodeType As Boolean Implements CodeElement.IsCodeType, CodeProperty.IsCodeType
        Get
            Return E.Kind = vsCMElement.vsCMElementClass OrElse E.Kind = vsCMElement.vsCMElementModule OrElse E.Kind = vsCMElement.vsCMElementStruct OrElse E.Kind = vsCMElement.vsCMElementInterface
        End Get
    End Property
    Public ReadOnly Property InfoLocation As vsCMInfoLocation Implements CodeElement.InfoLocation, CodeProperty.InfoLocation
        Get
            Return vsCMInfoLocation.vsCMInfoLocationProject
        End Get
    End Property
    Public ReadOnly Property Children As CodeElements Implements CodeElement.Children, CodeProperty.Children
        Get
            Return E.Children
        End Get
    End Property
    Public ReadOnly Property Language As String Implements CodeElement.Language, CodeProperty.Language
        Get
            Return E.Model.Language
        End Get
    End Property
    Public ReadOnly Property StartPoint As TextPoint Implements CodeElement.StartPoint, CodeProperty.StartPoint
        Get
            Return E.PointAt(E.WholeStart)
        End Get
    End Property
    Public ReadOnly Property EndPoint As TextPoint Implements CodeElement.EndPoint, CodeProperty.EndPoint
        Get
            Return E.PointAt(E.WholeEnd)
        End Get
    End Property
    Public ReadOnly Property [Parent] As CodeClass Implements CodeProperty.Parent
        Get
            Return E.Parent
        End Get
    End Property
    Public Property [Type] As CodeTypeRef Implements CodeProperty.Type
        Get
            Return New HostCodeTypeRef(E.TypeName)
        End Get
        Set(value As CodeTypeRef)
            Throw New NotImplementedException()
        End Set
    End Property
    Public ReadOnly Property DTE As DTE Implements CodeElement.DTE, CodeProperty.DTE
        Get
            Throw New NotImplementedException()
        End Get
    End Property
    Public ReadOnly Property ExtenderNames As Object Implements CodeElement.ExtenderNames, CodeProperty.ExtenderNames
        Get
            Throw New NotImplementedException()
        End Get
    End Property
    Public ReadOnly Property Extender(ByVal ExtenderName As String) As Object Implements CodeElement.Extender, CodeProperty.Extender
        Get
            Throw New NotImplementedException()
        End Get
    End Property
    Public ReadOnly Property ExtenderCATID As String Implements CodeElement.ExtenderCATID, CodeProperty.ExtenderCATID
        Get
            Throw New NotImplementedException()
        End Get
    End Property
    Public Function AddAttribute(ByVal [Name] As String, ByVal Value As String, Optional ByVal Position As Object = Nothing) As CodeAttribute Implements CodeProperty.AddAttribute
        Throw New NotImplementedException()
    End Function
    Public ReadOnly Property Prototype(Optional ByVal Flags As Integer = 0) As String Implements CodeProperty.Prototype
        Get
            Throw New NotImplementedException()
        End Get
    End Property
    Public Property Getter As CodeFunction Implements CodeProperty.Getter
        Get
            Throw New NotImplementedException()
        End Get
        Set(value As CodeFunction)
            Throw New NotImplementedException()
        End Set
    End Property
    Public Property Setter As CodeFunction Implements CodeProperty.Setter
        Get
            Throw New NotImplementedException()
        End Get
        Set(value As CodeFunction)
            Throw New NotImplementedException()
        End Set
    End Property
    Public Property Access As vsCMAccess Implements CodeProperty.Access
        Get
            Throw New NotImplementedException()
        End Get
        Set(value As vsCMAccess)
            Throw New NotImplementedException()
        End Set
    End Property
    Public ReadOnly Property Attributes As CodeElements Implements CodeProperty.Attributes
        Get
            Throw New NotImplementedException()
        End Get
    End Property
    Public Property DocComment As String Implements CodeProperty.DocComment
        Get
            Throw New NotImplementedException()
        End Get
        Set(value As String)
            Throw New NotImplementedException()
        End Set
    End Property
    Public Property Comment As String Implements CodeProperty.Comment
        Get
            Throw New NotImplementedException()
        End Get
        Set(value As String)
            Throw New NotImplementedException()
        End Set
    End Property
End Class

Public Class HostCodeParameter
    Implements CodeElement, CodeParameter
    Public ReadOnly E As CodeElementData

    Public Sub New(data As CodeElementData)
        E = data
    End Sub

    Public Function GetStartPoint(Optional ByVal Part As vsCMPart = vsCMPart.vsCMPartWholeWithAttributes) As TextPoint Implements CodeElement.GetStartPoint, CodeParameter.GetStartPoint
        Return E.PointAt(If(Part = vsCMPart.vsCMPartBody, E.BodyStart, If(Part = vsCMPart.vsCMPartHeader OrElse Part = vsCMPart.vsCMPartWhole OrElse Part = vsCMPart.vsCMPartNavigate, E.HeaderStart, E.WholeStart)))
    End Function
    Public Function GetEndPoint(Optional ByVal Part As vsCMPart = vsCMPart.vsCMPartWholeWithAttributes) As TextPoint Implements CodeElement.GetEndPoint, CodeParameter.GetEndPoint
        Return E.PointAt(If(Part = vsCMPart.vsCMPartBody, E.BodyEnd, E.WholeEnd))
    End Function
    Public ReadOnly Property Collection As CodeElements Implements CodeElement.Collection, CodeParameter.Collection
        Get
            Return E.Collection
        End Get
    End Property
    Public Property [Name] As String Implements CodeElement.Name, CodeParameter.Name
        Get
            Return E.Name
        End Get
        Set(value As String)
            Throw New NotImplementedException()
        End Set
    End Property
    Public ReadOnly Property FullName As String Implements CodeElement.FullName, CodeParameter.FullName
        Get
            Return E.FullName
        End Get
    End Property
    Public ReadOnly Property ProjectItem As ProjectItem Implements CodeElement.ProjectItem, CodeParameter.ProjectItem
        Get
            Return E.Model.Parent
        End Get
    End Property
    Public ReadOnly Property Kind As vsCMElement Implements CodeElement.Kind, CodeParameter.Kind
        Get
            Return E.Kind
        End Get
    End Property
    Public ReadOnly Property IsCodeType As Boolean Implements CodeElement.IsCodeType, CodeParameter.IsCodeType
        Get
            Return E.Kind = vsCMElement.vsCMElementClass OrElse E.Kind = vsCMElement.vsCMElementModule OrElse E.Kind = vsCMElement.vsCMElementStruct OrElse E.Kind = vsCMElement.vsCMElementInterface
        End Get
    End Property
    Public ReadOnly Property InfoLocation As vsCMInfoLocation Implements CodeElement.InfoLocation, CodeParameter.InfoLocation
        Get
            Return vsCMInfoLocation.vsCMInfoLocationProject
        End Get
    End Property
    Public ReadOnly Property Children As CodeElements Implements CodeElement.Children, CodeParameter.Children
        Get
            Return E.Children
        End Get
    End Property
    Public ReadOnly Property Language As String Implements CodeElement.Language, CodeParameter.Language
        Get
            Return E.Model.Language
        End Get
    End Property
    Public ReadOnly Property StartPoint As TextPoint Implements CodeElement.StartPoint, CodeParameter.StartPoint
        Get
            Return E.PointAt(E.WholeStart)
        End Get
    End Property
    Public ReadOnly Property EndPoint As TextPoint Implements CodeElement.EndPoint, CodeParameter.EndPoint
        Get
            Return E.PointAt(E.WholeEnd)
        End Get
    End Property
    Public ReadOnly Property [Parent] As CodeElement Implements CodeParameter.Parent
        Get
            Return E.Parent
        End Get
    End Property
    Public Property [Type] As CodeTypeRef Implements CodeParameter.Type
        Get
            Return New HostCodeTypeRef(E.TypeName)
        End Get
        Set(value As CodeTypeRef)
            Throw New NotImplementedException()
        End Set
    End Property
    Public ReadOnly Property DTE As DTE Implements CodeElement.DTE, CodeParameter.DTE
        Get
            Throw New NotImplementedException()
        End Get
    End Property
    Public ReadOnly Property ExtenderNames As Object Implements CodeElement.ExtenderNames, CodeParameter.ExtenderNames
        Get
            Throw New NotImplementedException()
        End Get
    End Property
    Public ReadOnly Property Extender(ByVal ExtenderName As String) As Object Implements CodeElement.Extender, CodeParameter.Extender
        Get
            Throw New NotImplementedException()
        End Get
    End Property
    Public ReadOnly Property ExtenderCATID As String Implements CodeElement.ExtenderCATID, CodeParameter.ExtenderCATID
        Get
            Throw New NotImplementedException()
        End Get
    End Property
    Public Function AddAttribute(ByVal [Name] As String, ByVal Value As String, Optional ByVal Position As Object = Nothing) As CodeAttribute Implements CodeParameter.AddAttribute
        Throw New NotImplementedException()
    End Function
    Public ReadOnly Property Attributes As CodeElements Implements CodeParameter.Attributes
        Get
            Throw New NotImplementedException()
        End Get
    End Property
    Public Property DocComment As String Implements CodeParameter.DocComment
        Get
            Throw New NotImplementedException()
        End Get
        Set(value As String)
            Throw New NotImplementedException()
        End Set
    End Property
End Class

' A type as the code names it.
Public Class HostCodeTypeRef
    Implements CodeTypeRef
    Private ReadOnly _text As String

    Public Sub New(text As String)
        _text = text
    End Sub

    Public ReadOnly Property AsString As String Implements CodeTypeRef.AsString
        Get
            Return _text
        End Get
    End Property
    Public ReadOnly Property AsFullName As String Implements CodeTypeRef.AsFullName
        Get
            ' This gives the type's text exactly as written in the source, the same as AsString.
            ' The host's code model instead resolves AsFullName to the fully qualified type name.
            Return _text
        End Get
    End Property
    Public Function CreateArrayType(Optional ByVal Rank As Integer = 1) As CodeTypeRef Implements CodeTypeRef.CreateArrayType
        Throw New NotImplementedException()
    End Function
    Public ReadOnly Property DTE As DTE Implements CodeTypeRef.DTE
        Get
            Throw New NotImplementedException()
        End Get
    End Property
    Public ReadOnly Property [Parent] As Object Implements CodeTypeRef.Parent
        Get
            Throw New NotImplementedException()
        End Get
    End Property
    Public ReadOnly Property TypeKind As vsCMTypeRef Implements CodeTypeRef.TypeKind
        Get
            Throw New NotImplementedException()
        End Get
    End Property
    Public Property CodeType As CodeType Implements CodeTypeRef.CodeType
        Get
            Throw New NotImplementedException()
        End Get
        Set(value As CodeType)
            Throw New NotImplementedException()
        End Set
    End Property
    Public Property ElementType As CodeTypeRef Implements CodeTypeRef.ElementType
        Get
            Throw New NotImplementedException()
        End Get
        Set(value As CodeTypeRef)
            Throw New NotImplementedException()
        End Set
    End Property
    Public Property Rank As Integer Implements CodeTypeRef.Rank
        Get
            Throw New NotImplementedException()
        End Get
        Set(value As Integer)
            Throw New NotImplementedException()
        End Set
    End Property
End Class

' What the code model knows of one element, read from its syntax node. Positions are (line, offset) from 1.
Public Class CodeElementData
    Public Name As String, FullName As String, Kind As vsCMElement, TypeName As String
    Public Model As HostFileCodeModel, Parent As Object, Collection As HostCodeElements, Children As HostCodeElements, Parameters As HostCodeElements
    Public WholeStart As Drawing.Point, WholeEnd As Drawing.Point, HeaderStart As Drawing.Point, BodyStart As Drawing.Point, BodyEnd As Drawing.Point

    Friend Shared Function [Of](element As CodeElement) As CodeElementData
        Dim o As Object = element
        Return CType(o.E, CodeElementData)
    End Function

    Friend Function Holds(line As Integer, offset As Integer) As Boolean
        Return (line > WholeStart.Y OrElse (line = WholeStart.Y AndAlso offset >= WholeStart.X)) AndAlso (line < WholeEnd.Y OrElse (line = WholeEnd.Y AndAlso offset <= WholeEnd.X))
    End Function

    Friend Function PointAt(at As Drawing.Point) As HostEditPoint
        Return Model.Text.Point(at.Y, at.X)
    End Function

    Private Shared Function At(node As Microsoft.CodeAnalysis.SyntaxNode, position As Integer) As Drawing.Point
        Dim p As Microsoft.CodeAnalysis.Text.LinePosition = node.SyntaxTree.GetLineSpan(New Microsoft.CodeAnalysis.Text.TextSpan(position, 0)).StartLinePosition
        Return New Drawing.Point(p.Character + 1, p.Line + 1)
    End Function

    ' The element a node declares: kind, name, type, the statements or braces that open and close its body, its parameters.
    Private Shared Function Describe(node As Microsoft.CodeAnalysis.SyntaxNode, ByRef kind As vsCMElement, ByRef name As String, ByRef typeName As String, ByRef bodyStart As Integer, ByRef bodyEnd As Integer, ByRef parameters As Microsoft.CodeAnalysis.SyntaxNode) As Boolean
        bodyStart = node.Span.End : bodyEnd = node.Span.End : parameters = Nothing : typeName = ""
        Dim vbAs As Func(Of VbSyntax.AsClauseSyntax, String) = Function(c) If(TypeOf c Is VbSyntax.SimpleAsClauseSyntax, CType(c, VbSyntax.SimpleAsClauseSyntax).Type.ToString(), If(c Is Nothing, "Object", c.ToString()))
        Select Case True
            Case TypeOf node Is VbSyntax.NamespaceBlockSyntax
                Dim n As VbSyntax.NamespaceBlockSyntax = CType(node, VbSyntax.NamespaceBlockSyntax)
                kind = vsCMElement.vsCMElementNamespace : name = n.NamespaceStatement.Name.ToString()
                bodyStart = n.NamespaceStatement.Span.End : bodyEnd = n.EndNamespaceStatement.SpanStart
            Case TypeOf node Is VbSyntax.TypeBlockSyntax
                Dim n As VbSyntax.TypeBlockSyntax = CType(node, VbSyntax.TypeBlockSyntax)
                kind = If(TypeOf n Is VbSyntax.ModuleBlockSyntax, vsCMElement.vsCMElementModule, If(TypeOf n Is VbSyntax.StructureBlockSyntax, vsCMElement.vsCMElementStruct, If(TypeOf n Is VbSyntax.InterfaceBlockSyntax, vsCMElement.vsCMElementInterface, vsCMElement.vsCMElementClass)))
                name = n.BlockStatement.Identifier.Text : bodyStart = n.BlockStatement.Span.End : bodyEnd = n.EndBlockStatement.SpanStart
            Case TypeOf node Is VbSyntax.MethodBlockBaseSyntax AndAlso Not TypeOf node Is VbSyntax.AccessorBlockSyntax, TypeOf node Is VbSyntax.MethodBaseSyntax AndAlso TypeOf node.Parent Is VbSyntax.TypeBlockSyntax
                Dim header As VbSyntax.MethodBaseSyntax = If(TypeOf node Is VbSyntax.MethodBlockBaseSyntax, CType(node, VbSyntax.MethodBlockBaseSyntax).BlockStatement, CType(node, VbSyntax.MethodBaseSyntax))
                If TypeOf header Is VbSyntax.PropertyStatementSyntax Then
                    kind = vsCMElement.vsCMElementProperty : name = CType(header, VbSyntax.PropertyStatementSyntax).Identifier.Text : typeName = vbAs(CType(header, VbSyntax.PropertyStatementSyntax).AsClause)
                ElseIf TypeOf header Is VbSyntax.MethodStatementSyntax OrElse TypeOf header Is VbSyntax.SubNewStatementSyntax OrElse TypeOf header Is VbSyntax.OperatorStatementSyntax Then
                    kind = vsCMElement.vsCMElementFunction
                    name = If(TypeOf header Is VbSyntax.MethodStatementSyntax, CType(header, VbSyntax.MethodStatementSyntax).Identifier.Text, If(TypeOf header Is VbSyntax.SubNewStatementSyntax, "New", CType(header, VbSyntax.OperatorStatementSyntax).OperatorToken.Text))
                    If TypeOf header Is VbSyntax.MethodStatementSyntax Then typeName = If(CType(header, VbSyntax.MethodStatementSyntax).AsClause Is Nothing, "", CType(header, VbSyntax.MethodStatementSyntax).AsClause.Type.ToString())
                Else
                    Return False
                End If
                parameters = header.ParameterList
                bodyStart = header.Span.End
                bodyEnd = If(TypeOf node Is VbSyntax.MethodBlockBaseSyntax, CType(node, VbSyntax.MethodBlockBaseSyntax).EndBlockStatement.SpanStart, If(TypeOf node Is VbSyntax.PropertyBlockSyntax, CType(node, VbSyntax.PropertyBlockSyntax).EndPropertyStatement.SpanStart, node.Span.End))
            Case TypeOf node Is VbSyntax.ParameterSyntax
                Dim n As VbSyntax.ParameterSyntax = CType(node, VbSyntax.ParameterSyntax)
                kind = vsCMElement.vsCMElementParameter : name = n.Identifier.Identifier.Text : typeName = vbAs(n.AsClause)
            Case TypeOf node Is CsSyntax.NamespaceDeclarationSyntax
                Dim n As CsSyntax.NamespaceDeclarationSyntax = CType(node, CsSyntax.NamespaceDeclarationSyntax)
                kind = vsCMElement.vsCMElementNamespace : name = n.Name.ToString() : bodyStart = n.OpenBraceToken.Span.End : bodyEnd = n.CloseBraceToken.SpanStart
            Case TypeOf node Is CsSyntax.TypeDeclarationSyntax
                Dim n As CsSyntax.TypeDeclarationSyntax = CType(node, CsSyntax.TypeDeclarationSyntax)
                kind = If(TypeOf n Is CsSyntax.StructDeclarationSyntax, vsCMElement.vsCMElementStruct, If(TypeOf n Is CsSyntax.InterfaceDeclarationSyntax, vsCMElement.vsCMElementInterface, vsCMElement.vsCMElementClass))
                name = n.Identifier.Text : bodyStart = n.OpenBraceToken.Span.End : bodyEnd = n.CloseBraceToken.SpanStart
            Case TypeOf node Is CsSyntax.MethodDeclarationSyntax, TypeOf node Is CsSyntax.ConstructorDeclarationSyntax
                Dim n As CsSyntax.BaseMethodDeclarationSyntax = CType(node, CsSyntax.BaseMethodDeclarationSyntax)
                kind = vsCMElement.vsCMElementFunction
                If TypeOf n Is CsSyntax.MethodDeclarationSyntax Then
                    name = CType(n, CsSyntax.MethodDeclarationSyntax).Identifier.Text : typeName = CType(n, CsSyntax.MethodDeclarationSyntax).ReturnType.ToString()
                Else
                    name = CType(n, CsSyntax.ConstructorDeclarationSyntax).Identifier.Text
                End If
                parameters = n.ParameterList
                If n.Body IsNot Nothing Then bodyStart = n.Body.OpenBraceToken.Span.End : bodyEnd = n.Body.CloseBraceToken.SpanStart
            Case TypeOf node Is CsSyntax.PropertyDeclarationSyntax
                Dim n As CsSyntax.PropertyDeclarationSyntax = CType(node, CsSyntax.PropertyDeclarationSyntax)
                kind = vsCMElement.vsCMElementProperty : name = n.Identifier.Text : typeName = n.Type.ToString()
                If n.AccessorList IsNot Nothing Then bodyStart = n.AccessorList.OpenBraceToken.Span.End : bodyEnd = n.AccessorList.CloseBraceToken.SpanStart
            Case TypeOf node Is CsSyntax.ParameterSyntax
                Dim n As CsSyntax.ParameterSyntax = CType(node, CsSyntax.ParameterSyntax)
                kind = vsCMElement.vsCMElementParameter : name = n.Identifier.Text : typeName = If(n.Type Is Nothing, "", n.Type.ToString())
            Case Else
                ' A node that reaches here produces no element. Fields, enums, delegates and
                ' events therefore never appear in this model or in any element's Children, and
                ' the same goes for VB Declare and Event statements, which fail at the Else above.
                ' The host's code model lists fields, enums, delegates and events as elements of
                ' their own kinds.
                Return False
        End Select
        Return True
    End Function

    ' Adds the elements declared directly under the node (looking through nodes that declare none) to the list.
    Friend Shared Sub Collect(model As HostFileCodeModel, node As Microsoft.CodeAnalysis.SyntaxNode, into As HostCodeElements, parent As Object, prefix As String)
        For Each child As Microsoft.CodeAnalysis.SyntaxNode In node.ChildNodes()
            Dim kind As vsCMElement, name As String = Nothing, typeName As String = Nothing, bodyStart As Integer, bodyEnd As Integer, parameters As Microsoft.CodeAnalysis.SyntaxNode = Nothing
            If Not Describe(child, kind, name, typeName, bodyStart, bodyEnd, parameters) Then
                If TypeOf child Is VbSyntax.StatementSyntax OrElse TypeOf child Is CsSyntax.MemberDeclarationSyntax OrElse TypeOf child Is CsSyntax.StatementSyntax Then Continue For
                Collect(model, child, into, parent, prefix)
                Continue For
            End If
            Dim header As Microsoft.CodeAnalysis.SyntaxToken = child.DescendantTokens().FirstOrDefault(Function(t) Not t.Parent.AncestorsAndSelf().Any(Function(a) TypeOf a Is VbSyntax.AttributeListSyntax OrElse TypeOf a Is CsSyntax.AttributeListSyntax))
            Dim data As New CodeElementData With {.Name = name, .FullName = prefix & name, .Kind = kind, .TypeName = typeName, .Model = model, .Parent = parent, .Collection = into,
                .WholeStart = At(child, child.SpanStart), .WholeEnd = At(child, child.Span.End), .HeaderStart = At(child, If(header.RawKind = 0, child.SpanStart, header.SpanStart)), .BodyStart = At(child, bodyStart), .BodyEnd = At(child, bodyEnd)}
            ' The body starts on the line after its header when the header ends its line.
            If data.BodyStart.X > model.Text.Lines(data.BodyStart.Y - 1).Length AndAlso data.BodyStart.Y < model.Text.Lines.Count Then data.BodyStart = New Drawing.Point(1, data.BodyStart.Y + 1)
            Dim element As CodeElement
            Select Case kind
                Case vsCMElement.vsCMElementNamespace : element = New HostCodeNamespace(data)
                Case vsCMElement.vsCMElementClass, vsCMElement.vsCMElementModule : element = New HostCodeClass(data)
                Case vsCMElement.vsCMElementStruct : element = New HostCodeStruct(data)
                Case vsCMElement.vsCMElementInterface : element = New HostCodeInterface(data)
                Case vsCMElement.vsCMElementFunction : element = New HostCodeFunction(data)
                Case vsCMElement.vsCMElementProperty : element = New HostCodeProperty(data)
                Case Else : element = New HostCodeParameter(data)
            End Select
            data.Children = New HostCodeElements(element)
            data.Parameters = New HostCodeElements(element)
            If parameters IsNot Nothing Then Collect(model, parameters, data.Parameters, element, data.FullName & ".")
            If kind <> vsCMElement.vsCMElementFunction AndAlso kind <> vsCMElement.vsCMElementProperty AndAlso kind <> vsCMElement.vsCMElementParameter Then Collect(model, child, data.Children, element, data.FullName & ".")
            into.List.Add(element)
        Next
    End Sub
End Class

' The editor's smart format: each line starting a statement, declaration or brace is indented four spaces per block
' that holds it in the file's syntax tree; lines inside a statement that goes on over several lines keep their text.
Public Module SmartFormatter
    Friend Sub Indent(text As HostTextDocument, fromLine As Integer, toLine As Integer)
        Dim tree As Microsoft.CodeAnalysis.SyntaxTree = text.Parse()
        Dim source As Microsoft.CodeAnalysis.Text.SourceText = tree.GetText()
        For line As Integer = fromLine To toLine
            Dim content As String = text.Lines(line - 1).TrimStart()
            If content.Length = 0 Then
                text.Lines(line - 1) = ""
                Continue For
            End If
            Dim position As Integer = source.Lines(line - 1).Start + text.Lines(line - 1).Length - content.Length
            Dim token As Microsoft.CodeAnalysis.SyntaxToken = tree.GetRoot().FindToken(position)
            If token.SpanStart < position Then Continue For
            If token.SpanStart > position AndAlso Not token.LeadingTrivia.Any(Function(t) t.SpanStart = position) Then Continue For
            Dim depth As Integer = If(TypeOf token.Parent Is Microsoft.CodeAnalysis.VisualBasic.VisualBasicSyntaxNode, VbDepth(token), CsDepth(token))
            ' Indents are always four spaces per level, written as spaces. The editor's own smart
            ' format follows the indent size and the tabs-or-spaces setting in the language's
            ' options.
            If depth >= 0 Then text.Lines(line - 1) = New String(" "c, 4 * depth) & content
        Next
    End Sub

    ' Blocks that hold the token in their body; -1 when the token does not start a statement.
    Private Function VbDepth(token As Microsoft.CodeAnalysis.SyntaxToken) As Integer
        If Not token.Parent.AncestorsAndSelf().Any(Function(a) TypeOf a Is VbSyntax.StatementSyntax AndAlso a.SpanStart = token.SpanStart) Then Return -1
        Dim depth As Integer = 0
        Dim inner As Microsoft.CodeAnalysis.SyntaxNode = token.Parent
        For Each block As Microsoft.CodeAnalysis.SyntaxNode In token.Parent.Ancestors()
            Dim child As Microsoft.CodeAnalysis.SyntaxNode = inner
            inner = block
            If TypeOf block Is VbSyntax.CompilationUnitSyntax OrElse Not TypeOf block.ChildNodes().First() Is VbSyntax.StatementSyntax OrElse child Is block.ChildNodes().First() Then Continue For
            If TypeOf child Is VbSyntax.EndBlockStatementSyntax Then Continue For
            If TypeOf child Is VbSyntax.StatementSyntax OrElse TypeOf child Is VbSyntax.CaseBlockSyntax Then depth += 1
        Next
        Return depth
    End Function

    Private Function CsDepth(token As Microsoft.CodeAnalysis.SyntaxToken) As Integer
        If Not token.Parent.AncestorsAndSelf().Any(Function(a) (TypeOf a Is CsSyntax.StatementSyntax OrElse TypeOf a Is CsSyntax.MemberDeclarationSyntax OrElse TypeOf a Is CsSyntax.SwitchLabelSyntax OrElse TypeOf a Is CsSyntax.AccessorDeclarationSyntax) AndAlso a.SpanStart = token.SpanStart) AndAlso token.Text <> "{" AndAlso token.Text <> "}" Then Return -1
        Dim depth As Integer = 0
        For Each block As Microsoft.CodeAnalysis.SyntaxNode In token.Parent.AncestorsAndSelf()
            Dim open As Microsoft.CodeAnalysis.SyntaxToken = block.ChildTokens().FirstOrDefault(Function(t) t.Text = "{")
            Dim close As Microsoft.CodeAnalysis.SyntaxToken = block.ChildTokens().FirstOrDefault(Function(t) t.Text = "}")
            If open.RawKind <> 0 AndAlso token.SpanStart > open.SpanStart AndAlso token <> close Then depth += 1
            If TypeOf block Is CsSyntax.SwitchSectionSyntax AndAlso Not token.Parent.AncestorsAndSelf().Any(Function(a) TypeOf a Is CsSyntax.SwitchLabelSyntax) Then depth += 1
        Next
        Return depth
    End Function
End Module
