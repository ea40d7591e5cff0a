Namespace App
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>
Partial Class PreviewForm
    Inherits System.Windows.Forms.Form

    Friend WithEvents ToolbarImages As System.Windows.Forms.ImageList
    Friend Shadows WithEvents Menu As System.Windows.Forms.MainMenu
    Private components As System.ComponentModel.IContainer
    Friend WithEvents OutlineImages As System.Windows.Forms.ImageList
    Friend WithEvents HelpTips As System.Windows.Forms.ToolTip
    Friend WithEvents PreviewControl As BelveNex.PrintPreview.S1PrintPreviewControl

    Private Sub InitializeComponent()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(PreviewForm))
        Me.PreviewControl = New BelveNex.PrintPreview.S1PrintPreviewControl()
        Me.SuspendLayout()
        '
        'PreviewControl
        '
        Me.PreviewControl.AllowPrint = False
        Me.PreviewControl.AllowSave = False
        Me.PreviewControl.AvailablePreviewActions = CType(1937244019, C1.Win.C1Preview.C1PreviewActionFlags)
        Me.PreviewControl.ColorMode = False
        resources.ApplyResources(Me.PreviewControl, StringTable.ReadString(27297))
        Me.PreviewControl.Document = Nothing
        Me.PreviewControl.ExportDirectory = Nothing
        Me.PreviewControl.ExportFileName = Nothing
        Me.PreviewControl.Landscape = False
        Me.PreviewControl.Name = StringTable.ReadString(27297)
        Me.PreviewControl.NavigationPanel = True
        Me.PreviewControl.PaperKind = System.Drawing.Printing.PaperKind.Custom
        Me.PreviewControl.PrintDocument = Nothing
        Me.PreviewControl.S1MultiDocument = Nothing
        Me.PreviewControl.ShowToolBars = True
        Me.PreviewControl.ZoomFactor = 1.0R
        Me.PreviewControl.ZoomMode = C1.Win.C1Preview.ZoomModeEnum.WholePage
        '
        'PreviewForm
        '
        resources.ApplyResources(Me, StringTable.ReadString(39805))
        Me.Controls.Add(Me.PreviewControl)
        Me.Name = StringTable.ReadString(27951)
        Me.ResumeLayout(False)

    End Sub
End Class
End Namespace
