Namespace App
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>
Partial Friend Class SendMailForm
    #Region "Form Inherits"
    Inherits System.Windows.Forms.Form
    #End Region

    #Region "Window Form Designer generated code "
    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            If disposing Then
                If Not components Is Nothing Then
                    components.Dispose()
                End If
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub
    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer
    Friend WithEvents BodyTextBox As System.Windows.Forms.TextBox
    Friend WithEvents SendButton As System.Windows.Forms.Button
    Friend WithEvents ToTextBox As System.Windows.Forms.TextBox
    Friend WithEvents BodyLabel As System.Windows.Forms.Label
    Friend WithEvents FramePanel As System.Windows.Forms.Panel
    Friend WithEvents SubjectLabel As System.Windows.Forms.Label
    Friend WithEvents ToLabel As System.Windows.Forms.Label
    Friend WithEvents CancelActionButton As System.Windows.Forms.Button
    Friend WithEvents SendEmailButton As System.Windows.Forms.Button
    Friend WithEvents SubjectTextBox As System.Windows.Forms.TextBox
    Private WithEvents lblNotice As System.Windows.Forms.Label
    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(SendMailForm))
        Me.BodyTextBox = New System.Windows.Forms.TextBox
        Me.SendButton = New System.Windows.Forms.Button
        Me.ToTextBox = New System.Windows.Forms.TextBox
        Me.BodyLabel = New System.Windows.Forms.Label
        Me.FramePanel = New System.Windows.Forms.Panel
        Me.CancelActionButton = New System.Windows.Forms.Button
        Me.SubjectTextBox = New System.Windows.Forms.TextBox
        Me.SubjectLabel = New System.Windows.Forms.Label
        Me.ToLabel = New System.Windows.Forms.Label
        Me.lblNotice = New System.Windows.Forms.Label
        Me.FramePanel.SuspendLayout()
        Me.SuspendLayout()
        '
        'BodyTextBox
        '
        Me.BodyTextBox.AcceptsReturn = True
        resources.ApplyResources(Me.BodyTextBox, "txtBody")
        Me.BodyTextBox.BackColor = System.Drawing.SystemColors.Window
        Me.BodyTextBox.CausesValidation = False
        Me.BodyTextBox.Cursor = System.Windows.Forms.Cursors.Default
        Me.BodyTextBox.ForeColor = System.Drawing.SystemColors.WindowText
        Me.BodyTextBox.Name = "txtBody"
        '
        'SendButton
        '
        resources.ApplyResources(Me.SendButton, "cmdSend")
        Me.SendButton.BackColor = System.Drawing.SystemColors.Control
        Me.SendButton.Cursor = System.Windows.Forms.Cursors.Default
        Me.SendButton.ForeColor = System.Drawing.SystemColors.ControlText
        Me.SendButton.Name = "cmdSend"
        Me.SendButton.UseVisualStyleBackColor = False
        '
        'ToTextBox
        '
        Me.ToTextBox.AcceptsReturn = True
        resources.ApplyResources(Me.ToTextBox, "txtTo")
        Me.ToTextBox.BackColor = System.Drawing.SystemColors.Window
        Me.ToTextBox.Cursor = System.Windows.Forms.Cursors.IBeam
        Me.ToTextBox.ForeColor = System.Drawing.SystemColors.WindowText
        Me.ToTextBox.Name = "txtTo"
        Me.ToTextBox.ReadOnly = True
        '
        'BodyLabel
        '
        resources.ApplyResources(Me.BodyLabel, "lblBody")
        Me.BodyLabel.BackColor = System.Drawing.Color.Transparent
        Me.BodyLabel.Cursor = System.Windows.Forms.Cursors.Default
        Me.BodyLabel.ForeColor = System.Drawing.SystemColors.ControlText
        Me.BodyLabel.Name = "lblBody"
        '
        'FramePanel
        '
        resources.ApplyResources(Me.FramePanel, "Frame1")
        Me.FramePanel.BackColor = System.Drawing.Color.Transparent
        Me.FramePanel.Controls.Add(Me.BodyTextBox)
        Me.FramePanel.Controls.Add(Me.SendButton)
        Me.FramePanel.Controls.Add(Me.CancelActionButton)
        Me.FramePanel.Controls.Add(Me.SubjectTextBox)
        Me.FramePanel.Controls.Add(Me.ToTextBox)
        Me.FramePanel.Controls.Add(Me.BodyLabel)
        Me.FramePanel.Controls.Add(Me.SubjectLabel)
        Me.FramePanel.Controls.Add(Me.ToLabel)
        Me.FramePanel.Cursor = System.Windows.Forms.Cursors.Default
        Me.FramePanel.ForeColor = System.Drawing.SystemColors.ControlText
        Me.FramePanel.Name = "Frame1"
        Me.FramePanel.TabStop = True
        '
        'CancelActionButton
        '
        resources.ApplyResources(Me.CancelActionButton, "cmdCancel")
        Me.CancelActionButton.BackColor = System.Drawing.SystemColors.Control
        Me.CancelActionButton.Cursor = System.Windows.Forms.Cursors.Default
        Me.CancelActionButton.ForeColor = System.Drawing.SystemColors.ControlText
        Me.CancelActionButton.Name = "cmdCancel"
        Me.CancelActionButton.UseVisualStyleBackColor = False
        '
        'SubjectTextBox
        '
        resources.ApplyResources(Me.SubjectTextBox, "txtSubject")
        Me.SubjectTextBox.Name = "txtSubject"
        '
        'SubjectLabel
        '
        resources.ApplyResources(Me.SubjectLabel, "lblSubject")
        Me.SubjectLabel.BackColor = System.Drawing.Color.Transparent
        Me.SubjectLabel.Cursor = System.Windows.Forms.Cursors.Default
        Me.SubjectLabel.ForeColor = System.Drawing.SystemColors.ControlText
        Me.SubjectLabel.Name = "lblSubject"
        '
        'ToLabel
        '
        resources.ApplyResources(Me.ToLabel, "lblTo")
        Me.ToLabel.BackColor = System.Drawing.Color.Transparent
        Me.ToLabel.Cursor = System.Windows.Forms.Cursors.Default
        Me.ToLabel.ForeColor = System.Drawing.SystemColors.ControlText
        Me.ToLabel.Name = "lblTo"
        '
        'lblNotice
        '
        Me.lblNotice.BackColor = System.Drawing.SystemColors.Control
        Me.lblNotice.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        resources.ApplyResources(Me.lblNotice, "lblNotice")
        Me.lblNotice.ForeColor = System.Drawing.Color.Black
        Me.lblNotice.Name = "lblNotice"
        '
        'SendMailForm
        '
        resources.ApplyResources(Me, "$this")
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.Controls.Add(Me.lblNotice)
        Me.Controls.Add(Me.FramePanel)
        Me.Name = "SendMailForm"
        Me.TopMost = True
        Me.FramePanel.ResumeLayout(False)
        Me.FramePanel.PerformLayout()
        Me.ResumeLayout(False)

    End Sub
    #End Region

End Class
End Namespace
