Namespace App
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class AboutBox
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing Then
            If Not (components Is Nothing) Then
                components.Dispose()
            End If
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(AboutBox))
        Me.OkButton = New System.Windows.Forms.Button
        Me.ProductVersionLabel = New System.Windows.Forms.Label
        Me.CopyRight1Label = New System.Windows.Forms.Label
        Me.CopyRight2Label = New System.Windows.Forms.Label
        Me.NoticeLabel = New System.Windows.Forms.Label
        Me.SeparatorLabel = New System.Windows.Forms.Label
        Me.ShadowLabel = New System.Windows.Forms.Label
        Me.WebsiteLink = New System.Windows.Forms.LinkLabel
        Me.FormTitlePicture = New System.Windows.Forms.PictureBox
        CType(Me.FormTitlePicture, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'cmdOK
        '
        resources.ApplyResources(Me.OkButton, "cmdOK")
        Me.OkButton.DialogResult = System.Windows.Forms.DialogResult.OK
        Me.OkButton.Name = "cmdOK"
        '
        'lblProductVersion
        '
        resources.ApplyResources(Me.ProductVersionLabel, "lblProductVersion")
        Me.ProductVersionLabel.BackColor = System.Drawing.Color.Transparent
        Me.ProductVersionLabel.Cursor = System.Windows.Forms.Cursors.Default
        Me.ProductVersionLabel.ForeColor = System.Drawing.SystemColors.ControlText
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
        'lblNotice
        '
        resources.ApplyResources(Me.NoticeLabel, "lblNotice")
        Me.NoticeLabel.BackColor = System.Drawing.Color.Transparent
        Me.NoticeLabel.ForeColor = System.Drawing.SystemColors.ControlText
        Me.NoticeLabel.Name = "lblNotice"
        '
        'Label3
        '
        resources.ApplyResources(Me.SeparatorLabel, "Label3")
        Me.SeparatorLabel.BackColor = System.Drawing.SystemColors.ControlLightLight
        Me.SeparatorLabel.ForeColor = System.Drawing.SystemColors.ControlLightLight
        Me.SeparatorLabel.Name = "Label3"
        '
        'Label4
        '
        resources.ApplyResources(Me.ShadowLabel, "Label4")
        Me.ShadowLabel.BackColor = System.Drawing.SystemColors.ControlDark
        Me.ShadowLabel.Name = "Label4"
        '
        'lblWebsite
        '
        resources.ApplyResources(Me.WebsiteLink, "lblWebsite")
        Me.WebsiteLink.BackColor = System.Drawing.Color.Transparent
        Me.WebsiteLink.ForeColor = System.Drawing.Color.FromArgb(CType(CType(224, Byte), Integer), CType(CType(224, Byte), Integer), CType(CType(224, Byte), Integer))
        Me.WebsiteLink.LinkColor = System.Drawing.SystemColors.HotTrack
        Me.WebsiteLink.Name = "lblWebsite"
        Me.WebsiteLink.TabStop = True
        Me.WebsiteLink.UseCompatibleTextRendering = True
        '
        'picFormTitle
        '
        Me.FormTitlePicture.BackgroundImage = ImageResources.Form_Title_Canvas
        resources.ApplyResources(Me.FormTitlePicture, "picFormTitle")
        Me.FormTitlePicture.Image = ImageResources.FormTitle
        Me.FormTitlePicture.Name = "picFormTitle"
        Me.FormTitlePicture.TabStop = False
        '
        'cAbout
        '
        resources.ApplyResources(Me, "$this")
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.BackColor = System.Drawing.SystemColors.Control
        Me.ControlBox = False
        Me.Controls.Add(Me.FormTitlePicture)
        Me.Controls.Add(Me.WebsiteLink)
        Me.Controls.Add(Me.SeparatorLabel)
        Me.Controls.Add(Me.ShadowLabel)
        Me.Controls.Add(Me.OkButton)
        Me.Controls.Add(Me.ProductVersionLabel)
        Me.Controls.Add(Me.CopyRight1Label)
        Me.Controls.Add(Me.NoticeLabel)
        Me.Controls.Add(Me.CopyRight2Label)
        Me.DoubleBuffered = True
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedToolWindow
        Me.Name = "cAbout"
        Me.TopMost = True
        CType(Me.FormTitlePicture, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents OkButton As System.Windows.Forms.Button
    Friend WithEvents ProductVersionLabel As System.Windows.Forms.Label
    Friend WithEvents CopyRight1Label As System.Windows.Forms.Label
    Friend WithEvents CopyRight2Label As System.Windows.Forms.Label
    Friend WithEvents NoticeLabel As System.Windows.Forms.Label
    Friend WithEvents SeparatorLabel As System.Windows.Forms.Label
    Friend WithEvents ShadowLabel As System.Windows.Forms.Label
    Friend WithEvents WebsiteLink As System.Windows.Forms.LinkLabel
    Friend WithEvents FormTitlePicture As System.Windows.Forms.PictureBox

End Class
End Namespace
