Imports C1.C1Preview
Imports C1.Win.C1Preview

Namespace BelveNex.PrintPreview

    ''' <summary>
    ''' The preview control of the add-in's forms: shows an S1MultiDocument, and prints or saves it
    ''' only where AllowPrint or AllowSave permits.
    ''' </summary>
    Public Class S1PrintPreviewControl
        Inherits C1PrintPreviewControl

        ''' <summary>Raised when a document has been generated and is shown.</summary>
        Public Event PreviewReady()

        Private _multiDocument As S1MultiDocument

        Public Property AllowPrint As Boolean
        Public Property AllowSave As Boolean
        Public Property ColorMode As Boolean
        Public Property Landscape As Boolean
        Public Property PaperKind As System.Drawing.Printing.PaperKind
        Public Property PrinterName As String
        Public Property ExportDirectory As String
        Public Property ExportFileName As String
        Public Property NavigationPanel As Boolean
        Public Property ShowNavigationPanel As Boolean
        Public Property ShowPrintableArea As Boolean
        Public Property ShowToolBars As Boolean

        Public Property ZoomMode As ZoomModeEnum
            Get
                Return PreviewPane.ZoomMode
            End Get
            Set(ByVal value As ZoomModeEnum)
                PreviewPane.ZoomMode = value
            End Set
        End Property

        Public Property ZoomFactor As Double
            Get
                Return PreviewPane.ZoomFactor
            End Get
            Set(ByVal value As Double)
                PreviewPane.ZoomFactor = value
            End Set
        End Property

        ''' <summary>The multi-document shown; Nothing clears the preview.</summary>
        Public Property S1MultiDocument As S1MultiDocument
            Get
                Return _multiDocument
            End Get
            Set(ByVal value As S1MultiDocument)
                _multiDocument = value
                Document = value
                If value IsNot Nothing Then RaiseEvent PreviewReady()
            End Set
        End Property

        ''' <summary>The document built by the Options dialog for its sample preview.</summary>
        Public Property PrintDocument As S1MultiDocument
            Get
                Return S1MultiDocument
            End Get
            Set(ByVal value As S1MultiDocument)
                S1MultiDocument = value
            End Set
        End Property

        Public Sub ShowDocument(ByVal document As S1MultiDocument)
            S1MultiDocument = document
        End Sub

        ''' <summary>
        ''' Prints the shown pages on PrinterName; with showDialog the print dialog picks the printer.
        ''' </summary>
        Public Sub Print(ByVal showDialog As Boolean)
            If Not AllowPrint Then Return
            Dim printer As String = PrinterName
            If showDialog Then
                Using dialog As New PrintDialog()
                    If Not String.IsNullOrEmpty(printer) Then dialog.PrinterSettings.PrinterName = printer
                    If dialog.ShowDialog(Me) <> DialogResult.OK Then Return
                    printer = dialog.PrinterSettings.PrinterName
                End Using
            End If
            PreviewPane.Print(printer)
        End Sub

        ''' <summary>Saves the shown pages under fileName in ExportDirectory (when set).</summary>
        Public Sub Save(ByVal fileName As String)
            If Not AllowSave Then Return
            If Not String.IsNullOrEmpty(ExportDirectory) Then fileName = System.IO.Path.Combine(ExportDirectory, fileName)
            PreviewPane.Save(fileName)
        End Sub

    End Class

End Namespace
