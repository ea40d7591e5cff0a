Namespace App
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class RestoreOptionsForm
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(RestoreOptionsForm))
        Me.FilenameLabel = New System.Windows.Forms.Label()
        Me.txtFilename = New System.Windows.Forms.TextBox()
        Me.BrowseButton = New System.Windows.Forms.Button()
        Me.CloseButton = New System.Windows.Forms.Button()
        Me.BottomButtonsGroup = New System.Windows.Forms.GroupBox()
        Me.ApplyButton = New System.Windows.Forms.Button()
        Me.WaitPicture = New System.Windows.Forms.PictureBox()
        Me.lblWait = New System.Windows.Forms.Label()
        Me.chkDefaultOptions = New System.Windows.Forms.CheckBox()
        Me.OpenFileDialog = New System.Windows.Forms.OpenFileDialog()
        Me.BottomButtonsGroup.SuspendLayout()
        CType(Me.WaitPicture, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'FilenameLabel
        '
        resources.ApplyResources(Me.FilenameLabel, "lblFilename")
        Me.FilenameLabel.Name = "lblFilename"
        '
        'txtFilename
        '
        resources.ApplyResources(Me.txtFilename, "txtFilename")
        Me.txtFilename.Name = "txtFilename"
        '
        'BrowseButton
        '
        resources.ApplyResources(Me.BrowseButton, "btnBrowse")
        Me.BrowseButton.Name = "btnBrowse"
        Me.BrowseButton.UseVisualStyleBackColor = True
        '
        'CloseButton
        '
        resources.ApplyResources(Me.CloseButton, "cmdClose")
        Me.CloseButton.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.CloseButton.Name = "cmdClose"
        Me.CloseButton.UseVisualStyleBackColor = True
        '
        'BottomButtonsGroup
        '
        resources.ApplyResources(Me.BottomButtonsGroup, "grpBottomButtons")
        Me.BottomButtonsGroup.Controls.Add(Me.ApplyButton)
        Me.BottomButtonsGroup.Controls.Add(Me.CloseButton)
        Me.BottomButtonsGroup.Name = "grpBottomButtons"
        Me.BottomButtonsGroup.TabStop = False
        '
        'ApplyButton
        '
        resources.ApplyResources(Me.ApplyButton, "cmdApply")
        Me.ApplyButton.DialogResult = System.Windows.Forms.DialogResult.OK
        Me.ApplyButton.Name = "cmdApply"
        Me.ApplyButton.UseVisualStyleBackColor = True
        '
        'WaitPicture
        '
        resources.ApplyResources(Me.WaitPicture, "picWait")
        Me.WaitPicture.Name = "picWait"
        Me.WaitPicture.TabStop = False
        Me.WaitPicture.UseWaitCursor = True
        '
        'lblWait
        '
        resources.ApplyResources(Me.lblWait, "lblWait")
        Me.lblWait.Name = "lblWait"
        '
        'chkDefaultOptions
        '
        resources.ApplyResources(Me.chkDefaultOptions, "chkDefaultOptions")
        Me.chkDefaultOptions.Name = "chkDefaultOptions"
        Me.chkDefaultOptions.UseVisualStyleBackColor = True
        '
        'OpenFileDialog
        '
        Me.OpenFileDialog.FileName = "OpenFileDialog"
        '
        'RestoreOptionsForm
        '
        resources.ApplyResources(Me, "$this")
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.Controls.Add(Me.WaitPicture)
        Me.Controls.Add(Me.chkDefaultOptions)
        Me.Controls.Add(Me.lblWait)
        Me.Controls.Add(Me.BottomButtonsGroup)
        Me.Controls.Add(Me.FilenameLabel)
        Me.Controls.Add(Me.BrowseButton)
        Me.Controls.Add(Me.txtFilename)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedToolWindow
        Me.Name = "ApplicationOptionsRestoreForm"
        Me.TopMost = True
        Me.BottomButtonsGroup.ResumeLayout(False)
        CType(Me.WaitPicture, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents FilenameLabel As System.Windows.Forms.Label
    Private WithEvents txtFilename As System.Windows.Forms.TextBox
    Friend WithEvents BrowseButton As System.Windows.Forms.Button
    Friend WithEvents CloseButton As System.Windows.Forms.Button
    Friend WithEvents BottomButtonsGroup As System.Windows.Forms.GroupBox
    Friend WithEvents ApplyButton As System.Windows.Forms.Button
    Private WithEvents chkDefaultOptions As System.Windows.Forms.CheckBox
    Private WithEvents OpenFileDialog As System.Windows.Forms.OpenFileDialog
    Private WithEvents lblWait As System.Windows.Forms.Label
    Friend WithEvents WaitPicture As System.Windows.Forms.PictureBox
End Class
End Namespace
