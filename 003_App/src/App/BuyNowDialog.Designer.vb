Namespace App
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class BuyNowDialog
    Inherits System.Windows.Forms.Form

    <System.Diagnostics.DebuggerNonUserCode()> _
    Friend Sub New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

    End Sub

    Friend WithEvents Line2Label As System.Windows.Forms.Label
    Friend WithEvents Line1Label As System.Windows.Forms.Label
    Friend WithEvents ProductVersionLabel As System.Windows.Forms.Label
    Friend WithEvents CopyRight1Label As System.Windows.Forms.Label
    Friend WithEvents CopyRight2Label As System.Windows.Forms.Label
    Friend WithEvents OkButton As System.Windows.Forms.Button
    Friend WithEvents Website As System.Windows.Forms.LinkLabel
    Friend WithEvents Notice As System.Windows.Forms.Label
    Friend WithEvents FormTitle As System.Windows.Forms.PictureBox
    Friend WithEvents BuyingOptions As System.Windows.Forms.Button


    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    Private Sub InitializeComponent()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(BuyNowDialog))
        Me.Line2Label = New System.Windows.Forms.Label()
        Me.Line1Label = New System.Windows.Forms.Label()
        Me.ProductVersionLabel = New System.Windows.Forms.Label()
        Me.CopyRight1Label = New System.Windows.Forms.Label()
        Me.CopyRight2Label = New System.Windows.Forms.Label()
        Me.OkButton = New System.Windows.Forms.Button()
        Me.Website = New System.Windows.Forms.LinkLabel()
        Me.Notice = New System.Windows.Forms.Label()
        Me.BuyingOptions = New System.Windows.Forms.Button()
        Me.FormTitle = New System.Windows.Forms.PictureBox()
        CType(Me.FormTitle, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'lblLine2
        '
        resources.ApplyResources(Me.Line2Label, "lblLine2")
        Me.Line2Label.BackColor = System.Drawing.SystemColors.ControlLightLight
        Me.Line2Label.ForeColor = System.Drawing.SystemColors.ControlLightLight
        Me.Line2Label.Name = "lblLine2"
        '
        'lblLine1
        '
        resources.ApplyResources(Me.Line1Label, "lblLine1")
        Me.Line1Label.BackColor = System.Drawing.SystemColors.ControlDark
        Me.Line1Label.Name = "lblLine1"
        '
        'lblProductVersion
        '
        resources.ApplyResources(Me.ProductVersionLabel, "lblProductVersion")
        Me.ProductVersionLabel.BackColor = System.Drawing.Color.Transparent
        Me.ProductVersionLabel.Cursor = System.Windows.Forms.Cursors.Default
        Me.ProductVersionLabel.ForeColor = System.Drawing.Color.FromArgb(CType(CType(64, Byte), Integer), CType(CType(64, Byte), Integer), CType(CType(64, Byte), Integer))
        Me.ProductVersionLabel.Name = "lblProductVersion"
        '
        'lblCopyRight_1
        '
        resources.ApplyResources(Me.CopyRight1Label, "lblCopyRight_1")
        Me.CopyRight1Label.BackColor = System.Drawing.Color.Transparent
        Me.CopyRight1Label.Cursor = System.Windows.Forms.Cursors.WaitCursor
        Me.CopyRight1Label.ForeColor = System.Drawing.SystemColors.ControlText
        Me.CopyRight1Label.Name = "lblCopyRight_1"
        '
        'lblCopyRight_2
        '
        resources.ApplyResources(Me.CopyRight2Label, "lblCopyRight_2")
        Me.CopyRight2Label.BackColor = System.Drawing.Color.Transparent
        Me.CopyRight2Label.Cursor = System.Windows.Forms.Cursors.WaitCursor
        Me.CopyRight2Label.ForeColor = System.Drawing.SystemColors.ControlText
        Me.CopyRight2Label.Name = "lblCopyRight_2"
        '
        'cmdOK
        '
        resources.ApplyResources(Me.OkButton, "cmdOK")
        Me.OkButton.DialogResult = System.Windows.Forms.DialogResult.OK
        Me.OkButton.Name = "cmdOK"
        '
        'lblWebsite
        '
        resources.ApplyResources(Me.Website, "lblWebsite")
        Me.Website.BackColor = System.Drawing.Color.Transparent
        Me.Website.ForeColor = System.Drawing.Color.FromArgb(CType(CType(224, Byte), Integer), CType(CType(224, Byte), Integer), CType(CType(224, Byte), Integer))
        Me.Website.LinkColor = System.Drawing.SystemColors.HotTrack
        Me.Website.Name = "lblWebsite"
        Me.Website.TabStop = True
        Me.Website.UseCompatibleTextRendering = True
        '
        'lblNotice
        '
        resources.ApplyResources(Me.Notice, "lblNotice")
        Me.Notice.BackColor = System.Drawing.Color.Transparent
        Me.Notice.ForeColor = System.Drawing.SystemColors.ControlText
        Me.Notice.Name = "lblNotice"
        '
        'cmdBuyingOptions
        '
        resources.ApplyResources(Me.BuyingOptions, "cmdBuyingOptions")
        Me.BuyingOptions.ForeColor = System.Drawing.Color.Teal
        Me.BuyingOptions.Image = ImageResources.Cart
        Me.BuyingOptions.Name = "cmdBuyingOptions"
        Me.BuyingOptions.UseVisualStyleBackColor = True
        '
        'picFormTitle
        '
        Me.FormTitle.BackgroundImage = ImageResources.Form_Title_Canvas
        resources.ApplyResources(Me.FormTitle, "picFormTitle")
        Me.FormTitle.Name = "picFormTitle"
        Me.FormTitle.TabStop = False
        '
        'frmBuyNow
        '
        Me.BackColor = System.Drawing.SystemColors.Control
        resources.ApplyResources(Me, "$this")
        Me.ControlBox = False
        Me.Controls.Add(Me.BuyingOptions)
        Me.Controls.Add(Me.FormTitle)
        Me.Controls.Add(Me.Line2Label)
        Me.Controls.Add(Me.Line1Label)
        Me.Controls.Add(Me.ProductVersionLabel)
        Me.Controls.Add(Me.CopyRight1Label)
        Me.Controls.Add(Me.CopyRight2Label)
        Me.Controls.Add(Me.OkButton)
        Me.Controls.Add(Me.Website)
        Me.Controls.Add(Me.Notice)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedToolWindow
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "frmBuyNow"
        CType(Me.FormTitle, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub

End Class
End Namespace
