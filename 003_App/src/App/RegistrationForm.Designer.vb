Namespace App
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class RegistrationForm
#Region "Windows Form Designer generated code "
    <System.Diagnostics.DebuggerNonUserCode()> Friend Sub New()
        MyBase.New()
        'This call is required by the Windows Form Designer.
        InitializeComponent()
    End Sub
    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> Protected Overloads Overrides Sub Dispose(ByVal Disposing As Boolean)
        If Disposing Then
            If Not components Is Nothing Then
                components.Dispose()
            End If
        End If
        MyBase.Dispose(Disposing)
    End Sub
    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer
    Friend WithEvents CancelButton As System.Windows.Forms.Button
    Friend WithEvents MessageLabel As System.Windows.Forms.Label
    Friend WithEvents ProductVersionLabel As System.Windows.Forms.Label
    Friend WithEvents UpgradeCodeLabel As System.Windows.Forms.Label
    Friend WithEvents UpgradeRegistrationCodeBox As System.Windows.Forms.TextBox
    Friend WithEvents UserNameBox As System.Windows.Forms.TextBox
    Friend WithEvents RegistrationCodeBox As System.Windows.Forms.TextBox
    Friend WithEvents RegistrationCodeLabel As System.Windows.Forms.Label
    Friend WithEvents UserNameLabel As System.Windows.Forms.Label
    Friend WithEvents HighlightLabel As System.Windows.Forms.Label
    Friend WithEvents ShadowLabel As System.Windows.Forms.Label
    Friend WithEvents ApplyButton As System.Windows.Forms.Button
    Friend WithEvents FormTitlePicture As System.Windows.Forms.PictureBox
    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(RegistrationForm))
        Me.MessageLabel = New System.Windows.Forms.Label
        Me.ProductVersionLabel = New System.Windows.Forms.Label
        Me.UpgradeCodeLabel = New System.Windows.Forms.Label
        Me.UpgradeRegistrationCodeBox = New System.Windows.Forms.TextBox
        Me.UserNameBox = New System.Windows.Forms.TextBox
        Me.RegistrationCodeBox = New System.Windows.Forms.TextBox
        Me.RegistrationCodeLabel = New System.Windows.Forms.Label
        Me.UserNameLabel = New System.Windows.Forms.Label
        Me.HighlightLabel = New System.Windows.Forms.Label
        Me.ShadowLabel = New System.Windows.Forms.Label
        Me.ApplyButton = New System.Windows.Forms.Button
        Me.CancelButton = New System.Windows.Forms.Button
        Me.FormTitlePicture = New System.Windows.Forms.PictureBox
        CType(Me.FormTitlePicture, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'MessageLabel
        '
        resources.ApplyResources(Me.MessageLabel, "lblMessage")
        Me.MessageLabel.BackColor = System.Drawing.Color.Transparent
        Me.MessageLabel.Cursor = System.Windows.Forms.Cursors.Default
        Me.MessageLabel.ForeColor = System.Drawing.SystemColors.ControlText
        Me.MessageLabel.Name = "lblMessage"
        '
        'ProductVersionLabel
        '
        resources.ApplyResources(Me.ProductVersionLabel, "lblProductVersion")
        Me.ProductVersionLabel.BackColor = System.Drawing.Color.Transparent
        Me.ProductVersionLabel.Cursor = System.Windows.Forms.Cursors.Default
        Me.ProductVersionLabel.ForeColor = System.Drawing.SystemColors.ControlText
        Me.ProductVersionLabel.Name = "lblProductVersion"
        '
        'UpgradeCodeLabel
        '
        resources.ApplyResources(Me.UpgradeCodeLabel, "lblUpgradeCode")
        Me.UpgradeCodeLabel.BackColor = System.Drawing.Color.Transparent
        Me.UpgradeCodeLabel.Cursor = System.Windows.Forms.Cursors.Default
        Me.UpgradeCodeLabel.ForeColor = System.Drawing.SystemColors.ControlText
        Me.UpgradeCodeLabel.Name = "lblUpgradeCode"
        '
        'UpgradeRegistrationCodeBox
        '
        resources.ApplyResources(Me.UpgradeRegistrationCodeBox, "txtUpgradeRegistrationCode")
        Me.UpgradeRegistrationCodeBox.BackColor = System.Drawing.SystemColors.Window
        Me.UpgradeRegistrationCodeBox.Name = "txtUpgradeRegistrationCode"
        '
        'UserNameBox
        '
        Me.UserNameBox.AcceptsReturn = True
        resources.ApplyResources(Me.UserNameBox, "txtUserName")
        Me.UserNameBox.BackColor = System.Drawing.SystemColors.Window
        Me.UserNameBox.Cursor = System.Windows.Forms.Cursors.IBeam
        Me.UserNameBox.ForeColor = System.Drawing.SystemColors.WindowText
        Me.UserNameBox.Name = "txtUserName"
        '
        'RegistrationCodeBox
        '
        resources.ApplyResources(Me.RegistrationCodeBox, "txtRegistrationCode")
        Me.RegistrationCodeBox.BackColor = System.Drawing.SystemColors.Window
        Me.RegistrationCodeBox.Name = "txtRegistrationCode"
        '
        'RegistrationCodeLabel
        '
        resources.ApplyResources(Me.RegistrationCodeLabel, "lblRegistrationCode")
        Me.RegistrationCodeLabel.ForeColor = System.Drawing.SystemColors.ControlText
        Me.RegistrationCodeLabel.Name = "lblRegistrationCode"
        '
        'UserNameLabel
        '
        resources.ApplyResources(Me.UserNameLabel, "lblUserName")
        Me.UserNameLabel.BackColor = System.Drawing.Color.Transparent
        Me.UserNameLabel.Cursor = System.Windows.Forms.Cursors.Default
        Me.UserNameLabel.ForeColor = System.Drawing.SystemColors.ControlText
        Me.UserNameLabel.Name = "lblUserName"
        '
        'HighlightLabel
        '
        resources.ApplyResources(Me.HighlightLabel, "Label3")
        Me.HighlightLabel.BackColor = System.Drawing.SystemColors.ControlLightLight
        Me.HighlightLabel.ForeColor = System.Drawing.SystemColors.ControlLightLight
        Me.HighlightLabel.Name = "Label3"
        '
        'ShadowLabel
        '
        resources.ApplyResources(Me.ShadowLabel, "Label4")
        Me.ShadowLabel.BackColor = System.Drawing.SystemColors.ControlDark
        Me.ShadowLabel.Name = "Label4"
        '
        'ApplyButton
        '
        resources.ApplyResources(Me.ApplyButton, "cmdApply")
        Me.ApplyButton.BackColor = System.Drawing.SystemColors.Control
        Me.ApplyButton.Cursor = System.Windows.Forms.Cursors.Default
        Me.ApplyButton.ForeColor = System.Drawing.SystemColors.ControlText
        Me.ApplyButton.Name = "cmdApply"
        Me.ApplyButton.UseVisualStyleBackColor = False
        '
        'CancelButton
        '
        resources.ApplyResources(Me.CancelButton, "cmdCancel")
        Me.CancelButton.BackColor = System.Drawing.SystemColors.Control
        Me.CancelButton.Cursor = System.Windows.Forms.Cursors.Default
        Me.CancelButton.ForeColor = System.Drawing.SystemColors.ControlText
        Me.CancelButton.Name = "cmdCancel"
        Me.CancelButton.UseVisualStyleBackColor = False
        '
        'FormTitlePicture
        '
        Me.FormTitlePicture.BackgroundImage = ImageResources.Form_Title_Canvas
        resources.ApplyResources(Me.FormTitlePicture, "picFormTitle")
        Me.FormTitlePicture.Image = ImageResources.FormTitle
        Me.FormTitlePicture.Name = "picFormTitle"
        Me.FormTitlePicture.TabStop = False
        '
        'RegistrationForm
        '
        resources.ApplyResources(Me, "$this")
        Me.BackColor = System.Drawing.SystemColors.Control
        Me.ControlBox = False
        Me.Controls.Add(Me.FormTitlePicture)
        Me.Controls.Add(Me.ApplyButton)
        Me.Controls.Add(Me.HighlightLabel)
        Me.Controls.Add(Me.ShadowLabel)
        Me.Controls.Add(Me.UpgradeCodeLabel)
        Me.Controls.Add(Me.UpgradeRegistrationCodeBox)
        Me.Controls.Add(Me.UserNameBox)
        Me.Controls.Add(Me.RegistrationCodeBox)
        Me.Controls.Add(Me.RegistrationCodeLabel)
        Me.Controls.Add(Me.UserNameLabel)
        Me.Controls.Add(Me.ProductVersionLabel)
        Me.Controls.Add(Me.CancelButton)
        Me.Controls.Add(Me.MessageLabel)
        Me.DoubleBuffered = True
        Me.ForeColor = System.Drawing.SystemColors.ControlText
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedToolWindow
        Me.Name = "frmRegister"
        CType(Me.FormTitlePicture, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
#End Region
End Class
End Namespace
