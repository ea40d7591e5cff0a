Namespace VScodePrint
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmGenerateProgress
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmGenerateProgress))
        Me.ProductVersionLabel = New System.Windows.Forms.Label()
        Me.btnCancel = New System.Windows.Forms.Button()
        Me.lblFormatting = New System.Windows.Forms.Label()
        Me.GenerateProgressBar = New System.Windows.Forms.ProgressBar()
        Me.StatusStripMain = New System.Windows.Forms.StatusStrip()
        Me.StatusLabel = New System.Windows.Forms.ToolStripStatusLabel()
        Me.FormTitlePicture = New System.Windows.Forms.PictureBox()
        Me.StatusStripMain.SuspendLayout()
        CType(Me.FormTitlePicture, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'ProductVersionLabel
        '
        resources.ApplyResources(Me.ProductVersionLabel, "lblProductVersion")
        Me.ProductVersionLabel.BackColor = System.Drawing.Color.Transparent
        Me.ProductVersionLabel.Cursor = System.Windows.Forms.Cursors.Default
        Me.ProductVersionLabel.ForeColor = System.Drawing.SystemColors.ControlText
        Me.ProductVersionLabel.Name = "lblProductVersion"
        '
        'btnCancel
        '
        resources.ApplyResources(Me.btnCancel, "btnCancel")
        Me.btnCancel.Name = "btnCancel"
        Me.btnCancel.UseVisualStyleBackColor = True
        '
        'lblFormatting
        '
        Me.lblFormatting.ForeColor = System.Drawing.Color.DimGray
        resources.ApplyResources(Me.lblFormatting, "lblFormatting")
        Me.lblFormatting.Name = "lblFormatting"
        '
        'GenerateProgressBar
        '
        resources.ApplyResources(Me.GenerateProgressBar, "pbrGenerate")
        Me.GenerateProgressBar.Name = "pbrGenerate"
        Me.GenerateProgressBar.Step = 1
        '
        'StatusStripMain
        '
        Me.StatusStripMain.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.StatusLabel})
        resources.ApplyResources(Me.StatusStripMain, "StatusStripMain")
        Me.StatusStripMain.Name = "StatusStripMain"
        '
        'StatusLabel
        '
        Me.StatusLabel.Name = "tssMain"
        resources.ApplyResources(Me.StatusLabel, "tssMain")
        Me.StatusLabel.Spring = True
        '
        'FormTitlePicture
        '
        Me.FormTitlePicture.BackgroundImage = Global.App.ImageResources.Form_Title_Canvas
        resources.ApplyResources(Me.FormTitlePicture, "picFormTitle")
        Me.FormTitlePicture.Image = Global.App.ImageResources.FormTitle
        Me.FormTitlePicture.Name = "picFormTitle"
        Me.FormTitlePicture.TabStop = False
        '
        'frmGenerateProgress
        '
        resources.ApplyResources(Me, "$this")
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ControlBox = False
        Me.Controls.Add(Me.FormTitlePicture)
        Me.Controls.Add(Me.StatusStripMain)
        Me.Controls.Add(Me.ProductVersionLabel)
        Me.Controls.Add(Me.btnCancel)
        Me.Controls.Add(Me.lblFormatting)
        Me.Controls.Add(Me.GenerateProgressBar)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle
        Me.Name = "frmGenerateProgress"
        Me.StatusStripMain.ResumeLayout(False)
        Me.StatusStripMain.PerformLayout()
        CType(Me.FormTitlePicture, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents ProductVersionLabel As System.Windows.Forms.Label
    Private WithEvents btnCancel As System.Windows.Forms.Button
    Private WithEvents lblFormatting As System.Windows.Forms.Label
    Friend WithEvents GenerateProgressBar As System.Windows.Forms.ProgressBar
    Private WithEvents StatusStripMain As System.Windows.Forms.StatusStrip
    Friend WithEvents StatusLabel As System.Windows.Forms.ToolStripStatusLabel
    Friend WithEvents FormTitlePicture As System.Windows.Forms.PictureBox
End Class
End Namespace
