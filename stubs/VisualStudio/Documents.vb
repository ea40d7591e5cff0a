' Stand-in of the add-in's host, written from the add-in's calls (inventory host-api.md), not from the host's code.

' A collection of named values: an options page of the host, or a project's properties. Item refuses a name it does
' not hold, as the host does.
Public Class HostProperties
    Implements Properties
    Private ReadOnly _parent As Object
    Private ReadOnly _list As New List(Of HostProperty)

    Public Sub New(parent As Object, values As IEnumerable(Of KeyValuePair(Of String, Object)))
        _parent = parent
        For Each pair As KeyValuePair(Of String, Object) In values
            _list.Add(New HostProperty(Me, pair.Key, pair.Value))
        Next
    End Sub

    Public Function Item(ByVal index As Object) As [Property] Implements Properties.Item
        Dim found As HostProperty = If(TypeOf index Is String, _list.Find(Function(p) String.Equals(p.Name, CStr(index), StringComparison.OrdinalIgnoreCase)), If(CInt(index) >= 1 AndAlso CInt(index) <= _list.Count, _list(CInt(index) - 1), Nothing))
        If found Is Nothing Then Throw New ArgumentException("Value does not fall within the expected range.")
        Return found
    End Function
    Public Function GetEnumerator() As IEnumerator Implements Properties.GetEnumerator, System.Collections.IEnumerable.GetEnumerator
        Return _list.GetEnumerator()
    End Function
    Public ReadOnly Property [Parent] As Object Implements Properties.Parent
        Get
            Return _parent
        End Get
    End Property
    Public ReadOnly Property Count As Integer Implements Properties.Count
        Get
            Return _list.Count
        End Get
    End Property
    Public ReadOnly Property Application As Object Implements Properties.Application
        Get
            Throw New NotImplementedException()
        End Get
    End Property
    Public ReadOnly Property DTE As DTE Implements Properties.DTE
        Get
            Throw New NotImplementedException()
        End Get
    End Property
End Class

Public Class HostProperty
    Implements [Property]
    Private ReadOnly _collection As HostProperties
    Private ReadOnly _name As String
    Private _value As Object

    Public Sub New(collection As HostProperties, name As String, value As Object)
        _collection = collection : _name = name : _value = value
    End Sub

    Public Property Value As Object Implements [Property].Value
        Get
            Return _value
        End Get
        Set(value As Object)
            _value = value
        End Set
    End Property
    Public ReadOnly Property [Parent] As Properties Implements [Property].Parent
        Get
            Return _collection
        End Get
    End Property
    Public ReadOnly Property [Name] As String Implements [Property].Name
        Get
            Return _name
        End Get
    End Property
    Public ReadOnly Property Collection As Properties Implements [Property].Collection
        Get
            Return _collection
        End Get
    End Property
    Public Sub let_Value(ByVal lppvReturn As Object) Implements [Property].let_Value
        Throw New NotImplementedException()
    End Sub
    Public Property IndexedValue(ByVal Index1 As Object, Optional ByVal Index2 As Object = Nothing, Optional ByVal Index3 As Object = Nothing, Optional ByVal Index4 As Object = Nothing) As Object Implements [Property].IndexedValue
        Get
            Throw New NotImplementedException()
        End Get
        Set(value As Object)
            Throw New NotImplementedException()
        End Set
    End Property
    Public ReadOnly Property NumIndices As Short Implements [Property].NumIndices
        Get
            Throw New NotImplementedException()
        End Get
    End Property
    Public ReadOnly Property Application As Object Implements [Property].Application
        Get
            Throw New NotImplementedException()
        End Get
    End Property
    Public Property [Object] As Object Implements [Property].Object
        Get
            Throw New NotImplementedException()
        End Get
        Set(value As Object)
            Throw New NotImplementedException()
        End Set
    End Property
    Public ReadOnly Property DTE As DTE Implements [Property].DTE
        Get
            Throw New NotImplementedException()
        End Get
    End Property
End Class

' The status bar's text, shown by the host's window.
Public Class HostStatusBar
    Implements EnvDTE.StatusBar
    Private _text As String = ""
    Public Event TextChanged As EventHandler

    Public Property [Text] As String Implements EnvDTE.StatusBar.Text
        Get
            Return _text
        End Get
        Set(value As String)
            _text = value
            RaiseEvent TextChanged(Me, EventArgs.Empty)
        End Set
    End Property
    ''' <summary>
    ''' Clear throws here, while the host's status bar clears its text.
    ''' </summary>
    Public Sub Clear() Implements EnvDTE.StatusBar.Clear
        Throw New NotImplementedException()
    End Sub
    Public Sub Animate(ByVal [On] As Boolean, ByVal AnimationType As Object) Implements EnvDTE.StatusBar.Animate
        Throw New NotImplementedException()
    End Sub
    Public Sub Progress(ByVal InProgress As Boolean, Optional ByVal Label As String = "", Optional ByVal AmountCompleted As Integer = 0, Optional ByVal Total As Integer = 0) Implements EnvDTE.StatusBar.Progress
        Throw New NotImplementedException()
    End Sub
    Public Sub SetXYWidthHeight(ByVal X As Integer, ByVal Y As Integer, ByVal Width As Integer, ByVal Height As Integer) Implements EnvDTE.StatusBar.SetXYWidthHeight
        Throw New NotImplementedException()
    End Sub
    Public Sub SetLineColumnCharacter(ByVal Line As Integer, ByVal Column As Integer, ByVal Character As Integer) Implements EnvDTE.StatusBar.SetLineColumnCharacter
        Throw New NotImplementedException()
    End Sub
    Public Sub Highlight(ByVal Highlight As Boolean) Implements EnvDTE.StatusBar.Highlight
        Throw New NotImplementedException()
    End Sub
    Public Function ShowTextUpdates(ByVal TextUpdates As Boolean) As Boolean Implements EnvDTE.StatusBar.ShowTextUpdates
        Throw New NotImplementedException()
    End Function
    Public ReadOnly Property DTE As DTE Implements EnvDTE.StatusBar.DTE
        Get
            Throw New NotImplementedException()
        End Get
    End Property
    Public ReadOnly Property [Parent] As DTE Implements EnvDTE.StatusBar.Parent
        Get
            Throw New NotImplementedException()
        End Get
    End Property
End Class

' The host has no source-control provider: no file is under source control or checked out.
Public Class HostSourceControl
    Implements SourceControl
    Public Function IsItemUnderSCC(ByVal ItemName As String) As Boolean Implements SourceControl.IsItemUnderSCC
        Return False
    End Function
    Public Function IsItemCheckedOut(ByVal ItemName As String) As Boolean Implements SourceControl.IsItemCheckedOut
        Return False
    End Function
    Public Function CheckOutItem(ByVal ItemName As String) As Boolean Implements SourceControl.CheckOutItem
        Throw New NotImplementedException()
    End Function
    Public Function CheckOutItems(ByRef ItemNames As Object()) As Boolean Implements SourceControl.CheckOutItems
        Throw New NotImplementedException()
    End Function
    Public Sub ExcludeItem(ByVal ProjectFile As String, ByVal ItemName As String) Implements SourceControl.ExcludeItem
        Throw New NotImplementedException()
    End Sub
    Public Sub ExcludeItems(ByVal ProjectFile As String, ByRef ItemNames As Object()) Implements SourceControl.ExcludeItems
        Throw New NotImplementedException()
    End Sub
    Public ReadOnly Property DTE As DTE Implements SourceControl.DTE
        Get
            Throw New NotImplementedException()
        End Get
    End Property
    Public ReadOnly Property [Parent] As DTE Implements SourceControl.Parent
        Get
            Throw New NotImplementedException()
        End Get
    End Property
End Class

' The event source of the solution; the host's solution is opened before the add-in and never changes.
Public Class SolutionEventsSource
    Implements SolutionEvents
    ''' <summary>
    ''' None of these events is ever raised here, while the host raises them as a solution or its
    ''' projects open, close, are added, removed or renamed.
    ''' </summary>
    Public Event Opened As _dispSolutionEvents_OpenedEventHandler Implements _dispSolutionEvents_Event.Opened
    Public Event BeforeClosing As _dispSolutionEvents_BeforeClosingEventHandler Implements _dispSolutionEvents_Event.BeforeClosing
    Public Event AfterClosing As _dispSolutionEvents_AfterClosingEventHandler Implements _dispSolutionEvents_Event.AfterClosing
    Public Event QueryCloseSolution As _dispSolutionEvents_QueryCloseSolutionEventHandler Implements _dispSolutionEvents_Event.QueryCloseSolution
    Public Event Renamed As _dispSolutionEvents_RenamedEventHandler Implements _dispSolutionEvents_Event.Renamed
    Public Event ProjectAdded As _dispSolutionEvents_ProjectAddedEventHandler Implements _dispSolutionEvents_Event.ProjectAdded
    Public Event ProjectRemoved As _dispSolutionEvents_ProjectRemovedEventHandler Implements _dispSolutionEvents_Event.ProjectRemoved
    Public Event ProjectRenamed As _dispSolutionEvents_ProjectRenamedEventHandler Implements _dispSolutionEvents_Event.ProjectRenamed
End Class

' The windows of the open documents, found by caption or position.
Public Class HostWindows
    Implements EnvDTE.Windows
    Private ReadOnly _documents As HostDocuments

    Public Sub New(documents As HostDocuments)
        _documents = documents
    End Sub

    ''' <summary>
    ''' Only document windows are listed here, one per open document in document order. The host's
    ''' Windows collection also holds tool windows, so a tool window's caption, or an index past the
    ''' open documents, throws here where the host would find a window.
    ''' </summary>
    Public Function Item(ByVal index As Object) As Window Implements EnvDTE.Windows.Item
        Dim list As List(Of Window) = _documents.List.Select(Function(d) d.ActiveWindow).ToList()
        Dim found As Window = If(TypeOf index Is String, list.Find(Function(w) String.Equals(w.Caption, CStr(index), StringComparison.OrdinalIgnoreCase)), If(CInt(index) >= 1 AndAlso CInt(index) <= list.Count, list(CInt(index) - 1), Nothing))
        If found Is Nothing Then Throw New ArgumentException("Value does not fall within the expected range.")
        Return found
    End Function
    Public Function GetEnumerator() As IEnumerator Implements EnvDTE.Windows.GetEnumerator, System.Collections.IEnumerable.GetEnumerator
        Return _documents.List.Select(Function(d) d.ActiveWindow).ToList().GetEnumerator()
    End Function
    ''' <summary>
    ''' Counts open documents only, so it can be smaller than the host's count, which includes tool
    ''' windows.
    ''' </summary>
    Public ReadOnly Property Count As Integer Implements EnvDTE.Windows.Count
        Get
            Return _documents.List.Count
        End Get
    End Property
    Public Function CreateToolWindow(ByVal AddInInst As AddIn, ByVal ProgID As String, ByVal Caption As String, ByVal GuidPosition As String, ByRef DocObj As Object) As Window Implements EnvDTE.Windows.CreateToolWindow
        Throw New NotImplementedException()
    End Function
    Public Function CreateLinkedWindowFrame(ByVal Window1 As Window, ByVal Window2 As Window, ByVal Link As vsLinkedWindowType) As Window Implements EnvDTE.Windows.CreateLinkedWindowFrame
        Throw New NotImplementedException()
    End Function
    Public ReadOnly Property DTE As DTE Implements EnvDTE.Windows.DTE
        Get
            Throw New NotImplementedException()
        End Get
    End Property
    Public ReadOnly Property [Parent] As DTE Implements EnvDTE.Windows.Parent
        Get
            Throw New NotImplementedException()
        End Get
    End Property
End Class

' A document's code window: opened hidden, shown by Activate or Visible.
Public Class HostWindow
    Implements Window
    Private ReadOnly _document As HostDocument
    Private _visible As Boolean

    Public Sub New(document As HostDocument)
        _document = document
    End Sub

    Public Sub Activate() Implements Window.Activate
        _visible = True
        _document.Activate()
    End Sub
    Public Sub Close(Optional ByVal SaveChanges As vsSaveChanges = vsSaveChanges.vsSaveChangesNo) Implements Window.Close
        ' Prompt is turned into No here, so the window closes without asking and discards unsaved
        ' edits. The host asks the user when there are unsaved changes.
        _document.Close(If(SaveChanges = vsSaveChanges.vsSaveChangesPrompt, vsSaveChanges.vsSaveChangesNo, SaveChanges))
    End Sub
    Public Property Visible As Boolean Implements Window.Visible
        Get
            Return _visible
        End Get
        Set(value As Boolean)
            _visible = value
        End Set
    End Property
    Public ReadOnly Property [Object] As Object Implements Window.Object
        Get
            Return _document.Object()
        End Get
    End Property
    Public ReadOnly Property ProjectItem As ProjectItem Implements Window.ProjectItem
        Get
            Return _document.ProjectItem
        End Get
    End Property
    Public ReadOnly Property Document As Document Implements Window.Document
        Get
            Return _document
        End Get
    End Property
    Public ReadOnly Property Selection As Object Implements Window.Selection
        Get
            Return _document.Selection
        End Get
    End Property
    Public Property Caption As String Implements Window.Caption
        Get
            Return _document.Name
        End Get
        Set(value As String)
            Throw New NotImplementedException()
        End Set
    End Property
    Public Sub SetFocus() Implements Window.SetFocus
        Throw New NotImplementedException()
    End Sub
    Public Sub SetKind(ByVal eKind As vsWindowType) Implements Window.SetKind
        Throw New NotImplementedException()
    End Sub
    Public Sub Detach() Implements Window.Detach
        Throw New NotImplementedException()
    End Sub
    Public Sub Attach(ByVal lWindowHandle As IntPtr) Implements Window.Attach
        Throw New NotImplementedException()
    End Sub
    Public Sub SetSelectionContainer(ByRef Objects As Object()) Implements Window.SetSelectionContainer
        Throw New NotImplementedException()
    End Sub
    Public Sub SetTabPicture(ByVal Picture As Object) Implements Window.SetTabPicture
        Throw New NotImplementedException()
    End Sub
    Public ReadOnly Property Collection As EnvDTE.Windows Implements Window.Collection
        Get
            Throw New NotImplementedException()
        End Get
    End Property
    Public Property Left As Integer Implements Window.Left
        Get
            Throw New NotImplementedException()
        End Get
        Set(value As Integer)
            Throw New NotImplementedException()
        End Set
    End Property
    Public Property Top As Integer Implements Window.Top
        Get
            Throw New NotImplementedException()
        End Get
        Set(value As Integer)
            Throw New NotImplementedException()
        End Set
    End Property
    Public Property Width As Integer Implements Window.Width
        Get
            Throw New NotImplementedException()
        End Get
        Set(value As Integer)
            Throw New NotImplementedException()
        End Set
    End Property
    Public Property Height As Integer Implements Window.Height
        Get
            Throw New NotImplementedException()
        End Get
        Set(value As Integer)
            Throw New NotImplementedException()
        End Set
    End Property
    Public Property WindowState As EnvDTE.vsWindowState Implements Window.WindowState
        Get
            Throw New NotImplementedException()
        End Get
        Set(value As EnvDTE.vsWindowState)
            Throw New NotImplementedException()
        End Set
    End Property
    Public ReadOnly Property [Type] As vsWindowType Implements Window.Type
        Get
            Throw New NotImplementedException()
        End Get
    End Property
    Public ReadOnly Property LinkedWindows As LinkedWindows Implements Window.LinkedWindows
        Get
            Throw New NotImplementedException()
        End Get
    End Property
    Public ReadOnly Property LinkedWindowFrame As Window Implements Window.LinkedWindowFrame
        Get
            Throw New NotImplementedException()
        End Get
    End Property
    Public ReadOnly Property HWnd As IntPtr Implements Window.HWnd
        Get
            Throw New NotImplementedException()
        End Get
    End Property
    Public ReadOnly Property Kind As String Implements Window.Kind
        Get
            Throw New NotImplementedException()
        End Get
    End Property
    Public ReadOnly Property ObjectKind As String Implements Window.ObjectKind
        Get
            Throw New NotImplementedException()
        End Get
    End Property
    Public ReadOnly Property DocumentData(Optional ByVal bstrWhichData As String = "") As Object Implements Window.DocumentData
        Get
            Throw New NotImplementedException()
        End Get
    End Property
    Public ReadOnly Property Project As Project Implements Window.Project
        Get
            Throw New NotImplementedException()
        End Get
    End Property
    Public ReadOnly Property DTE As DTE Implements Window.DTE
        Get
            Throw New NotImplementedException()
        End Get
    End Property
    Public Property Linkable As Boolean Implements Window.Linkable
        Get
            Throw New NotImplementedException()
        End Get
        Set(value As Boolean)
            Throw New NotImplementedException()
        End Set
    End Property
    Public Property IsFloating As Boolean Implements Window.IsFloating
        Get
            Throw New NotImplementedException()
        End Get
        Set(value As Boolean)
            Throw New NotImplementedException()
        End Set
    End Property
    Public Property AutoHides As Boolean Implements Window.AutoHides
        Get
            Throw New NotImplementedException()
        End Get
        Set(value As Boolean)
            Throw New NotImplementedException()
        End Set
    End Property
    Public ReadOnly Property ContextAttributes As ContextAttributes Implements Window.ContextAttributes
        Get
            Throw New NotImplementedException()
        End Get
    End Property
End Class

' The open documents; the last one activated is the active document.
Public Class HostDocuments
    Implements Documents
    Friend ReadOnly List As New List(Of HostDocument)
    Friend Active As HostDocument

    ' The item's open document, opening the file when it is not open.
    Friend Function Open(item As ProjectItem) As HostDocument
        Dim document As HostDocument = List.Find(Function(d) d.ProjectItem Is item)
        If document Is Nothing Then
            document = New HostDocument(Me, item)
            List.Add(document)
        End If
        Return document
    End Function
    Friend Sub Remove(document As HostDocument)
        List.Remove(document)
        If Active Is document Then Active = List.LastOrDefault()
    End Sub

    Public Function GetEnumerator() As IEnumerator Implements Documents.GetEnumerator, System.Collections.IEnumerable.GetEnumerator
        Return List.GetEnumerator()
    End Function
    Public Function Item(ByVal index As Object) As Document Implements Documents.Item
        Dim found As HostDocument = If(TypeOf index Is String, List.Find(Function(d) String.Equals(d.Name, CStr(index), StringComparison.OrdinalIgnoreCase) OrElse String.Equals(d.FullName, CStr(index), StringComparison.OrdinalIgnoreCase)), If(CInt(index) >= 1 AndAlso CInt(index) <= List.Count, List(CInt(index) - 1), Nothing))
        If found Is Nothing Then Throw New ArgumentException("Value does not fall within the expected range.")
        Return found
    End Function
    Public ReadOnly Property Count As Integer Implements Documents.Count
        Get
            Return List.Count
        End Get
    End Property
    Public Function Add(ByVal Kind As String) As Document Implements Documents.Add
        Throw New NotImplementedException()
    End Function
    Public Sub CloseAll(Optional ByVal Save As vsSaveChanges = vsSaveChanges.vsSaveChangesPrompt) Implements Documents.CloseAll
        Throw New NotImplementedException()
    End Sub
    Public Sub SaveAll() Implements Documents.SaveAll
        Throw New NotImplementedException()
    End Sub
    ''' <summary>
    ''' Opening by path throws here, while the host opens the file. Documents reach the list only
    ''' through the Friend Open that takes a project item.
    ''' </summary>
    Public Function [Open](ByVal PathName As String, Optional ByVal Kind As String = "Auto", Optional ByVal [ReadOnly] As Boolean = False) As Document Implements Documents.Open
        Throw New NotImplementedException()
    End Function
    Public ReadOnly Property DTE As DTE Implements Documents.DTE
        Get
            Throw New NotImplementedException()
        End Get
    End Property
    Public ReadOnly Property [Parent] As DTE Implements Documents.Parent
        Get
            Throw New NotImplementedException()
        End Get
    End Property
End Class

' A source file open in the editor: its text, selection and window.
Public Class HostDocument
    Implements Document
    Private ReadOnly _documents As HostDocuments
    Private ReadOnly _item As ProjectItem
    Private ReadOnly _path As String
    Private ReadOnly _window As HostWindow
    Friend ReadOnly Text As HostTextDocument

    Public Sub New(documents As HostDocuments, item As ProjectItem)
        _documents = documents : _item = item : _path = item.FileNames(1)
        _window = New HostWindow(Me)
        Text = New HostTextDocument(Me, _path, File.ReadAllText(_path))
    End Sub

    Public Sub Activate() Implements Document.Activate
        _documents.Active = Me
    End Sub
    Public Sub Close(Optional ByVal Save As vsSaveChanges = vsSaveChanges.vsSaveChangesPrompt) Implements Document.Close
        ' With the default Prompt, the document closes without asking and without saving. The host
        ' asks the user first when there are unsaved changes.
        If Save = vsSaveChanges.vsSaveChangesYes Then Me.Save()
        _documents.Remove(Me)
    End Sub
    ''' <summary>
    ''' Reports vsSaveSucceeded after any write that does not throw, while the host can also report
    ''' a cancelled save.
    ''' </summary>
    Public Function Save(Optional ByVal FileName As String = "") As vsSaveStatus Implements Document.Save
        File.WriteAllText(If(String.IsNullOrEmpty(FileName), _path, FileName), Text.AllText)
        Return vsSaveStatus.vsSaveSucceeded
    End Function
    ''' <summary>
    ''' ModelKind is ignored, and the text document comes back for any kind, while the host uses the
    ''' kind to choose which object to return.
    ''' </summary>
    Public Function [Object](Optional ByVal ModelKind As String = "") As Object Implements Document.Object
        Return Text
    End Function
    Public ReadOnly Property ActiveWindow As Window Implements Document.ActiveWindow
        Get
            Return _window
        End Get
    End Property
    Public ReadOnly Property FullName As String Implements Document.FullName
        Get
            Return _path
        End Get
    End Property
    Public ReadOnly Property [Name] As String Implements Document.Name
        Get
            Return IO.Path.GetFileName(_path)
        End Get
    End Property
    Public ReadOnly Property Path As String Implements Document.Path
        Get
            Return IO.Path.GetDirectoryName(_path) & IO.Path.DirectorySeparatorChar
        End Get
    End Property
    Public Property [ReadOnly] As Boolean Implements Document.ReadOnly
        Get
            Return (File.GetAttributes(_path) And FileAttributes.ReadOnly) <> 0
        End Get
        Set(value As Boolean)
            Throw New NotImplementedException()
        End Set
    End Property
    Public Property Saved As Boolean Implements Document.Saved
        Get
            ' Computed here by comparing the file on disk with the buffer, while the host keeps a
            ' flag that edits set and saving clears. Text edited back to match the file therefore
            ' reads as saved here, and the setter throws where the host lets the caller set the
            ' flag.
            Return File.Exists(_path) AndAlso File.ReadAllText(_path) = Text.AllText
        End Get
        Set(value As Boolean)
            Throw New NotImplementedException()
        End Set
    End Property
    Public ReadOnly Property ProjectItem As ProjectItem Implements Document.ProjectItem
        Get
            Return _item
        End Get
    End Property
    Public ReadOnly Property Selection As Object Implements Document.Selection
        Get
            Return Text.Selection
        End Get
    End Property
    Public Function NewWindow() As Window Implements Document.NewWindow
        Throw New NotImplementedException()
    End Function
    Public Function Redo() As Boolean Implements Document.Redo
        Throw New NotImplementedException()
    End Function
    Public Function Undo() As Boolean Implements Document.Undo
        Throw New NotImplementedException()
    End Function
    Public Sub PrintOut() Implements Document.PrintOut
        Throw New NotImplementedException()
    End Sub
    Public Sub ClearBookmarks() Implements Document.ClearBookmarks
        Throw New NotImplementedException()
    End Sub
    Public Function MarkText(ByVal Pattern As String, Optional ByVal Flags As Integer = 0) As Boolean Implements Document.MarkText
        Throw New NotImplementedException()
    End Function
    Public Function ReplaceText(ByVal FindText As String, ByVal ReplaceWith As String, Optional ByVal Flags As Integer = 0) As Boolean Implements Document.ReplaceText
        Throw New NotImplementedException()
    End Function
    Public ReadOnly Property DTE As DTE Implements Document.DTE
        Get
            Throw New NotImplementedException()
        End Get
    End Property
    Public ReadOnly Property Kind As String Implements Document.Kind
        Get
            Throw New NotImplementedException()
        End Get
    End Property
    Public ReadOnly Property Collection As Documents Implements Document.Collection
        Get
            Throw New NotImplementedException()
        End Get
    End Property
    Public ReadOnly Property Windows As EnvDTE.Windows Implements Document.Windows
        Get
            Throw New NotImplementedException()
        End Get
    End Property
    Public ReadOnly Property Extender(ByVal ExtenderName As String) As Object Implements Document.Extender
        Get
            Throw New NotImplementedException()
        End Get
    End Property
    Public ReadOnly Property ExtenderNames As Object Implements Document.ExtenderNames
        Get
            Throw New NotImplementedException()
        End Get
    End Property
    Public ReadOnly Property ExtenderCATID As String Implements Document.ExtenderCATID
        Get
            Throw New NotImplementedException()
        End Get
    End Property
    Public ReadOnly Property IndentSize As Integer Implements Document.IndentSize
        Get
            Throw New NotImplementedException()
        End Get
    End Property
    Public Property Language As String Implements Document.Language
        Get
            Throw New NotImplementedException()
        End Get
        Set(value As String)
            Throw New NotImplementedException()
        End Set
    End Property
    Public ReadOnly Property TabSize As Integer Implements Document.TabSize
        Get
            Throw New NotImplementedException()
        End Get
    End Property
    Public ReadOnly Property [Type] As String Implements Document.Type
        Get
            Throw New NotImplementedException()
        End Get
    End Property
End Class

' The text of a document as lines, with the line break the file uses; points are (line, offset), both from 1.
Public Class HostTextDocument
    Implements TextDocument
    Private ReadOnly _document As HostDocument
    Friend ReadOnly Lines As New List(Of String)
    Private ReadOnly _newLine As String
    Private ReadOnly _selection As HostTextSelection
    Private ReadOnly _fileName As String

    ' The text of an open document, or of a file the code model reads (document Nothing).
    Public Sub New(document As HostDocument, fileName As String, text As String)
        _document = document : _fileName = fileName
        ' One line break serves the whole text, so a file that mixes breaks comes back with a
        ' single kind throughout when AllText joins the lines. The host's editor keeps each line's
        ' own break.
        _newLine = If(text.Contains(vbCrLf), vbCrLf, vbLf)
        Lines.AddRange(Regex.Split(text, "\r\n|\n|\r"))
        _selection = New HostTextSelection(Me)
    End Sub

    Friend ReadOnly Property AllText As String
        Get
            Return String.Join(_newLine, Lines)
        End Get
    End Property
    Friend ReadOnly Property LanguageName As String
        Get
            Return If(_fileName.EndsWith(".cs", StringComparison.OrdinalIgnoreCase), CodeModelLanguageConstants.vsCMLanguageCSharp, CodeModelLanguageConstants.vsCMLanguageVB)
        End Get
    End Property

    ' The text's syntax tree, parsed by Roslyn in the file's language.
    Friend Function Parse() As Microsoft.CodeAnalysis.SyntaxTree
        If LanguageName = CodeModelLanguageConstants.vsCMLanguageCSharp Then Return Microsoft.CodeAnalysis.CSharp.CSharpSyntaxTree.ParseText(AllText)
        Return Microsoft.CodeAnalysis.VisualBasic.VisualBasicSyntaxTree.ParseText(AllText)
    End Function

    ' The text from one point to the other, in whichever order they come.
    Friend Function GetText(line1 As Integer, offset1 As Integer, line2 As Integer, offset2 As Integer) As String
        If line2 < line1 OrElse (line2 = line1 AndAlso offset2 < offset1) Then Return GetText(line2, offset2, line1, offset1)
        If line1 = line2 Then Return Lines(line1 - 1).Substring(offset1 - 1, offset2 - offset1)
        Dim parts As New List(Of String) From {Lines(line1 - 1).Substring(offset1 - 1)}
        parts.AddRange(Lines.GetRange(line1, line2 - line1 - 1))
        parts.Add(Lines(line2 - 1).Substring(0, offset2 - 1))
        Return String.Join(_newLine, parts)
    End Function

    ' Replaces the text between the points with the given text.
    Friend Sub Replace(line1 As Integer, offset1 As Integer, line2 As Integer, offset2 As Integer, text As String)
        If line2 < line1 OrElse (line2 = line1 AndAlso offset2 < offset1) Then
            Replace(line2, offset2, line1, offset1, text)
            Return
        End If
        ' Other edit points and the selection keep their line and offset after a replace here,
        ' while the host's text points move with the text around them.
        Dim before As String = Lines(line1 - 1).Substring(0, offset1 - 1), after As String = Lines(line2 - 1).Substring(offset2 - 1)
        Dim added() As String = Regex.Split(text, "\r\n|\n|\r")
        added(0) = before & added(0)
        added(added.Length - 1) &= after
        Lines.RemoveRange(line1 - 1, line2 - line1 + 1)
        Lines.InsertRange(line1 - 1, added)
    End Sub

    Friend Function Point(line As Integer, offset As Integer) As HostEditPoint
        Return New HostEditPoint(Me, line, offset)
    End Function

    Public Function CreateEditPoint(Optional ByVal TextPoint As TextPoint = Nothing) As EditPoint Implements TextDocument.CreateEditPoint
        Return If(TextPoint Is Nothing, Point(1, 1), Point(TextPoint.Line, TextPoint.LineCharOffset))
    End Function
    Public ReadOnly Property [Parent] As Document Implements TextDocument.Parent
        Get
            Return _document
        End Get
    End Property
    Public ReadOnly Property Selection As TextSelection Implements TextDocument.Selection
        Get
            Return _selection
        End Get
    End Property
    Public ReadOnly Property StartPoint As TextPoint Implements TextDocument.StartPoint
        Get
            Return Point(1, 1)
        End Get
    End Property
    Public ReadOnly Property EndPoint As TextPoint Implements TextDocument.EndPoint
        Get
            Return Point(Lines.Count, Lines(Lines.Count - 1).Length + 1)
        End Get
    End Property
    Public Property Language As String Implements TextDocument.Language
        Get
            Return LanguageName
        End Get
        Set(value As String)
            Throw New NotImplementedException()
        End Set
    End Property
    Public Sub ClearBookmarks() Implements TextDocument.ClearBookmarks
        Throw New NotImplementedException()
    End Sub
    Public Function MarkText(ByVal Pattern As String, Optional ByVal vsFindOptionsValue As Integer = 0) As Boolean Implements TextDocument.MarkText
        Throw New NotImplementedException()
    End Function
    Public Function ReplacePattern(ByVal Pattern As String, ByVal Replace As String, ByVal vsFindOptionsValue As Integer, ByRef Tags As TextRanges) As Boolean Implements TextDocument.ReplacePattern
        Throw New NotImplementedException()
    End Function
    Public Function ReplaceText(ByVal FindText As String, ByVal ReplaceWith As String, Optional ByVal vsFindOptionsValue As Integer = 0) As Boolean Implements TextDocument.ReplaceText
        Throw New NotImplementedException()
    End Function
    Public Sub PrintOut() Implements TextDocument.PrintOut
        Throw New NotImplementedException()
    End Sub
    Public ReadOnly Property DTE As DTE Implements TextDocument.DTE
        Get
            Throw New NotImplementedException()
        End Get
    End Property
    Public ReadOnly Property [Type] As String Implements TextDocument.Type
        Get
            Throw New NotImplementedException()
        End Get
    End Property
    Public ReadOnly Property IndentSize As Integer Implements TextDocument.IndentSize
        Get
            Throw New NotImplementedException()
        End Get
    End Property
    Public ReadOnly Property TabSize As Integer Implements TextDocument.TabSize
        Get
            Throw New NotImplementedException()
        End Get
    End Property
End Class

' The selection: an anchor and an active point.
Public Class HostTextSelection
    Implements TextSelection
    Private ReadOnly _text As HostTextDocument
    Private _anchorLine As Integer = 1, _anchorOffset As Integer = 1, _line As Integer = 1, _offset As Integer = 1

    Public Sub New(text As HostTextDocument)
        _text = text
    End Sub

    Private Sub MoveCaret(line As Integer, offset As Integer, extend As Boolean)
        _line = Math.Max(1, Math.Min(line, _text.Lines.Count))
        _offset = Math.Max(1, Math.Min(offset, _text.Lines(_line - 1).Length + 1))
        If Not extend Then _anchorLine = _line : _anchorOffset = _offset
    End Sub
    Private ReadOnly Property AnchorFirst As Boolean
        Get
            Return _anchorLine < _line OrElse (_anchorLine = _line AndAlso _anchorOffset <= _offset)
        End Get
    End Property

    Public Sub Copy() Implements TextSelection.Copy
        ' The selected text goes to the clipboard as text and as rich text.
        If IsEmpty Then Return
        ' The rich text here is the plain text in a monospace font, without the editor's colouring
        ' that the host puts on the clipboard.
        Using box As New RichTextBox With {.Text = Text, .Font = New Drawing.Font(Drawing.FontFamily.GenericMonospace, 10)}
            Dim data As New DataObject()
            data.SetData(DataFormats.Text, Text)
            data.SetData(DataFormats.Rtf, box.Rtf)
            Clipboard.SetDataObject(data, True)
        End Using
    End Sub
    Public Sub EndOfLine(Optional ByVal Extend As Boolean = False) Implements TextSelection.EndOfLine
        MoveCaret(_line, Integer.MaxValue, Extend)
    End Sub
    Public Sub StartOfLine(Optional ByVal Where As vsStartOfLineOptions = vsStartOfLineOptions.vsStartOfLineOptionsFirstColumn, Optional ByVal Extend As Boolean = False) Implements TextSelection.StartOfLine
        Dim line As String = _text.Lines(_line - 1)
        MoveCaret(_line, If(Where = vsStartOfLineOptions.vsStartOfLineOptionsFirstText, line.Length - line.TrimStart().Length + 1, 1), Extend)
    End Sub
    Public Sub GotoLine(ByVal Line As Integer, Optional ByVal [Select] As Boolean = False) Implements TextSelection.GotoLine
        MoveCaret(Line, 1, False)
        If [Select] Then MoveCaret(Line, Integer.MaxValue, True)
    End Sub
    Public Sub MoveToLineAndOffset(ByVal Line As Integer, ByVal Offset As Integer, Optional ByVal Extend As Boolean = False) Implements TextSelection.MoveToLineAndOffset
        MoveCaret(Line, Offset, Extend)
    End Sub
    Public Sub SelectAll() Implements TextSelection.SelectAll
        MoveCaret(1, 1, False)
        MoveCaret(_text.Lines.Count, Integer.MaxValue, True)
    End Sub
    Public Sub Cancel() Implements TextSelection.Cancel
        MoveCaret(_line, _offset, False)
    End Sub
    Public Sub MoveToDisplayColumn(ByVal Line As Integer, ByVal Column As Integer, Optional ByVal Extend As Boolean = False) Implements TextSelection.MoveToDisplayColumn
        ' The column is taken as a character offset here, so tabs count as one column. The host
        ' measures display columns with tabs expanded.
        MoveCaret(Line, Column, Extend)
    End Sub
    Public ReadOnly Property [Parent] As TextDocument Implements TextSelection.Parent
        Get
            Return _text
        End Get
    End Property
    Public ReadOnly Property AnchorPoint As VirtualPoint Implements TextSelection.AnchorPoint
        Get
            Return _text.Point(_anchorLine, _anchorOffset)
        End Get
    End Property
    Public ReadOnly Property ActivePoint As VirtualPoint Implements TextSelection.ActivePoint
        Get
            Return _text.Point(_line, _offset)
        End Get
    End Property
    Public ReadOnly Property BottomLine As Integer Implements TextSelection.BottomLine
        Get
            Return Math.Max(_anchorLine, _line)
        End Get
    End Property
    Public ReadOnly Property BottomPoint As VirtualPoint Implements TextSelection.BottomPoint
        Get
            Return If(AnchorFirst, _text.Point(_line, _offset), _text.Point(_anchorLine, _anchorOffset))
        End Get
    End Property
    Public ReadOnly Property IsEmpty As Boolean Implements TextSelection.IsEmpty
        Get
            Return _anchorLine = _line AndAlso _anchorOffset = _offset
        End Get
    End Property
    Public Property [Text] As String Implements TextSelection.Text
        Get
            Return _text.GetText(_anchorLine, _anchorOffset, _line, _offset)
        End Get
        Set(value As String)
            ' Setting the text throws here, while the host replaces the selected text with the
            ' value.
            Throw New NotImplementedException()
        End Set
    End Property
    Public ReadOnly Property TopLine As Integer Implements TextSelection.TopLine
        Get
            Return Math.Min(_anchorLine, _line)
        End Get
    End Property
    Public ReadOnly Property TopPoint As VirtualPoint Implements TextSelection.TopPoint
        Get
            Return If(AnchorFirst, _text.Point(_anchorLine, _anchorOffset), _text.Point(_line, _offset))
        End Get
    End Property
    Public Sub ChangeCase(ByVal How As vsCaseOptions) Implements TextSelection.ChangeCase
        Throw New NotImplementedException()
    End Sub
    Public Sub CharLeft(Optional ByVal Extend As Boolean = False, Optional ByVal Count As Integer = 1) Implements TextSelection.CharLeft
        Throw New NotImplementedException()
    End Sub
    Public Sub CharRight(Optional ByVal Extend As Boolean = False, Optional ByVal Count As Integer = 1) Implements TextSelection.CharRight
        Throw New NotImplementedException()
    End Sub
    Public Sub ClearBookmark() Implements TextSelection.ClearBookmark
        Throw New NotImplementedException()
    End Sub
    Public Sub Collapse() Implements TextSelection.Collapse
        Throw New NotImplementedException()
    End Sub
    Public Sub OutlineSection() Implements TextSelection.OutlineSection
        Throw New NotImplementedException()
    End Sub
    Public Sub Cut() Implements TextSelection.Cut
        Throw New NotImplementedException()
    End Sub
    Public Sub Paste() Implements TextSelection.Paste
        Throw New NotImplementedException()
    End Sub
    Public Sub Delete(Optional ByVal Count As Integer = 1) Implements TextSelection.Delete
        Throw New NotImplementedException()
    End Sub
    Public Sub DeleteLeft(Optional ByVal Count As Integer = 1) Implements TextSelection.DeleteLeft
        Throw New NotImplementedException()
    End Sub
    Public Sub DeleteWhitespace(Optional ByVal Direction As vsWhitespaceOptions = vsWhitespaceOptions.vsWhitespaceOptionsHorizontal) Implements TextSelection.DeleteWhitespace
        Throw New NotImplementedException()
    End Sub
    Public Sub EndOfDocument(Optional ByVal Extend As Boolean = False) Implements TextSelection.EndOfDocument
        Throw New NotImplementedException()
    End Sub
    Public Sub StartOfDocument(Optional ByVal Extend As Boolean = False) Implements TextSelection.StartOfDocument
        Throw New NotImplementedException()
    End Sub
    Public Function FindPattern(ByVal Pattern As String, ByVal vsFindOptionsValue As Integer, ByRef Tags As TextRanges) As Boolean Implements TextSelection.FindPattern
        Throw New NotImplementedException()
    End Function
    Public Function ReplacePattern(ByVal Pattern As String, ByVal Replace As String, ByVal vsFindOptionsValue As Integer, ByRef Tags As TextRanges) As Boolean Implements TextSelection.ReplacePattern
        Throw New NotImplementedException()
    End Function
    Public Function FindText(ByVal Pattern As String, Optional ByVal vsFindOptionsValue As Integer = 0) As Boolean Implements TextSelection.FindText
        Throw New NotImplementedException()
    End Function
    Public Function ReplaceText(ByVal Pattern As String, ByVal Replace As String, Optional ByVal vsFindOptionsValue As Integer = 0) As Boolean Implements TextSelection.ReplaceText
        Throw New NotImplementedException()
    End Function
    Public Sub Indent(Optional ByVal Count As Integer = 1) Implements TextSelection.Indent
        Throw New NotImplementedException()
    End Sub
    Public Sub Unindent(Optional ByVal Count As Integer = 1) Implements TextSelection.Unindent
        Throw New NotImplementedException()
    End Sub
    Public Sub Insert(ByVal [Text] As String, Optional ByVal vsInsertFlagsCollapseToEndValue As Integer = 1) Implements TextSelection.Insert
        Throw New NotImplementedException()
    End Sub
    Public Sub InsertFromFile(ByVal File As String) Implements TextSelection.InsertFromFile
        Throw New NotImplementedException()
    End Sub
    Public Sub LineDown(Optional ByVal Extend As Boolean = False, Optional ByVal Count As Integer = 1) Implements TextSelection.LineDown
        Throw New NotImplementedException()
    End Sub
    Public Sub LineUp(Optional ByVal Extend As Boolean = False, Optional ByVal Count As Integer = 1) Implements TextSelection.LineUp
        Throw New NotImplementedException()
    End Sub
    Public Sub MoveToPoint(ByVal Point As TextPoint, Optional ByVal Extend As Boolean = False) Implements TextSelection.MoveToPoint
        Throw New NotImplementedException()
    End Sub
    Public Sub MoveToAbsoluteOffset(ByVal Offset As Integer, Optional ByVal Extend As Boolean = False) Implements TextSelection.MoveToAbsoluteOffset
        Throw New NotImplementedException()
    End Sub
    Public Sub NewLine(Optional ByVal Count As Integer = 1) Implements TextSelection.NewLine
        Throw New NotImplementedException()
    End Sub
    Public Sub SetBookmark() Implements TextSelection.SetBookmark
        Throw New NotImplementedException()
    End Sub
    Public Function NextBookmark() As Boolean Implements TextSelection.NextBookmark
        Throw New NotImplementedException()
    End Function
    Public Function PreviousBookmark() As Boolean Implements TextSelection.PreviousBookmark
        Throw New NotImplementedException()
    End Function
    Public Sub PadToColumn(ByVal Column As Integer) Implements TextSelection.PadToColumn
        Throw New NotImplementedException()
    End Sub
    Public Sub SmartFormat() Implements TextSelection.SmartFormat
        Throw New NotImplementedException()
    End Sub
    Public Sub SelectLine() Implements TextSelection.SelectLine
        Throw New NotImplementedException()
    End Sub
    Public Sub SwapAnchor() Implements TextSelection.SwapAnchor
        Throw New NotImplementedException()
    End Sub
    Public Sub Tabify() Implements TextSelection.Tabify
        Throw New NotImplementedException()
    End Sub
    Public Sub Untabify() Implements TextSelection.Untabify
        Throw New NotImplementedException()
    End Sub
    Public Sub WordLeft(Optional ByVal Extend As Boolean = False, Optional ByVal Count As Integer = 1) Implements TextSelection.WordLeft
        Throw New NotImplementedException()
    End Sub
    Public Sub WordRight(Optional ByVal Extend As Boolean = False, Optional ByVal Count As Integer = 1) Implements TextSelection.WordRight
        Throw New NotImplementedException()
    End Sub
    Public Sub Backspace(Optional ByVal Count As Integer = 1) Implements TextSelection.Backspace
        Throw New NotImplementedException()
    End Sub
    Public Sub DestructiveInsert(ByVal [Text] As String) Implements TextSelection.DestructiveInsert
        Throw New NotImplementedException()
    End Sub
    Public Sub MoveTo(ByVal Line As Integer, ByVal Column As Integer, Optional ByVal Extend As Boolean = False) Implements TextSelection.MoveTo
        Throw New NotImplementedException()
    End Sub
    Public Sub PageUp(Optional ByVal Extend As Boolean = False, Optional ByVal Count As Integer = 1) Implements TextSelection.PageUp
        Throw New NotImplementedException()
    End Sub
    Public Sub PageDown(Optional ByVal Extend As Boolean = False, Optional ByVal Count As Integer = 1) Implements TextSelection.PageDown
        Throw New NotImplementedException()
    End Sub
    Public ReadOnly Property DTE As DTE Implements TextSelection.DTE
        Get
            Throw New NotImplementedException()
        End Get
    End Property
    Public ReadOnly Property AnchorColumn As Integer Implements TextSelection.AnchorColumn
        Get
            Throw New NotImplementedException()
        End Get
    End Property
    Public ReadOnly Property CurrentColumn As Integer Implements TextSelection.CurrentColumn
        Get
            Throw New NotImplementedException()
        End Get
    End Property
    Public ReadOnly Property CurrentLine As Integer Implements TextSelection.CurrentLine
        Get
            Throw New NotImplementedException()
        End Get
    End Property
    Public ReadOnly Property IsActiveEndGreater As Boolean Implements TextSelection.IsActiveEndGreater
        Get
            Throw New NotImplementedException()
        End Get
    End Property
    Public ReadOnly Property TextPane As TextPane Implements TextSelection.TextPane
        Get
            Throw New NotImplementedException()
        End Get
    End Property
    Public Property Mode As vsSelectionMode Implements TextSelection.Mode
        Get
            Throw New NotImplementedException()
        End Get
        Set(value As vsSelectionMode)
            Throw New NotImplementedException()
        End Set
    End Property
    Public ReadOnly Property TextRanges As TextRanges Implements TextSelection.TextRanges
        Get
            Throw New NotImplementedException()
        End Get
    End Property
End Class

' A point in a document's text; as an edit point it moves and edits the text.
Public Class HostEditPoint
    Implements EditPoint, VirtualPoint
    Private ReadOnly _text As HostTextDocument
    Private _line As Integer, _offset As Integer

    Public Sub New(text As HostTextDocument, line As Integer, offset As Integer)
        _text = text : _line = line : _offset = offset
    End Sub

    Private Sub MoveTo(line As Integer, offset As Integer)
        _line = Math.Max(1, Math.Min(line, _text.Lines.Count))
        _offset = Math.Max(1, Math.Min(offset, _text.Lines(_line - 1).Length + 1))
    End Sub

    Public Function CreateEditPoint() As EditPoint Implements EditPoint.CreateEditPoint, TextPoint.CreateEditPoint, VirtualPoint.CreateEditPoint
        Return New HostEditPoint(_text, _line, _offset)
    End Function
    Public Sub EndOfLine() Implements EditPoint.EndOfLine
        MoveTo(_line, Integer.MaxValue)
    End Sub
    Public Sub StartOfLine() Implements EditPoint.StartOfLine
        MoveTo(_line, 1)
    End Sub
    Public Sub EndOfDocument() Implements EditPoint.EndOfDocument
        MoveTo(_text.Lines.Count, Integer.MaxValue)
    End Sub
    Public Sub StartOfDocument() Implements EditPoint.StartOfDocument
        MoveTo(1, 1)
    End Sub
    Public Sub MoveToPoint(ByVal Point As TextPoint) Implements EditPoint.MoveToPoint
        MoveTo(Point.Line, Point.LineCharOffset)
    End Sub
    Public Sub MoveToLineAndOffset(ByVal Line As Integer, ByVal Offset As Integer) Implements EditPoint.MoveToLineAndOffset
        MoveTo(Line, Offset)
    End Sub
    Public Sub Insert(ByVal [Text] As String) Implements EditPoint.Insert
        _text.Replace(_line, _offset, _line, _offset, [Text])
        Dim added() As String = Regex.Split([Text], "\r\n|\n|\r")
        If added.Length = 1 Then MoveTo(_line, _offset + [Text].Length) Else MoveTo(_line + added.Length - 1, added(added.Length - 1).Length + 1)
    End Sub
    Public Function GetText(ByVal PointOrCount As Object) As String Implements EditPoint.GetText
        If TypeOf PointOrCount Is TextPoint Then Return _text.GetText(_line, _offset, CType(PointOrCount, TextPoint).Line, CType(PointOrCount, TextPoint).LineCharOffset)
        ' A count stops at the end of the current line here, while the host counts characters
        ' across line breaks.
        Return _text.GetText(_line, _offset, _line, Math.Min(_offset + CInt(PointOrCount), _text.Lines(_line - 1).Length + 1))
    End Function
    Public Function GetLines(ByVal Start As Integer, ByVal ExclusiveEnd As Integer) As String Implements EditPoint.GetLines
        Return String.Join(vbCrLf, _text.Lines.GetRange(Start - 1, ExclusiveEnd - Start))
    End Function
    Public Sub Delete(ByVal PointOrCount As Object) Implements EditPoint.Delete
        If TypeOf PointOrCount Is TextPoint Then
            Dim point As TextPoint = CType(PointOrCount, TextPoint)
            _text.Replace(_line, _offset, point.Line, point.LineCharOffset, "")
            If point.Line < _line OrElse (point.Line = _line AndAlso point.LineCharOffset < _offset) Then MoveTo(point.Line, point.LineCharOffset)
        Else
            ' Deleting by count stops at the end of the current line here, while the host counts
            ' across line breaks and joins lines.
            _text.Replace(_line, _offset, _line, Math.Min(_offset + CInt(PointOrCount), _text.Lines(_line - 1).Length + 1), "")
        End If
    End Sub
    Public Sub SmartFormat(ByVal Point As TextPoint) Implements EditPoint.SmartFormat
        ' Each line between the two points is indented by its depth in the file's syntax tree.
        SmartFormatter.Indent(_text, Math.Min(_line, Point.Line), Math.Max(_line, Point.Line))
    End Sub
    Public ReadOnly Property [Parent] As TextDocument Implements EditPoint.Parent, TextPoint.Parent, VirtualPoint.Parent
        Get
            Return _text
        End Get
    End Property
    Public ReadOnly Property Line As Integer Implements EditPoint.Line, TextPoint.Line, VirtualPoint.Line
        Get
            Return _line
        End Get
    End Property
    Public ReadOnly Property LineCharOffset As Integer Implements EditPoint.LineCharOffset, TextPoint.LineCharOffset, VirtualPoint.LineCharOffset
        Get
            Return _offset
        End Get
    End Property
    Public ReadOnly Property DisplayColumn As Integer Implements EditPoint.DisplayColumn, TextPoint.DisplayColumn, VirtualPoint.DisplayColumn
        Get
            ' Equal to the character offset here, so a tab counts as one column, while the host
            ' expands tabs to the tab size.
            Return _offset
        End Get
    End Property
    Public ReadOnly Property AtEndOfDocument As Boolean Implements EditPoint.AtEndOfDocument, TextPoint.AtEndOfDocument, VirtualPoint.AtEndOfDocument
        Get
            Return _line = _text.Lines.Count AndAlso _offset = _text.Lines(_line - 1).Length + 1
        End Get
    End Property
    Public ReadOnly Property AtStartOfDocument As Boolean Implements EditPoint.AtStartOfDocument, TextPoint.AtStartOfDocument, VirtualPoint.AtStartOfDocument
        Get
            Return _line = 1 AndAlso _offset = 1
        End Get
    End Property
    Public ReadOnly Property LineLength As Integer Implements EditPoint.LineLength, TextPoint.LineLength, VirtualPoint.LineLength
        Get
            Return _text.Lines(_line - 1).Length
        End Get
    End Property
    Public Function EqualTo(ByVal Point As TextPoint) As Boolean Implements EditPoint.EqualTo, TextPoint.EqualTo, VirtualPoint.EqualTo
        Throw New NotImplementedException()
    End Function
    Public Function LessThan(ByVal Point As TextPoint) As Boolean Implements EditPoint.LessThan, TextPoint.LessThan, VirtualPoint.LessThan
        Throw New NotImplementedException()
    End Function
    Public Function GreaterThan(ByVal Point As TextPoint) As Boolean Implements EditPoint.GreaterThan, TextPoint.GreaterThan, VirtualPoint.GreaterThan
        Throw New NotImplementedException()
    End Function
    Public Function TryToShow(Optional ByVal How As vsPaneShowHow = vsPaneShowHow.vsPaneShowCentered, Optional ByVal PointOrCount As Object = Nothing) As Boolean Implements EditPoint.TryToShow, TextPoint.TryToShow, VirtualPoint.TryToShow
        Throw New NotImplementedException()
    End Function
    Public Sub CharLeft(Optional ByVal Count As Integer = 1) Implements EditPoint.CharLeft
        Throw New NotImplementedException()
    End Sub
    Public Sub CharRight(Optional ByVal Count As Integer = 1) Implements EditPoint.CharRight
        Throw New NotImplementedException()
    End Sub
    Public Sub WordLeft(Optional ByVal Count As Integer = 1) Implements EditPoint.WordLeft
        Throw New NotImplementedException()
    End Sub
    Public Sub WordRight(Optional ByVal Count As Integer = 1) Implements EditPoint.WordRight
        Throw New NotImplementedException()
    End Sub
    Public Sub LineUp(Optional ByVal Count As Integer = 1) Implements EditPoint.LineUp
        Throw New NotImplementedException()
    End Sub
    Public Sub LineDown(Optional ByVal Count As Integer = 1) Implements EditPoint.LineDown
        Throw New NotImplementedException()
    End Sub
    Public Sub MoveToAbsoluteOffset(ByVal Offset As Integer) Implements EditPoint.MoveToAbsoluteOffset
        Throw New NotImplementedException()
    End Sub
    Public Sub SetBookmark() Implements EditPoint.SetBookmark
        Throw New NotImplementedException()
    End Sub
    Public Sub ClearBookmark() Implements EditPoint.ClearBookmark
        Throw New NotImplementedException()
    End Sub
    Public Function NextBookmark() As Boolean Implements EditPoint.NextBookmark
        Throw New NotImplementedException()
    End Function
    Public Function PreviousBookmark() As Boolean Implements EditPoint.PreviousBookmark
        Throw New NotImplementedException()
    End Function
    Public Sub PadToColumn(ByVal Column As Integer) Implements EditPoint.PadToColumn
        Throw New NotImplementedException()
    End Sub
    Public Sub InsertFromFile(ByVal File As String) Implements EditPoint.InsertFromFile
        Throw New NotImplementedException()
    End Sub
    Public Sub Copy(ByVal PointOrCount As Object, Optional ByVal Append As Boolean = False) Implements EditPoint.Copy
        Throw New NotImplementedException()
    End Sub
    Public Sub Cut(ByVal PointOrCount As Object, Optional ByVal Append As Boolean = False) Implements EditPoint.Cut
        Throw New NotImplementedException()
    End Sub
    Public Sub Paste() Implements EditPoint.Paste
        Throw New NotImplementedException()
    End Sub
    Public Function [ReadOnly](ByVal PointOrCount As Object) As Boolean Implements EditPoint.ReadOnly
        Throw New NotImplementedException()
    End Function
    Public Function FindPattern(ByVal Pattern As String, Optional ByVal vsFindOptionsValue As Integer = 0, Optional ByRef EndPoint As EditPoint = Nothing, Optional ByRef Tags As TextRanges = Nothing) As Boolean Implements EditPoint.FindPattern
        Throw New NotImplementedException()
    End Function
    Public Function ReplacePattern(ByVal Point As TextPoint, ByVal Pattern As String, ByVal Replace As String, Optional ByVal vsFindOptionsValue As Integer = 0, Optional ByRef Tags As TextRanges = Nothing) As Boolean Implements EditPoint.ReplacePattern
        Throw New NotImplementedException()
    End Function
    Public Sub Indent(Optional ByVal Point As TextPoint = Nothing, Optional ByVal Count As Integer = 1) Implements EditPoint.Indent
        Throw New NotImplementedException()
    End Sub
    Public Sub Unindent(Optional ByVal Point As TextPoint = Nothing, Optional ByVal Count As Integer = 1) Implements EditPoint.Unindent
        Throw New NotImplementedException()
    End Sub
    Public Sub OutlineSection(ByVal PointOrCount As Object) Implements EditPoint.OutlineSection
        Throw New NotImplementedException()
    End Sub
    Public Sub ReplaceText(ByVal PointOrCount As Object, ByVal [Text] As String, ByVal Flags As Integer) Implements EditPoint.ReplaceText
        Throw New NotImplementedException()
    End Sub
    Public Sub ChangeCase(ByVal PointOrCount As Object, ByVal How As vsCaseOptions) Implements EditPoint.ChangeCase
        Throw New NotImplementedException()
    End Sub
    Public Sub DeleteWhitespace(Optional ByVal Direction As vsWhitespaceOptions = vsWhitespaceOptions.vsWhitespaceOptionsHorizontal) Implements EditPoint.DeleteWhitespace
        Throw New NotImplementedException()
    End Sub
    Public ReadOnly Property DTE As DTE Implements EditPoint.DTE, TextPoint.DTE, VirtualPoint.DTE
        Get
            Throw New NotImplementedException()
        End Get
    End Property
    Public ReadOnly Property AbsoluteCharOffset As Integer Implements EditPoint.AbsoluteCharOffset, TextPoint.AbsoluteCharOffset, VirtualPoint.AbsoluteCharOffset
        Get
            Throw New NotImplementedException()
        End Get
    End Property
    Public ReadOnly Property AtEndOfLine As Boolean Implements EditPoint.AtEndOfLine, TextPoint.AtEndOfLine, VirtualPoint.AtEndOfLine
        Get
            Throw New NotImplementedException()
        End Get
    End Property
    Public ReadOnly Property AtStartOfLine As Boolean Implements EditPoint.AtStartOfLine, TextPoint.AtStartOfLine, VirtualPoint.AtStartOfLine
        Get
            Throw New NotImplementedException()
        End Get
    End Property
    Public ReadOnly Property CodeElement(ByVal Scope As vsCMElement) As CodeElement Implements EditPoint.CodeElement, TextPoint.CodeElement, VirtualPoint.CodeElement
        Get
            Throw New NotImplementedException()
        End Get
    End Property
    Public ReadOnly Property VirtualCharOffset As Integer Implements VirtualPoint.VirtualCharOffset
        Get
            Throw New NotImplementedException()
        End Get
    End Property
    Public ReadOnly Property VirtualDisplayColumn As Integer Implements VirtualPoint.VirtualDisplayColumn
        Get
            Throw New NotImplementedException()
        End Get
    End Property
End Class
