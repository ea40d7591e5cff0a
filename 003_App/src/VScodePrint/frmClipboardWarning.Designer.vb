Namespace VScodePrint
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmClipboardWarning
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmClipboardWarning))
        Me.ChkSupressWarning = New System.Windows.Forms.CheckBox
        Me.CmdContinue = New System.Windows.Forms.Button
        Me.CmdAbort = New System.Windows.Forms.Button
        Me.TxtNotice = New System.Windows.Forms.TextBox
        Me.LblProductVersion = New System.Windows.Forms.Label
        Me.LblLine2 = New System.Windows.Forms.Label
        Me.LblLine1 = New System.Windows.Forms.Label
        Me.picFormTitle = New System.Windows.Forms.PictureBox
        CType(Me.picFormTitle, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'chkSupressWarning
        '
        resources.ApplyResources(Me.ChkSupressWarning, "chkSupressWarning")
        Me.ChkSupressWarning.ForeColor = System.Drawing.SystemColors.ControlText
        Me.ChkSupressWarning.Name = "chkSupressWarning"
        Me.ChkSupressWarning.UseVisualStyleBackColor = True
        '
        'cmdContinue
        '
        resources.ApplyResources(Me.CmdContinue, "cmdContinue")
        Me.CmdContinue.Name = "cmdContinue"
        Me.CmdContinue.UseVisualStyleBackColor = True
        '
        'cmdAbort
        '
        resources.ApplyResources(Me.CmdAbort, "cmdAbort")
        Me.CmdAbort.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.CmdAbort.Name = "cmdAbort"
        Me.CmdAbort.UseVisualStyleBackColor = True
        '
        'txtNotice
        '
        resources.ApplyResources(Me.TxtNotice, "txtNotice")
        Me.TxtNotice.BackColor = System.Drawing.SystemColors.Control
        Me.TxtNotice.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.TxtNotice.ForeColor = System.Drawing.SystemColors.ControlText
        Me.TxtNotice.Name = "txtNotice"
        Me.TxtNotice.ReadOnly = True
        '
        'lblProductVersion
        '
        resources.ApplyResources(Me.LblProductVersion, "lblProductVersion")
        Me.LblProductVersion.BackColor = System.Drawing.Color.Transparent
        Me.LblProductVersion.Cursor = System.Windows.Forms.Cursors.Default
        Me.LblProductVersion.ForeColor = System.Drawing.SystemColors.ControlText
        Me.LblProductVersion.Name = "lblProductVersion"
        '
        'lblLine2
        '
        resources.ApplyResources(Me.LblLine2, "lblLine2")
        Me.LblLine2.BackColor = System.Drawing.SystemColors.ControlLightLight
        Me.LblLine2.ForeColor = System.Drawing.SystemColors.ControlLightLight
        Me.LblLine2.Name = "lblLine2"
        '
        'lblLine1
        '
        resources.ApplyResources(Me.LblLine1, "lblLine1")
        Me.LblLine1.BackColor = System.Drawing.SystemColors.ControlDark
        Me.LblLine1.Name = "lblLine1"
        '
        'picFormTitle
        '
        Me.picFormTitle.BackgroundImage = Global.App.ImageResources.Form_Title_Canvas
        resources.ApplyResources(Me.picFormTitle, "picFormTitle")
        Me.picFormTitle.Image = Global.App.ImageResources.FormTitle
        Me.picFormTitle.Name = "picFormTitle"
        Me.picFormTitle.TabStop = False
        '
        'frmClipboardWarning
        '
        resources.ApplyResources(Me, "$this")
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.BackColor = System.Drawing.SystemColors.Control
        Me.CancelButton = Me.CmdAbort
        Me.ControlBox = False
        Me.Controls.Add(Me.picFormTitle)
        Me.Controls.Add(Me.LblLine2)
        Me.Controls.Add(Me.LblLine1)
        Me.Controls.Add(Me.CmdContinue)
        Me.Controls.Add(Me.CmdAbort)
        Me.Controls.Add(Me.LblProductVersion)
        Me.Controls.Add(Me.ChkSupressWarning)
        Me.Controls.Add(Me.TxtNotice)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedToolWindow
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "frmClipboardWarning"
        Me.TopMost = True
        CType(Me.picFormTitle, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents ChkSupressWarning As System.Windows.Forms.CheckBox
    Friend WithEvents CmdContinue As System.Windows.Forms.Button
    Friend WithEvents CmdAbort As System.Windows.Forms.Button
    Friend WithEvents TxtNotice As System.Windows.Forms.TextBox
    Friend WithEvents LblProductVersion As System.Windows.Forms.Label
    Friend WithEvents LblLine2 As System.Windows.Forms.Label
    Friend WithEvents LblLine1 As System.Windows.Forms.Label
    Public WithEvents picFormTitle As System.Windows.Forms.PictureBox
End Class
End Namespace
