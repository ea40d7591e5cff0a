Imports C1.C1Preview

Namespace BelveNex.PrintPreview

    ''' <summary>
    ''' The multi-document a print run fills with its S1PrintDocuments (cover, contents, body) and
    ''' previews, prints or exports as one.
    ''' </summary>
    Public Class S1MultiDocument
        Inherits C1MultiDocument

        Public Property ProductVersion As String
        Public Property ShowProgress As Boolean

        ''' <summary>
        ''' Appends a document. The preview library starts each document on a page of its own, so a
        ''' document always begins on a new page.
        ''' </summary>
        Public Sub AddDocument(ByVal document As S1PrintDocument, ByVal StartOnNewPage As Boolean)
            AddDocument(document, Items.Count, StartOnNewPage)
        End Sub

        ''' <summary>
        ''' Inserts a document at Index, so a cover or a table of contents can go ahead of the body.
        ''' </summary>
        Public Sub AddDocument(ByVal document As S1PrintDocument, ByVal Index As Integer, ByVal StartOnNewPage As Boolean)
            Items.Insert(Math.Min(Index, Items.Count), New MultiDocumentItem(document))
        End Sub

    End Class

End Namespace
