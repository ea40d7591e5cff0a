Namespace VScodePrint
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmTranslationCredits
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
        Dim ListViewItem1 As System.Windows.Forms.ListViewItem = New System.Windows.Forms.ListViewItem(New String() {"Start, End, and Submit Locations", "Selection", "StartSrcLine, EndSrcLine", "StartSrcPos, EndSrcPos"}, -1)
        Dim ListViewItem2 As System.Windows.Forms.ListViewItem = New System.Windows.Forms.ListViewItem("Selection")
        Dim ListViewItem3 As System.Windows.Forms.ListViewItem = New System.Windows.Forms.ListViewItem("Orig Selection")
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmTranslationCredits))
        Me.lblInformation = New System.Windows.Forms.Label()
        Me.lvCredits = New System.Windows.Forms.ListView()
        Me.lblNotice2 = New System.Windows.Forms.Label()
        Me.WebsiteLinkLabel = New System.Windows.Forms.LinkLabel()
        Me.OkButton = New System.Windows.Forms.Button()
        Me.CopyRight1Label = New System.Windows.Forms.Label()
        Me.CopyRight2Label = New System.Windows.Forms.Label()
        Me.lblInformation2 = New System.Windows.Forms.Label()
        Me.ProductVersionLabel = New System.Windows.Forms.Label()
        Me.HighlightLine = New System.Windows.Forms.Label()
        Me.ShadowLine = New System.Windows.Forms.Label()
        Me.FormTitlePictureBox = New System.Windows.Forms.PictureBox()
        CType(Me.FormTitlePictureBox, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'lblInformation
        '
        Me.lblInformation.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.lblInformation.Location = New System.Drawing.Point(24, 184)
        Me.lblInformation.Name = "lblCopyRight_1"
        Me.lblInformation.Size = New System.Drawing.Size(331, 17)
        Me.lblInformation.TabIndex = 2
        Me.lblInformation.Text = "Project Information"
        '
        'lvCredits
        '
        Me.lvCredits.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.lvCredits.BackColor = System.Drawing.SystemColors.Control
        Me.lvCredits.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.lvCredits.GridLines = True
        Me.lvCredits.Items.AddRange(New System.Windows.Forms.ListViewItem() {ListViewItem1, ListViewItem2, ListViewItem3})
        Me.lvCredits.Location = New System.Drawing.Point(24, 202)
        Me.lvCredits.Name = "lvCredits"
        Me.lvCredits.Size = New System.Drawing.Size(324, 112)
        Me.lvCredits.TabIndex = 3
        Me.lvCredits.UseCompatibleStateImageBehavior = False
        Me.lvCredits.View = System.Windows.Forms.View.Details
        '
        'lblNotice2
        '
        Me.lblNotice2.Location = New System.Drawing.Point(24, 82)
        Me.lblNotice2.Name = "lblNotice2"
        Me.lblNotice2.Size = New System.Drawing.Size(331, 101)
        Me.lblNotice2.TabIndex = 1
        Me.lblNotice2.Text = resources.GetString("lblNotice2.Text")
        '
        'WebsiteLinkLabel
        '
        Me.WebsiteLinkLabel.Anchor = CType(((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.WebsiteLinkLabel.BackColor = System.Drawing.Color.Transparent
        Me.WebsiteLinkLabel.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!)
        Me.WebsiteLinkLabel.ForeColor = System.Drawing.Color.FromArgb(CType(CType(224, Byte), Integer), CType(CType(224, Byte), Integer), CType(CType(224, Byte), Integer))
        Me.WebsiteLinkLabel.ImeMode = System.Windows.Forms.ImeMode.NoControl
        Me.WebsiteLinkLabel.LinkArea = New System.Windows.Forms.LinkArea(0, 28)
        Me.WebsiteLinkLabel.LinkColor = System.Drawing.SystemColors.HotTrack
        Me.WebsiteLinkLabel.Location = New System.Drawing.Point(15, 431)
        Me.WebsiteLinkLabel.Name = "lblWebsite"
        Me.WebsiteLinkLabel.Size = New System.Drawing.Size(337, 18)
        Me.WebsiteLinkLabel.TabIndex = 7
        Me.WebsiteLinkLabel.TabStop = True
        Me.WebsiteLinkLabel.Text = "DorriTix Code Print for Visual Studio (R) IDE"
        Me.WebsiteLinkLabel.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        Me.WebsiteLinkLabel.UseCompatibleTextRendering = True
        '
        'OkButton
        '
        Me.OkButton.Anchor = System.Windows.Forms.AnchorStyles.Bottom
        Me.OkButton.ImeMode = System.Windows.Forms.ImeMode.NoControl
        Me.OkButton.Location = New System.Drawing.Point(151, 463)
        Me.OkButton.Name = "cmdOK"
        Me.OkButton.Size = New System.Drawing.Size(67, 26)
        Me.OkButton.TabIndex = 10
        Me.OkButton.Text = "OK"
        '
        'CopyRight1Label
        '
        Me.CopyRight1Label.Anchor = CType(((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.CopyRight1Label.BackColor = System.Drawing.Color.Transparent
        Me.CopyRight1Label.Cursor = System.Windows.Forms.Cursors.WaitCursor
        Me.CopyRight1Label.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Bold)
        Me.CopyRight1Label.ForeColor = System.Drawing.SystemColors.ControlText
        Me.CopyRight1Label.ImeMode = System.Windows.Forms.ImeMode.NoControl
        Me.CopyRight1Label.Location = New System.Drawing.Point(12, 392)
        Me.CopyRight1Label.Margin = New System.Windows.Forms.Padding(3, 3, 3, 1)
        Me.CopyRight1Label.Name = "lblCopyRight_2"
        Me.CopyRight1Label.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.CopyRight1Label.Size = New System.Drawing.Size(334, 17)
        Me.CopyRight1Label.TabIndex = 5
        Me.CopyRight1Label.Text = "Developed by Pelraria"
        Me.CopyRight1Label.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'CopyRight2Label
        '
        Me.CopyRight2Label.Anchor = CType(((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.CopyRight2Label.BackColor = System.Drawing.Color.Transparent
        Me.CopyRight2Label.Cursor = System.Windows.Forms.Cursors.WaitCursor
        Me.CopyRight2Label.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!)
        Me.CopyRight2Label.ForeColor = System.Drawing.SystemColors.ControlText
        Me.CopyRight2Label.ImeMode = System.Windows.Forms.ImeMode.NoControl
        Me.CopyRight2Label.Location = New System.Drawing.Point(21, 412)
        Me.CopyRight2Label.Margin = New System.Windows.Forms.Padding(3, 0, 3, 3)
        Me.CopyRight2Label.Name = "lblInformation2"
        Me.CopyRight2Label.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.CopyRight2Label.Size = New System.Drawing.Size(334, 18)
        Me.CopyRight2Label.TabIndex = 6
        Me.CopyRight2Label.Text = "Visual Studio is coded and copyright 1996-2019 (by Microsoft)"
        Me.CopyRight2Label.TextAlign = System.Drawing.ContentAlignment.TopCenter
        '
        'lblInformation2
        '
        Me.lblInformation2.Location = New System.Drawing.Point(24, 324)
        Me.lblInformation2.Name = "Label1"
        Me.lblInformation2.Size = New System.Drawing.Size(331, 53)
        Me.lblInformation2.TabIndex = 4
        Me.lblInformation2.Text = "Some translations and localization files may have been taken from other sources or" & _
            " online services like Google Translate."
        '
        'ProductVersionLabel
        '
        Me.ProductVersionLabel.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.ProductVersionLabel.BackColor = System.Drawing.Color.Transparent
        Me.ProductVersionLabel.Cursor = System.Windows.Forms.Cursors.Default
        Me.ProductVersionLabel.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!)
        Me.ProductVersionLabel.ForeColor = System.Drawing.SystemColors.ControlText
        Me.ProductVersionLabel.ImeMode = System.Windows.Forms.ImeMode.NoControl
        Me.ProductVersionLabel.Location = New System.Drawing.Point(11, 62)
        Me.ProductVersionLabel.Margin = New System.Windows.Forms.Padding(3, 1, 3, 3)
        Me.ProductVersionLabel.Name = "lblProductVersion"
        Me.ProductVersionLabel.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.ProductVersionLabel.Size = New System.Drawing.Size(346, 15)
        Me.ProductVersionLabel.TabIndex = 0
        Me.ProductVersionLabel.Text = "Version   13.0.18.17081"
        Me.ProductVersionLabel.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'HighlightLine
        '
        Me.HighlightLine.Anchor = CType(((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.HighlightLine.BackColor = System.Drawing.SystemColors.ControlLightLight
        Me.HighlightLine.ForeColor = System.Drawing.SystemColors.ControlLightLight
        Me.HighlightLine.ImeMode = System.Windows.Forms.ImeMode.NoControl
        Me.HighlightLine.Location = New System.Drawing.Point(16, 457)
        Me.HighlightLine.Name = "Label2"
        Me.HighlightLine.Size = New System.Drawing.Size(332, 1)
        Me.HighlightLine.TabIndex = 9
        Me.HighlightLine.Text = "Credits / Translation"
        '
        'ShadowLine
        '
        Me.ShadowLine.Anchor = CType(((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.ShadowLine.BackColor = System.Drawing.SystemColors.ControlDark
        Me.ShadowLine.ImeMode = System.Windows.Forms.ImeMode.NoControl
        Me.ShadowLine.Location = New System.Drawing.Point(18, 455)
        Me.ShadowLine.Name = "ShadowLine"
        Me.ShadowLine.Size = New System.Drawing.Size(332, 1)
        Me.ShadowLine.TabIndex = 8
        Me.ShadowLine.Text = "ShadowLine"
        '
        'FormTitlePictureBox
        '
        Me.FormTitlePictureBox.BackgroundImage = Global.App.ImageResources.Form_Title_Canvas
        resources.ApplyResources(Me.FormTitlePictureBox, "picFormTitle")
        Me.FormTitlePictureBox.Image = Global.App.ImageResources.FormTitle
        Me.FormTitlePictureBox.Name = "picFormTitle"
        Me.FormTitlePictureBox.TabStop = False
        '
        'frmTranslationCredits
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(367, 497)
        Me.ControlBox = False
        Me.Controls.Add(Me.FormTitlePictureBox)
        Me.Controls.Add(Me.HighlightLine)
        Me.Controls.Add(Me.ShadowLine)
        Me.Controls.Add(Me.ProductVersionLabel)
        Me.Controls.Add(Me.lblInformation2)
        Me.Controls.Add(Me.WebsiteLinkLabel)
        Me.Controls.Add(Me.OkButton)
        Me.Controls.Add(Me.CopyRight1Label)
        Me.Controls.Add(Me.CopyRight2Label)
        Me.Controls.Add(Me.lblNotice2)
        Me.Controls.Add(Me.lvCredits)
        Me.Controls.Add(Me.lblInformation)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle
        Me.Name = "frmTranslationCredits"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        CType(Me.FormTitlePictureBox, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub
    Private WithEvents lblInformation As System.Windows.Forms.Label
    Private WithEvents lvCredits As System.Windows.Forms.ListView
    Private WithEvents lblNotice2 As System.Windows.Forms.Label
    Friend WithEvents WebsiteLinkLabel As System.Windows.Forms.LinkLabel
    Friend WithEvents OkButton As System.Windows.Forms.Button
    Friend WithEvents CopyRight1Label As System.Windows.Forms.Label
    Friend WithEvents CopyRight2Label As System.Windows.Forms.Label
    Private WithEvents lblInformation2 As System.Windows.Forms.Label
    Friend WithEvents ProductVersionLabel As System.Windows.Forms.Label
    Friend WithEvents HighlightLine As System.Windows.Forms.Label
    Friend WithEvents ShadowLine As System.Windows.Forms.Label
    Friend WithEvents FormTitlePictureBox As System.Windows.Forms.PictureBox
End Class
End Namespace
