' Stand-in of the ComponentOne preview library, written from the project's calls.
' Documents, page layouts and settings, the image dictionary, multi-documents and generated pages.
Namespace C1.C1Preview

    Public Class C1PrintDocument
        Implements System.ComponentModel.ISupportInitialize, IDisposable

        Public Shared Property UsePrinterForDefaultPageSettings As Boolean
        Public Shared Property MeasurementDevice As MeasurementDeviceEnum

        Public ReadOnly Property Body As New RenderArea
        Public ReadOnly Property Style As New Style
        Public ReadOnly Property PageLayouts As New PageLayouts
        Public ReadOnly Property Dictionary As New Dictionary
        ''' <summary>The pages made by the last Generate.</summary>
        Public ReadOnly Property Pages As New ItemList(Of PreviewPage)
        Public Property DefaultUnit As UnitTypeEnum = UnitTypeEnum.Twip
        Public Property ResolvedUnit As UnitTypeEnum = UnitTypeEnum.Twip
        Public Property TagOpenParen As String
        Public Property TagCloseParen As String
        Public Property AllowNonReflowableDocs As Boolean
        Public Property UserData As Object
        Public ReadOnly Property BusyState As BusyStateEnum

        Public Sub New()
            Body.Doc = Me
        End Sub

        Public ReadOnly Property PageLayout As PageLayout
            Get
                Return PageLayouts.Default
            End Get
        End Property

        ''' <summary>Lays the body out into Pages.</summary>
        Public Sub Generate()
            Generate(New System.Collections.Generic.Dictionary(Of String, Integer), 0)
        End Sub

        Friend Sub Generate(anchors As System.Collections.Generic.Dictionary(Of String, Integer), firstPage As Integer)
            _BusyState = BusyStateEnum.Generating
            Try
                Pages.Clear()
                For Each p In New Layouter(Me, anchors, firstPage).Run() : Pages.Add(p) : Next
            Finally
                _BusyState = BusyStateEnum.Dormant
            End Try
        End Sub

        ''' <summary>Lets go of the content and the pages.</summary>
        Public Sub Dispose() Implements IDisposable.Dispose
            Body.Children.Clear() : Pages.Clear()
        End Sub

        Public Sub BeginInit() Implements System.ComponentModel.ISupportInitialize.BeginInit
        End Sub
        Public Sub EndInit() Implements System.ComponentModel.ISupportInitialize.EndInit
        End Sub
    End Class

    Public Class PageLayouts
        Public ReadOnly Property [Default] As New PageLayout With {.PageSettings = New C1PageSettings}
        Public Property PrintFooterOnFirstPage As Boolean = True
        Public Property PrintHeaderOnFirstPage As Boolean = True
    End Class

    ''' <summary>What a page looks like; anything left Nothing comes from the document's default layout.</summary>
    Public Class PageLayout
        Public Property PageSettings As C1PageSettings
        Public Property PageHeader As RenderObject
        Public Property PageFooter As RenderObject
        Public Property Overlay As RenderObject
        Public Property Watermark As RenderObject
        Public ReadOnly Property Columns As New ColumnDefCollection
    End Class

    Public Class ColumnDef
    End Class

    Public Class ColumnDefCollection
        Inherits ItemList(Of ColumnDef)
        Public Overloads Function Add() As Integer
            Return Add(New ColumnDef)
        End Function
    End Class

    ''' <summary>Paper, orientation and margins (1 inch each by default). Width and Height come from
    ''' PaperKind unless set, and are swapped in landscape.</summary>
    Public Class C1PageSettings
        Private _w, _h As Unit
        Public Property Color As Boolean = True
        Public Property Landscape As Boolean
        Public Property PaperKind As System.Drawing.Printing.PaperKind = System.Drawing.Printing.PaperKind.Letter
        Public Property LeftMargin As Unit = New Unit(1, UnitTypeEnum.Inch)
        Public Property TopMargin As Unit = New Unit(1, UnitTypeEnum.Inch)
        Public Property RightMargin As Unit = New Unit(1, UnitTypeEnum.Inch)
        Public Property BottomMargin As Unit = New Unit(1, UnitTypeEnum.Inch)

        Private Function Paper() As SizeF
            Select Case PaperKind
                Case Printing.PaperKind.Legal : Return New SizeF(8.5, 14)
                Case Printing.PaperKind.A3 : Return New SizeF(11.69, 16.54)
                Case Printing.PaperKind.A4 : Return New SizeF(8.27, 11.69)
                Case Printing.PaperKind.A5 : Return New SizeF(5.83, 8.27)
            End Select
            ' Any PaperKind other than Legal, A3, A4 and A5 gets the Letter size of 8.5 by 11
            ' inches in this stub, while C1 uses the actual size of the chosen paper.
            Return New SizeF(8.5, 11)
        End Function
        Private Function Side(wide As Boolean) As Unit
            Dim u = If(wide Xor Landscape, _w, _h)
            If Not u.IsEmpty Then Return u
            Return New Unit(If(wide Xor Landscape, Paper().Width, Paper().Height), UnitTypeEnum.Inch)
        End Function
        Public Property Width As Unit
            Get
                Return Side(True)
            End Get
            Set(value As Unit)
                _w = value
            End Set
        End Property
        Public Property Height As Unit
            Get
                Return Side(False)
            End Get
            Set(value As Unit)
                _h = value
            End Set
        End Property
    End Class

    Public MustInherit Class LayoutChangeBase
    End Class

    ''' <summary>Starts a new page in PageLayout before the object; Nested: only while in the object.</summary>
    Public Class LayoutChangeNewPage
        Inherits LayoutChangeBase
        Public Property PageLayout As PageLayout
        Public Property Nested As Boolean
        Public Sub New(pageLayout As PageLayout)
            Me.PageLayout = pageLayout
        End Sub
    End Class

    Public Class DictionaryItem
        Public Property Name As String
    End Class

    Public Class DictionaryImage
        Inherits DictionaryItem
        Public Property Image As Image
        Public Sub New(name As String, image As Image)
            Me.Name = name : Me.Image = image
        End Sub
    End Class

    ''' <summary>Named items (images) of a document.</summary>
    Public Class Dictionary
        Private ReadOnly _items As New List(Of DictionaryItem)
        Public Function IndexOfName(name As String) As Integer
            Return _items.FindIndex(Function(i) i.Name = name)
        End Function
        Public Function Add(item As DictionaryItem) As Integer
            _items.Add(item)
            Return _items.Count - 1
        End Function
        Friend Function Find(name As String) As DictionaryItem
            Dim i = IndexOfName(name)
            Return If(i < 0, Nothing, _items(i))
        End Function
    End Class

    Public Class LongOperationEventArgs
        Inherits EventArgs
        ''' <summary>Share of the work done, 0 to 1.</summary>
        Public ReadOnly Property Complete As Double
        Public Property Cancel As Boolean
        Public Sub New(complete As Double)
            Me.Complete = complete
        End Sub
    End Class

    Public Delegate Sub LongOperationEventHandler(sender As Object, e As LongOperationEventArgs)

    Public Class MultiDocumentItem
        Public ReadOnly Property Document As C1PrintDocument
        Public Sub New(d As C1PrintDocument)
            Document = d
        End Sub
    End Class

    Public Class MultiDocumentItems
        Inherits ItemList(Of MultiDocumentItem)
        Public Overloads Function Add(document As C1PrintDocument) As MultiDocumentItem
            Dim it As New MultiDocumentItem(document)
            Add(it)
            Return it
        End Function
    End Class

    ''' <summary>Documents generated one after another into one run of pages.</summary>
    Public Class C1MultiDocument
        Public Event LongOperation As LongOperationEventHandler
        Public Event DocumentStarting As EventHandler
        Public Event DocumentEnded As EventHandler

        Public ReadOnly Property Items As New MultiDocumentItems
        Public ReadOnly Property Outlines As New ItemList(Of OutlineNode)
        Public ReadOnly Property Pages As New ItemList(Of PreviewPage)
        Public Property DocumentName As String
        ''' <summary>Set during Generate to stop after the current document.</summary>
        Public Property Cancel As Boolean
        Public ReadOnly Property BusyState As BusyStateEnum

        Public Sub Generate()
            _BusyState = BusyStateEnum.Generating : Cancel = False
            Pages.Clear()
            Try
                RaiseEvent DocumentStarting(Me, EventArgs.Empty)
                Dim anchors As New System.Collections.Generic.Dictionary(Of String, Integer)
                For i = 0 To Items.Count - 1
                    Dim e As New LongOperationEventArgs(i / Items.Count)
                    RaiseEvent LongOperation(Me, e)
                    If e.Cancel OrElse Cancel Then Exit For
                    Items(i).Document.Generate(anchors, Pages.Count)
                    For Each p In Items(i).Document.Pages : Pages.Add(p) : Next
                Next
                RaiseEvent LongOperation(Me, New LongOperationEventArgs(1))
            Finally
                _BusyState = BusyStateEnum.Dormant
            End Try
            RaiseEvent DocumentEnded(Me, EventArgs.Empty)
        End Sub
    End Class

    ''' <summary>A generated page: sizes in twips; Draw paints it with 1 world unit = 1 twip.</summary>
    Public Class PreviewPage
        Friend ReadOnly Root, Over, Under As RenderFragment
        Friend ReadOnly Anchors As System.Collections.Generic.Dictionary(Of String, Integer)
        Public ReadOnly Property Width As Double
        Public ReadOnly Property Height As Double

        Friend Sub New(w As Double, h As Double, anchors As System.Collections.Generic.Dictionary(Of String, Integer))
            Width = w : Height = h : Me.Anchors = anchors
            Under = New RenderFragment(Nothing, Nothing, Me, Nothing)
            Root = New RenderFragment(Nothing, Nothing, Me, Nothing)
            Over = New RenderFragment(Nothing, Nothing, Me, Nothing)
        End Sub

        Public Sub Draw(g As Graphics)
            Using b As New SolidBrush(Color.White) : g.FillRectangle(b, 0, 0, CSng(Width), CSng(Height)) : End Using
            For Each f In {Under, Root, Over} : Engine.DrawFragment(g, f) : Next
        End Sub
    End Class

End Namespace
