Namespace App
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class SolutionLoaderProgressForm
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(SolutionLoaderProgressForm))
        Me.ImgCustomSelection = New System.Windows.Forms.ImageList(Me.components)
        Me.StateImageList = New System.Windows.Forms.ImageList(Me.components)
        Me.btnCancel = New System.Windows.Forms.Button()
        Me.LblWarning = New System.Windows.Forms.Label()
        Me.StatusStripStMain = New System.Windows.Forms.StatusStrip()
        Me.TssMain = New System.Windows.Forms.ToolStripStatusLabel()
        Me.PicHourglass = New System.Windows.Forms.PictureBox()
        Me.PicFormTitle = New System.Windows.Forms.PictureBox()
        Me.StatusStripStMain.SuspendLayout()
        CType(Me.PicHourglass, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.PicFormTitle, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'imgCustomSelection
        '
        Me.ImgCustomSelection.ImageStream = CType(resources.GetObject("imgCustomSelection.ImageStream"), System.Windows.Forms.ImageListStreamer)
        Me.ImgCustomSelection.TransparentColor = System.Drawing.Color.Transparent
        Me.ImgCustomSelection.Images.SetKeyName(0, "")
        Me.ImgCustomSelection.Images.SetKeyName(1, "")
        Me.ImgCustomSelection.Images.SetKeyName(2, "")
        Me.ImgCustomSelection.Images.SetKeyName(3, "")
        Me.ImgCustomSelection.Images.SetKeyName(4, "")
        Me.ImgCustomSelection.Images.SetKeyName(5, "")
        Me.ImgCustomSelection.Images.SetKeyName(6, "")
        Me.ImgCustomSelection.Images.SetKeyName(7, "")
        Me.ImgCustomSelection.Images.SetKeyName(8, "")
        Me.ImgCustomSelection.Images.SetKeyName(9, "")
        Me.ImgCustomSelection.Images.SetKeyName(10, "Form_Title_Canvas.ico")
        Me.ImgCustomSelection.Images.SetKeyName(11, "Main_Ribbon_Icon.ico")
        Me.ImgCustomSelection.Images.SetKeyName(12, "COM_Component.ico")
        Me.ImgCustomSelection.Images.SetKeyName(13, "FSM_Component.ico")
        Me.ImgCustomSelection.Images.SetKeyName(14, "NonUI_Component.ico")
        Me.ImgCustomSelection.Images.SetKeyName(15, "Core_Outlines.ico")
        Me.ImgCustomSelection.Images.SetKeyName(16, "Core_Outlines_Contracts_Module.ico")
        Me.ImgCustomSelection.Images.SetKeyName(17, "Core_Outlines_Contracts_Base.ico")
        Me.ImgCustomSelection.Images.SetKeyName(18, "Core_Outlines_Contracts_Dialogues.ico")
        Me.ImgCustomSelection.Images.SetKeyName(19, "Core_Outlines_Contracts_Conversations.ico")
        Me.ImgCustomSelection.Images.SetKeyName(20, "Core_Outlines_Contracts_Support.ico")
        Me.ImgCustomSelection.Images.SetKeyName(21, "Core_Outlines_CallReps.ico")
        Me.ImgCustomSelection.Images.SetKeyName(22, "Core_Outlines_Events.ico")
        Me.ImgCustomSelection.Images.SetKeyName(23, "Core_Outlines_Branding.ico")
        Me.ImgCustomSelection.Images.SetKeyName(24, "Core_Printing.ico")
        '
        'StateImageList
        '
        Me.StateImageList.ImageStream = CType(resources.GetObject("StateImageList.ImageStream"), System.Windows.Forms.ImageListStreamer)
        Me.StateImageList.TransparentColor = System.Drawing.Color.Transparent
        Me.StateImageList.Images.SetKeyName(0, "")
        Me.StateImageList.Images.SetKeyName(1, "Check_Mark.ico")
        Me.StateImageList.Images.SetKeyName(2, "Warning_Triangle.ico")
        Me.StateImageList.Images.SetKeyName(3, "Error_Check_Mark.ico")
        '
        'btnCancel
        '
        resources.ApplyResources(Me.btnCancel, "btnCancel")
        Me.btnCancel.ForeColor = System.Drawing.Color.Black
        Me.btnCancel.Name = "btnCancel"
        Me.btnCancel.UseVisualStyleBackColor = True
        Me.btnCancel.UseWaitCursor = True
        '
        'lblWarning
        '
        resources.ApplyResources(Me.LblWarning, "lblWarning")
        Me.LblWarning.BackColor = System.Drawing.SystemColors.Control
        Me.LblWarning.ForeColor = System.Drawing.SystemColors.ControlText
        Me.LblWarning.Name = "lblWarning"
        Me.LblWarning.UseWaitCursor = True
        '
        'StatusStripStMain
        '
        Me.StatusStripStMain.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.TssMain})
        resources.ApplyResources(Me.StatusStripStMain, "StatusStripStMain")
        Me.StatusStripStMain.Name = "StatusStripStMain"
        Me.StatusStripStMain.UseWaitCursor = True
        '
        'tssMain
        '
        Me.TssMain.BackColor = System.Drawing.SystemColors.Control
        Me.TssMain.BorderStyle = System.Windows.Forms.Border3DStyle.Sunken
        Me.TssMain.ForeColor = System.Drawing.Color.Black
        Me.TssMain.Name = "tssMain"
        resources.ApplyResources(Me.TssMain, "tssMain")
        Me.TssMain.Spring = True
        '
        'picHourglass
        '
        resources.ApplyResources(Me.PicHourglass, "picHourglass")
        Me.PicHourglass.Name = "picHourglass"
        Me.PicHourglass.TabStop = False
        Me.PicHourglass.UseWaitCursor = True
        '
        'picFormTitle
        '
        Me.PicFormTitle.BackgroundImage = ImageResources.Form_Title_Canvas
        resources.ApplyResources(Me.PicFormTitle, "picFormTitle")
        Me.PicFormTitle.Image = ImageResources.FormTitle
        Me.PicFormTitle.Name = "picFormTitle"
        Me.PicFormTitle.TabStop = False
        '
        'frmSolutionLoaderProgress
        '
        resources.ApplyResources(Me, "$this")
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.BackColor = System.Drawing.SystemColors.Control
        Me.ControlBox = False
        Me.Controls.Add(Me.PicFormTitle)
        Me.Controls.Add(Me.PicHourglass)
        Me.Controls.Add(Me.StatusStripStMain)
        Me.Controls.Add(Me.LblWarning)
        Me.Controls.Add(Me.btnCancel)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedToolWindow
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "frmSolutionLoaderProgress"
        Me.TopMost = True
        Me.StatusStripStMain.ResumeLayout(False)
        Me.StatusStripStMain.PerformLayout()
        CType(Me.PicHourglass, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.PicFormTitle, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents ImgCustomSelection As System.Windows.Forms.ImageList
    Friend WithEvents StateImageList As System.Windows.Forms.ImageList
    Private WithEvents btnCancel As System.Windows.Forms.Button
    Friend WithEvents LblWarning As System.Windows.Forms.Label
    Private WithEvents StatusStripStMain As System.Windows.Forms.StatusStrip
    Friend WithEvents TssMain As System.Windows.Forms.ToolStripStatusLabel
    Friend WithEvents PicHourglass As System.Windows.Forms.PictureBox
    Friend WithEvents PicFormTitle As System.Windows.Forms.PictureBox
End Class
End Namespace
