Namespace App
Partial Class AboutForm
    Inherits System.Windows.Forms.Form

#Region " Windows Form Designer generated code "

    Friend Sub New()
        InitializeComponent()
    End Sub

    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing Then
            If Not components Is Nothing Then
                components.Dispose()
            End If
        End If
        MyBase.Dispose(disposing)
    End Sub

    Friend WithEvents FormTitle2 As System.Windows.Forms.PictureBox

    Friend WithEvents LicensedTo As System.Windows.Forms.TextBox
    Friend WithEvents UpgradeCodeLabel As System.Windows.Forms.Label
    Friend WithEvents UserNameLabel As System.Windows.Forms.Label
    Friend WithEvents RegistrationCodeLabel As System.Windows.Forms.Label
    Friend WithEvents ProductVersionLabel As System.Windows.Forms.Label
    Friend WithEvents RegistrationDetails As System.Windows.Forms.GroupBox
    Friend WithEvents UpgradeCode As System.Windows.Forms.TextBox
    Friend WithEvents RegistrationCode As System.Windows.Forms.TextBox
    Friend WithEvents WebsiteLink As System.Windows.Forms.LinkLabel
    Friend WithEvents CopyRightLabel As System.Windows.Forms.Label
    Friend WithEvents OkButton As System.Windows.Forms.Button
    Friend WithEvents Line2Label As System.Windows.Forms.Label
    Friend WithEvents Line1Label As System.Windows.Forms.Label
    Friend WithEvents TranslationCreditsLink As System.Windows.Forms.LinkLabel
    Friend WithEvents WarningLabel As System.Windows.Forms.Label

    Private components As System.ComponentModel.IContainer
    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(AboutForm))
        Me.LicensedTo = New System.Windows.Forms.TextBox()
        Me.UpgradeCodeLabel = New System.Windows.Forms.Label()
        Me.UserNameLabel = New System.Windows.Forms.Label()
        Me.RegistrationCodeLabel = New System.Windows.Forms.Label()
        Me.ProductVersionLabel = New System.Windows.Forms.Label()
        Me.RegistrationDetails = New System.Windows.Forms.GroupBox()
        Me.UpgradeCode = New System.Windows.Forms.TextBox()
        Me.RegistrationCode = New System.Windows.Forms.TextBox()
        Me.WebsiteLink = New System.Windows.Forms.LinkLabel()
        Me.CopyRightLabel = New System.Windows.Forms.Label()
        Me.OkButton = New System.Windows.Forms.Button()
        Me.Line2Label = New System.Windows.Forms.Label()
        Me.Line1Label = New System.Windows.Forms.Label()
        Me.TranslationCreditsLink = New System.Windows.Forms.LinkLabel()
        Me.WarningLabel = New System.Windows.Forms.Label()
        Me.FormTitle2 = New System.Windows.Forms.PictureBox()
        Me.RegistrationDetails.SuspendLayout()
        CType(Me.FormTitle2, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'LicensedTo
        '
        resources.ApplyResources(Me.LicensedTo, "txtLicensedTo")
        Me.LicensedTo.BackColor = System.Drawing.SystemColors.Control
        Me.LicensedTo.ForeColor = System.Drawing.SystemColors.ControlText
        Me.LicensedTo.Name = "txtLicensedTo"
        Me.LicensedTo.ReadOnly = True
        Me.LicensedTo.TabStop = False
        '
        'UpgradeCodeLabel
        '
        resources.ApplyResources(Me.UpgradeCodeLabel, "lblUpgradeCode")
        Me.UpgradeCodeLabel.ForeColor = System.Drawing.SystemColors.ControlText
        Me.UpgradeCodeLabel.Name = "lblUpgradeCode"
        '
        'UserNameLabel
        '
        resources.ApplyResources(Me.UserNameLabel, "lblUserName")
        Me.UserNameLabel.ForeColor = System.Drawing.SystemColors.ControlText
        Me.UserNameLabel.Name = "lblUserName"
        '
        'RegistrationCodeLabel
        '
        resources.ApplyResources(Me.RegistrationCodeLabel, "lblRegistrationCode")
        Me.RegistrationCodeLabel.ForeColor = System.Drawing.SystemColors.ControlText
        Me.RegistrationCodeLabel.Name = "lblRegistrationCode"
        '
        'ProductVersionLabel
        '
        resources.ApplyResources(Me.ProductVersionLabel, "lblProductVersion")
        Me.ProductVersionLabel.BackColor = System.Drawing.Color.Transparent
        Me.ProductVersionLabel.Cursor = System.Windows.Forms.Cursors.Default
        Me.ProductVersionLabel.ForeColor = System.Drawing.SystemColors.ControlText
        Me.ProductVersionLabel.Name = "lblProductVersion"
        '
        'RegistrationDetails
        '
        Me.RegistrationDetails.BackColor = System.Drawing.Color.Transparent
        Me.RegistrationDetails.Controls.Add(Me.UpgradeCode)
        Me.RegistrationDetails.Controls.Add(Me.UserNameLabel)
        Me.RegistrationDetails.Controls.Add(Me.LicensedTo)
        Me.RegistrationDetails.Controls.Add(Me.UpgradeCodeLabel)
        Me.RegistrationDetails.Controls.Add(Me.RegistrationCodeLabel)
        Me.RegistrationDetails.Controls.Add(Me.RegistrationCode)
        Me.RegistrationDetails.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.RegistrationDetails.ForeColor = System.Drawing.SystemColors.ControlText
        resources.ApplyResources(Me.RegistrationDetails, "grpRegistrationDetails")
        Me.RegistrationDetails.Name = "grpRegistrationDetails"
        Me.RegistrationDetails.TabStop = False
        '
        'UpgradeCode
        '
        resources.ApplyResources(Me.UpgradeCode, "txtUpgradeCode")
        Me.UpgradeCode.BackColor = System.Drawing.SystemColors.Control
        Me.UpgradeCode.ForeColor = System.Drawing.SystemColors.ControlText
        Me.UpgradeCode.Name = "txtUpgradeCode"
        Me.UpgradeCode.ReadOnly = True
        Me.UpgradeCode.TabStop = False
        '
        'RegistrationCode
        '
        resources.ApplyResources(Me.RegistrationCode, "txtRegistrationCode")
        Me.RegistrationCode.BackColor = System.Drawing.SystemColors.Control
        Me.RegistrationCode.ForeColor = System.Drawing.SystemColors.ControlText
        Me.RegistrationCode.Name = "txtRegistrationCode"
        Me.RegistrationCode.ReadOnly = True
        Me.RegistrationCode.TabStop = False
        '
        'WebsiteLink
        '
        resources.ApplyResources(Me.WebsiteLink, "lblWebsite")
        Me.WebsiteLink.BackColor = System.Drawing.Color.Transparent
        Me.WebsiteLink.LinkColor = System.Drawing.SystemColors.HotTrack
        Me.WebsiteLink.Name = "lblWebsite"
        Me.WebsiteLink.TabStop = True
        Me.WebsiteLink.UseCompatibleTextRendering = True
        '
        'CopyRightLabel
        '
        resources.ApplyResources(Me.CopyRightLabel, "lblCopyRight")
        Me.CopyRightLabel.BackColor = System.Drawing.Color.Transparent
        Me.CopyRightLabel.Cursor = System.Windows.Forms.Cursors.Default
        Me.CopyRightLabel.ForeColor = System.Drawing.SystemColors.ControlText
        Me.CopyRightLabel.Name = "lblCopyRight"
        '
        'OkButton
        '
        resources.ApplyResources(Me.OkButton, "cmdOK")
        Me.OkButton.DialogResult = System.Windows.Forms.DialogResult.OK
        Me.OkButton.Name = "cmdOK"
        '
        'Line2Label
        '
        resources.ApplyResources(Me.Line2Label, "lblLine2")
        Me.Line2Label.BackColor = System.Drawing.SystemColors.ControlLightLight
        Me.Line2Label.ForeColor = System.Drawing.SystemColors.ControlLightLight
        Me.Line2Label.Name = "lblLine2"
        '
        'Line1Label
        '
        resources.ApplyResources(Me.Line1Label, "lblLine1")
        Me.Line1Label.BackColor = System.Drawing.SystemColors.ControlDark
        Me.Line1Label.Name = "lblLine1"
        '
        'TranslationCreditsLink
        '
        resources.ApplyResources(Me.TranslationCreditsLink, "lblTranslationCredits")
        Me.TranslationCreditsLink.BackColor = System.Drawing.Color.Transparent
        Me.TranslationCreditsLink.LinkColor = System.Drawing.SystemColors.HotTrack
        Me.TranslationCreditsLink.Name = "lblTranslationCredits"
        Me.TranslationCreditsLink.TabStop = True
        Me.TranslationCreditsLink.UseCompatibleTextRendering = True
        '
        'WarningLabel
        '
        resources.ApplyResources(Me.WarningLabel, "lblWarning")
        Me.WarningLabel.BackColor = System.Drawing.Color.Transparent
        Me.WarningLabel.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.WarningLabel.ForeColor = System.Drawing.SystemColors.ControlText
        Me.WarningLabel.Name = "lblWarning"
        '
        'FormTitle2
        '
        Me.FormTitle2.BackgroundImage = ImageResources.Form_Title_Canvas
        resources.ApplyResources(Me.FormTitle2, "picFormTitle")
        Me.FormTitle2.Name = "picFormTitle"
        Me.FormTitle2.TabStop = False
        '
        'AboutForm
        '
        resources.ApplyResources(Me, "$this")
        Me.BackColor = System.Drawing.SystemColors.Control
        Me.ControlBox = False
        Me.Controls.Add(Me.FormTitle2)
        Me.Controls.Add(Me.TranslationCreditsLink)
        Me.Controls.Add(Me.Line2Label)
        Me.Controls.Add(Me.Line1Label)
        Me.Controls.Add(Me.OkButton)
        Me.Controls.Add(Me.ProductVersionLabel)
        Me.Controls.Add(Me.RegistrationDetails)
        Me.Controls.Add(Me.WebsiteLink)
        Me.Controls.Add(Me.CopyRightLabel)
        Me.Controls.Add(Me.WarningLabel)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedToolWindow
        Me.MaximizeBox = False
        Me.Name = "frmAbout"
        Me.RegistrationDetails.ResumeLayout(False)
        Me.RegistrationDetails.PerformLayout()
        CType(Me.FormTitle2, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub

#End Region
End Class
End Namespace
