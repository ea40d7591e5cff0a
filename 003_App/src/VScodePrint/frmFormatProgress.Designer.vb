Namespace VScodePrint
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmFormatProgress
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmFormatProgress))
        Me.ProductVersionLabel = New System.Windows.Forms.Label()
        Me.CancelButton = New System.Windows.Forms.Button()
        Me.ProjectNameLabel = New System.Windows.Forms.Label()
        Me.ProjectItemNameLabel = New System.Windows.Forms.Label()
        Me.txtProjectName = New System.Windows.Forms.TextBox()
        Me.txtProjectItemName = New System.Windows.Forms.TextBox()
        Me.ssMain = New System.Windows.Forms.StatusStrip()
        Me.StatusLabel = New System.Windows.Forms.ToolStripStatusLabel()
        Me.FormTitlePictureBox = New System.Windows.Forms.PictureBox()
        Me.HourGlassPictureBox = New System.Windows.Forms.PictureBox()
        Me.ssMain.SuspendLayout()
        CType(Me.FormTitlePictureBox, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.HourGlassPictureBox, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'ProductVersionLabel
        '
        resources.ApplyResources(Me.ProductVersionLabel, "lblProductVersion")
        Me.ProductVersionLabel.BackColor = System.Drawing.Color.Transparent
        Me.ProductVersionLabel.Cursor = System.Windows.Forms.Cursors.Default
        Me.ProductVersionLabel.ForeColor = System.Drawing.Color.FromArgb(CType(CType(64, Byte), Integer), CType(CType(64, Byte), Integer), CType(CType(64, Byte), Integer))
        Me.ProductVersionLabel.Name = "lblProductVersion"
        '
        'CancelButton
        '
        resources.ApplyResources(Me.CancelButton, "cmdCancel")
        Me.CancelButton.BackColor = System.Drawing.Color.WhiteSmoke
        Me.CancelButton.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.CancelButton.ForeColor = System.Drawing.Color.Black
        Me.CancelButton.Name = "cmdCancel"
        Me.CancelButton.UseVisualStyleBackColor = False
        '
        'ProjectNameLabel
        '
        resources.ApplyResources(Me.ProjectNameLabel, "Label1")
        Me.ProjectNameLabel.ForeColor = System.Drawing.Color.Black
        Me.ProjectNameLabel.Name = "Label1"
        '
        'ProjectItemNameLabel
        '
        resources.ApplyResources(Me.ProjectItemNameLabel, "lblProjectItemName")
        Me.ProjectItemNameLabel.ForeColor = System.Drawing.Color.Black
        Me.ProjectItemNameLabel.Name = "lblProjectItemName"
        '
        'txtProjectName
        '
        resources.ApplyResources(Me.txtProjectName, "txtProjectName")
        Me.txtProjectName.BackColor = System.Drawing.SystemColors.ControlLightLight
        Me.txtProjectName.Name = "txtProjectName"
        Me.txtProjectName.ReadOnly = True
        '
        'txtProjectItemName
        '
        resources.ApplyResources(Me.txtProjectItemName, "txtProjectItemName")
        Me.txtProjectItemName.BackColor = System.Drawing.SystemColors.ControlLightLight
        Me.txtProjectItemName.Name = "txtProjectItemName"
        Me.txtProjectItemName.ReadOnly = True
        '
        'ssMain
        '
        Me.ssMain.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.StatusLabel})
        resources.ApplyResources(Me.ssMain, "ssMain")
        Me.ssMain.Name = "ssMain"
        '
        'StatusLabel
        '
        Me.StatusLabel.Name = "tssStatus"
        resources.ApplyResources(Me.StatusLabel, "tssStatus")
        '
        'FormTitlePictureBox
        '
        Me.FormTitlePictureBox.BackgroundImage = Global.App.ImageResources.Form_Title_Canvas
        resources.ApplyResources(Me.FormTitlePictureBox, "picFormTitle")
        Me.FormTitlePictureBox.Image = Global.App.ImageResources.FormTitle
        Me.FormTitlePictureBox.Name = "picFormTitle"
        Me.FormTitlePictureBox.TabStop = False
        '
        'HourGlassPictureBox
        '
        resources.ApplyResources(Me.HourGlassPictureBox, "picHourGlass")
        Me.HourGlassPictureBox.Name = "picHourGlass"
        Me.HourGlassPictureBox.TabStop = False
        '
        'frmFormatProgress
        '
        resources.ApplyResources(Me, "$this")
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ControlBox = False
        Me.Controls.Add(Me.FormTitlePictureBox)
        Me.Controls.Add(Me.ssMain)
        Me.Controls.Add(Me.CancelButton)
        Me.Controls.Add(Me.txtProjectItemName)
        Me.Controls.Add(Me.HourGlassPictureBox)
        Me.Controls.Add(Me.txtProjectName)
        Me.Controls.Add(Me.ProjectItemNameLabel)
        Me.Controls.Add(Me.ProjectNameLabel)
        Me.Controls.Add(Me.ProductVersionLabel)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle
        Me.Name = "frmFormatProgress"
        Me.TopMost = True
        Me.ssMain.ResumeLayout(False)
        Me.ssMain.PerformLayout()
        CType(Me.FormTitlePictureBox, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.HourGlassPictureBox, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents ProductVersionLabel As System.Windows.Forms.Label
    Friend Shadows WithEvents CancelButton As System.Windows.Forms.Button
    Friend WithEvents HourGlassPictureBox As System.Windows.Forms.PictureBox
    Friend WithEvents ProjectNameLabel As System.Windows.Forms.Label
    Friend WithEvents ProjectItemNameLabel As System.Windows.Forms.Label
    Private WithEvents txtProjectName As System.Windows.Forms.TextBox
    Private WithEvents txtProjectItemName As System.Windows.Forms.TextBox
    Private WithEvents ssMain As System.Windows.Forms.StatusStrip
    Friend WithEvents StatusLabel As System.Windows.Forms.ToolStripStatusLabel
    Friend WithEvents FormTitlePictureBox As System.Windows.Forms.PictureBox
End Class
End Namespace
