Namespace App
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class TitleBarForm
    Inherits Form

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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(TitleBarForm))
        Me.MessageLabel = New System.Windows.Forms.Label()
        Me.LogoBox = New System.Windows.Forms.PictureBox()
        Me.FormTitlePicture = New System.Windows.Forms.PictureBox()
        CType(Me.LogoBox, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.FormTitlePicture, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'MessageLabel
        '
        resources.ApplyResources(Me.MessageLabel, "lblMessage")
        Me.MessageLabel.BackColor = System.Drawing.Color.Transparent
        Me.MessageLabel.ForeColor = System.Drawing.SystemColors.ControlText
        Me.MessageLabel.Name = "lblMessage"
        Me.MessageLabel.UseWaitCursor = True
        '
        'LogoBox
        '
        resources.ApplyResources(Me.LogoBox, "PictureBox1")
        Me.LogoBox.Name = "PictureBox1"
        Me.LogoBox.TabStop = False
        Me.LogoBox.UseWaitCursor = True
        '
        'FormTitlePicture
        '
        Me.FormTitlePicture.BackgroundImage = ImageResources.Form_Title_Canvas
        resources.ApplyResources(Me.FormTitlePicture, "picFormTitle")
        Me.FormTitlePicture.Image = ImageResources.FormTitle
        Me.FormTitlePicture.Name = "picFormTitle"
        Me.FormTitlePicture.TabStop = False
        '
        'TitleBarForm
        '
        resources.ApplyResources(Me, "$this")
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.BackColor = System.Drawing.SystemColors.Control
        Me.ControlBox = False
        Me.Controls.Add(Me.FormTitlePicture)
        Me.Controls.Add(Me.LogoBox)
        Me.Controls.Add(Me.MessageLabel)
        Me.DoubleBuffered = True
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedToolWindow
        Me.Name = "PersonalStatus"
        Me.TopMost = True
        Me.UseWaitCursor = True
        CType(Me.LogoBox, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.FormTitlePicture, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents MessageLabel As System.Windows.Forms.Label
    Friend WithEvents LogoBox As System.Windows.Forms.PictureBox
    Friend WithEvents FormTitlePicture As System.Windows.Forms.PictureBox
End Class
End Namespace
