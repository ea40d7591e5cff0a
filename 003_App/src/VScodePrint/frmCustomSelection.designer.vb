Namespace VScodePrint
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmCustomSelection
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
        Me.components = New System.ComponentModel.Container()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmCustomSelection))
        Me.BottomToolBar = New System.Windows.Forms.ToolBar()
        Me.RefreshButton = New System.Windows.Forms.ToolBarButton()
        Me.SaveButton = New System.Windows.Forms.ToolBarButton()
        Me.RestoreButton = New System.Windows.Forms.ToolBarButton()
        Me.ToolbarImages = New System.Windows.Forms.ImageList(Me.components)
        Me.FileSaveDialog = New System.Windows.Forms.SaveFileDialog()
        Me.ToolTips = New System.Windows.Forms.ToolTip(Me.components)
        Me.FileOpenDialog = New System.Windows.Forms.OpenFileDialog()
        Me.ssStatus = New System.Windows.Forms.StatusStrip()
        Me.StatusLabel = New System.Windows.Forms.ToolStripStatusLabel()
        Me.StateImages = New System.Windows.Forms.ImageList(Me.components)
        Me.CustomSelectionImages = New System.Windows.Forms.ImageList(Me.components)
        Me.WaitPanel = New System.Windows.Forms.Panel()
        Me.WaitLabel = New System.Windows.Forms.Label()
        Me.picTreeView = New System.Windows.Forms.PictureBox()
        Me.tsMain = New System.Windows.Forms.ToolStrip()
        Me.tsPreview = New System.Windows.Forms.ToolStripButton()
        Me.tsPrint = New System.Windows.Forms.ToolStripButton()
        Me.tsExport = New System.Windows.Forms.ToolStripButton()
        Me.Separator2 = New System.Windows.Forms.ToolStripSeparator()
        Me.Separator1 = New System.Windows.Forms.ToolStripSeparator()
        Me.DumpButton = New System.Windows.Forms.Button()
        Me.ssStatus.SuspendLayout()
        Me.WaitPanel.SuspendLayout()
        CType(Me.picTreeView, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.tsMain.SuspendLayout()
        Me.SuspendLayout()
        '
        'BottomToolBar
        '
        resources.ApplyResources(Me.BottomToolBar, "tbrBottom")
        Me.BottomToolBar.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.BottomToolBar.Buttons.AddRange(New System.Windows.Forms.ToolBarButton() {Me.RefreshButton, Me.SaveButton, Me.RestoreButton})
        Me.BottomToolBar.ImageList = Me.ToolbarImages
        Me.BottomToolBar.Name = "tbrBottom"
        '
        'RefreshButton
        '
        resources.ApplyResources(Me.RefreshButton, "btnRefresh")
        Me.RefreshButton.Name = "btnRefresh"
        Me.RefreshButton.Tag = "Reset"
        '
        'SaveButton
        '
        resources.ApplyResources(Me.SaveButton, "btnSave")
        Me.SaveButton.Name = "btnSave"
        Me.SaveButton.Tag = "Save"
        '
        'RestoreButton
        '
        resources.ApplyResources(Me.RestoreButton, "btnRestore")
        Me.RestoreButton.Name = "btnRestore"
        Me.RestoreButton.Tag = "Restore"
        '
        'ToolbarImages
        '
        Me.ToolbarImages.ImageStream = CType(resources.GetObject("imgToolbars.ImageStream"), System.Windows.Forms.ImageListStreamer)
        Me.ToolbarImages.TransparentColor = System.Drawing.Color.Transparent
        Me.ToolbarImages.Images.SetKeyName(0, "")
        Me.ToolbarImages.Images.SetKeyName(1, "")
        Me.ToolbarImages.Images.SetKeyName(2, "")
        Me.ToolbarImages.Images.SetKeyName(3, "")
        Me.ToolbarImages.Images.SetKeyName(4, "")
        Me.ToolbarImages.Images.SetKeyName(5, "")
        '
        'FileSaveDialog
        '
        Me.FileSaveDialog.FileName = "doSaveFile"
        '
        'ssStatus
        '
        Me.ssStatus.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.StatusLabel})
        resources.ApplyResources(Me.ssStatus, "ssStatus")
        Me.ssStatus.Name = "ssStatus"
        '
        'StatusLabel
        '
        Me.StatusLabel.Name = "tssStatus"
        resources.ApplyResources(Me.StatusLabel, "tssStatus")
        Me.StatusLabel.Spring = True
        '
        'StateImages
        '
        Me.StateImages.ImageStream = CType(resources.GetObject("StateImageList.ImageStream"), System.Windows.Forms.ImageListStreamer)
        Me.StateImages.TransparentColor = System.Drawing.Color.Transparent
        Me.StateImages.Images.SetKeyName(0, "")
        Me.StateImages.Images.SetKeyName(1, "")
        Me.StateImages.Images.SetKeyName(2, "")
        Me.StateImages.Images.SetKeyName(3, "")
        '
        'CustomSelectionImages
        '
        Me.CustomSelectionImages.ImageStream = CType(resources.GetObject("imgCustomSelection.ImageStream"), System.Windows.Forms.ImageListStreamer)
        Me.CustomSelectionImages.TransparentColor = System.Drawing.Color.Transparent
        Me.CustomSelectionImages.Images.SetKeyName(0, "doc.gif")
        Me.CustomSelectionImages.Images.SetKeyName(1, "VBX.gif")
        Me.CustomSelectionImages.Images.SetKeyName(2, "VSProject.gif")
        Me.CustomSelectionImages.Images.SetKeyName(3, "ERP_File_Project.gif")
        Me.CustomSelectionImages.Images.SetKeyName(4, "VSSolutionItems.gif")
        Me.CustomSelectionImages.Images.SetKeyName(5, "VSSolution.gif")
        Me.CustomSelectionImages.Images.SetKeyName(6, "CS.gif")
        Me.CustomSelectionImages.Images.SetKeyName(7, "C.gif")
        Me.CustomSelectionImages.Images.SetKeyName(8, "VB.gif")
        Me.CustomSelectionImages.Images.SetKeyName(9, "MEnum.gif")
        '
        'WaitPanel
        '
        resources.ApplyResources(Me.WaitPanel, "pnlWait")
        Me.WaitPanel.Controls.Add(Me.WaitLabel)
        Me.WaitPanel.Name = "pnlWait"
        '
        'WaitLabel
        '
        Me.WaitLabel.BackColor = System.Drawing.Color.FromArgb(CType(CType(64, Byte), Integer), CType(CType(64, Byte), Integer), CType(CType(64, Byte), Integer))
        resources.ApplyResources(Me.WaitLabel, "lblWait")
        Me.WaitLabel.ForeColor = System.Drawing.Color.White
        Me.WaitLabel.Name = "lblWait"
        '
        'picTreeView
        '
        resources.ApplyResources(Me.picTreeView, "picTreeView")
        Me.picTreeView.Name = "picTreeView"
        Me.picTreeView.TabStop = False
        '
        'tsMain
        '
        Me.tsMain.GripStyle = System.Windows.Forms.ToolStripGripStyle.Hidden
        Me.tsMain.ImageScalingSize = New System.Drawing.Size(32, 32)
        Me.tsMain.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.tsPreview, Me.tsPrint, Me.tsExport, Me.Separator2, Me.Separator1})
        resources.ApplyResources(Me.tsMain, "tsMain")
        Me.tsMain.Name = "tsMain"
        '
        'tsPreview
        '
        resources.ApplyResources(Me.tsPreview, "tsPreview")
        Me.tsPreview.Name = "tsPreview"
        '
        'tsPrint
        '
        resources.ApplyResources(Me.tsPrint, "tsPrint")
        Me.tsPrint.Name = "tsPrint"
        '
        'tsExport
        '
        resources.ApplyResources(Me.tsExport, "tsExport")
        Me.tsExport.Name = "tsExport"
        '
        'Separator2
        '
        Me.Separator2.Name = "ToolStripSeparator2"
        resources.ApplyResources(Me.Separator2, "ToolStripSeparator2")
        '
        'Separator1
        '
        Me.Separator1.Name = "ToolStripSeparator1"
        resources.ApplyResources(Me.Separator1, "ToolStripSeparator1")
        '
        'DumpButton
        '
        resources.ApplyResources(Me.DumpButton, "btnDump")
        Me.DumpButton.Name = "btnDump"
        Me.DumpButton.UseVisualStyleBackColor = True
        '
        'frmCustomSelection
        '
        resources.ApplyResources(Me, "$this")
        Me.Controls.Add(Me.DumpButton)
        Me.Controls.Add(Me.WaitPanel)
        Me.Controls.Add(Me.tsMain)
        Me.Controls.Add(Me.ssStatus)
        Me.Controls.Add(Me.picTreeView)
        Me.Controls.Add(Me.BottomToolBar)
        Me.Name = "frmCustomSelection"
        Me.ssStatus.ResumeLayout(False)
        Me.ssStatus.PerformLayout()
        Me.WaitPanel.ResumeLayout(False)
        CType(Me.picTreeView, System.ComponentModel.ISupportInitialize).EndInit()
        Me.tsMain.ResumeLayout(False)
        Me.tsMain.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

    Friend WithEvents BottomToolBar As System.Windows.Forms.ToolBar
    Friend WithEvents RefreshButton As System.Windows.Forms.ToolBarButton
    Friend WithEvents SaveButton As System.Windows.Forms.ToolBarButton
    Friend WithEvents RestoreButton As System.Windows.Forms.ToolBarButton
    Friend WithEvents ToolbarImages As System.Windows.Forms.ImageList
    Friend WithEvents FileSaveDialog As System.Windows.Forms.SaveFileDialog
    Friend WithEvents ToolTips As System.Windows.Forms.ToolTip
    Friend WithEvents FileOpenDialog As System.Windows.Forms.OpenFileDialog
    Private WithEvents picTreeView As System.Windows.Forms.PictureBox
    Private WithEvents ssStatus As System.Windows.Forms.StatusStrip
    Friend WithEvents StatusLabel As System.Windows.Forms.ToolStripStatusLabel
    Friend WithEvents StateImages As System.Windows.Forms.ImageList
    Friend WithEvents CustomSelectionImages As System.Windows.Forms.ImageList
    Friend WithEvents WaitPanel As System.Windows.Forms.Panel
    Friend WithEvents WaitLabel As System.Windows.Forms.Label
    Private WithEvents tsMain As System.Windows.Forms.ToolStrip
    Private WithEvents tsPreview As System.Windows.Forms.ToolStripButton
    Private WithEvents tsPrint As System.Windows.Forms.ToolStripButton
    Private WithEvents tsExport As System.Windows.Forms.ToolStripButton
    Friend WithEvents Separator2 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents Separator1 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents DumpButton As System.Windows.Forms.Button
End Class
End Namespace
