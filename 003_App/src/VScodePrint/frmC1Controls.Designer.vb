Namespace VScodePrint
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmC1Controls
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.C1MultiDocument = New C1.C1Preview.C1MultiDocument()
        Me.C1PrintDocument = New C1.C1Preview.C1PrintDocument()
        Me.PrintPreviewControl = New BelveNex.PrintPreview.S1PrintPreviewControl()
        CType(Me.C1PrintDocument, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'C1MultiDocument
        '
        Me.C1MultiDocument.DocumentName = Nothing
        '
        'PrintPreviewControl
        '
        Me.PrintPreviewControl.AllowPrint = False
        Me.PrintPreviewControl.AllowSave = False
        Me.PrintPreviewControl.AvailablePreviewActions = CType(1937244019, C1.Win.C1Preview.C1PreviewActionFlags)
        Me.PrintPreviewControl.ColorMode = False
        Me.PrintPreviewControl.Document = Nothing
        Me.PrintPreviewControl.ExportDirectory = Nothing
        Me.PrintPreviewControl.ExportFileName = Nothing
        Me.PrintPreviewControl.Landscape = False
        Me.PrintPreviewControl.Location = New System.Drawing.Point(1, 12)
        Me.PrintPreviewControl.Name = "S1PrintPreviewControl1"
        Me.PrintPreviewControl.NavigationPanel = True
        Me.PrintPreviewControl.PaperKind = System.Drawing.Printing.PaperKind.Custom
        Me.PrintPreviewControl.PrintDocument = Nothing
        Me.PrintPreviewControl.S1MultiDocument = Nothing
        Me.PrintPreviewControl.ShowToolBars = True
        Me.PrintPreviewControl.Size = New System.Drawing.Size(435, 374)
        Me.PrintPreviewControl.TabIndex = 0
        Me.PrintPreviewControl.ZoomFactor = 1.0R
        Me.PrintPreviewControl.ZoomMode = CType(3, C1.Win.C1Preview.ZoomModeEnum)
        '
        'frmPreview
        '
        Me.ClientSize = New System.Drawing.Size(489, 449)
        Me.Controls.Add(Me.PrintPreviewControl)
        Me.Name = "frmPreview"
        CType(Me.C1PrintDocument, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub
    Private WithEvents C1MultiDocument As C1.C1Preview.C1MultiDocument
    Private WithEvents C1PrintDocument As C1.C1Preview.C1PrintDocument
    Friend WithEvents PrintPreviewControl As BelveNex.PrintPreview.S1PrintPreviewControl
End Class
End Namespace
