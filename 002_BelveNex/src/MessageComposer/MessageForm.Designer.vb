Namespace MessageComposer
    Partial Friend Class MessageForm
        Inherits System.Windows.Forms.Form

        'Form overrides dispose to clean up the component list.
        Protected Overloads Overrides Sub Dispose(ByVal Disposing As Boolean)
            If Disposing Then
                If Not components Is Nothing Then
                    components.Dispose()
                End If
            End If
            MyBase.Dispose(Disposing)
        End Sub

        'Required by the Windows Form Designer
        Private components As System.ComponentModel.IContainer
        Friend WithEvents Frame1 As System.Windows.Forms.Panel
        Friend WithEvents _txtBody As System.Windows.Forms.TextBox
        Friend WithEvents _txtSubject As System.Windows.Forms.TextBox
        Friend WithEvents _txtTo As System.Windows.Forms.TextBox
        Friend WithEvents _lblMessage As System.Windows.Forms.Label
        Friend WithEvents _lblSubject As System.Windows.Forms.Label
        Friend WithEvents _lblSendTo As System.Windows.Forms.Label
        Friend WithEvents _cmdSend As System.Windows.Forms.Button
        Friend WithEvents _cmdCancel As System.Windows.Forms.Button
        Friend WithEvents _rtinHeader As System.Windows.Forms.RichTextBox
        'NOTE: The following procedure is required by the Windows Form Designer
        'It can be modified using the Windows Form Designer.
        'Do not modify it using the code editor.
        <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
            Me.Frame1 = New System.Windows.Forms.Panel
            Me._txtBody = New System.Windows.Forms.TextBox
            Me._txtSubject = New System.Windows.Forms.TextBox
            Me._txtTo = New System.Windows.Forms.TextBox
            Me._lblMessage = New System.Windows.Forms.Label
            Me._lblSubject = New System.Windows.Forms.Label
            Me._lblSendTo = New System.Windows.Forms.Label
            Me._cmdSend = New System.Windows.Forms.Button
            Me._cmdCancel = New System.Windows.Forms.Button
            Me._rtinHeader = New System.Windows.Forms.RichTextBox
            Me.Frame1.SuspendLayout()
            Me.SuspendLayout()
            '
            'Frame1
            '
            Me.Frame1.BackColor = System.Drawing.SystemColors.Control
            Me.Frame1.Controls.Add(Me._txtBody)
            Me.Frame1.Controls.Add(Me._txtSubject)
            Me.Frame1.Controls.Add(Me._txtTo)
            Me.Frame1.Controls.Add(Me._lblMessage)
            Me.Frame1.Controls.Add(Me._lblSubject)
            Me.Frame1.Controls.Add(Me._lblSendTo)
            Me.Frame1.Cursor = System.Windows.Forms.Cursors.Default
            Me.Frame1.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
            Me.Frame1.ForeColor = System.Drawing.SystemColors.ControlText
            Me.Frame1.Location = New System.Drawing.Point(2, 124)
            Me.Frame1.Name = "Frame1"
            Me.Frame1.RightToLeft = System.Windows.Forms.RightToLeft.No
            Me.Frame1.Size = New System.Drawing.Size(432, 320)
            Me.Frame1.TabIndex = 13
            Me.Frame1.TabStop = True
            '
            'txtBody
            '
            Me._txtBody.AcceptsReturn = True
            Me._txtBody.BackColor = System.Drawing.SystemColors.Window
            Me._txtBody.Cursor = System.Windows.Forms.Cursors.IBeam
            Me._txtBody.Font = New System.Drawing.Font("Arial", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
            Me._txtBody.ForeColor = System.Drawing.Color.Black
            Me._txtBody.Location = New System.Drawing.Point(6, 123)
            Me._txtBody.MaxLength = 0
            Me._txtBody.Multiline = True
            Me._txtBody.Name = "txtBody"
            Me._txtBody.RightToLeft = System.Windows.Forms.RightToLeft.No
            Me._txtBody.ScrollBars = System.Windows.Forms.ScrollBars.Vertical
            Me._txtBody.Size = New System.Drawing.Size(423, 189)
            Me._txtBody.TabIndex = 6
            Me._txtBody.Text = "Printed output here"
            '
            'txtSubject
            '
            Me._txtSubject.AcceptsReturn = True
            Me._txtSubject.BackColor = System.Drawing.SystemColors.Window
            Me._txtSubject.Cursor = System.Windows.Forms.Cursors.IBeam
            Me._txtSubject.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
            Me._txtSubject.ForeColor = System.Drawing.SystemColors.WindowText
            Me._txtSubject.Location = New System.Drawing.Point(6, 72)
            Me._txtSubject.MaxLength = 0
            Me._txtSubject.Name = "txtSubject"
            Me._txtSubject.ReadOnly = True
            Me._txtSubject.RightToLeft = System.Windows.Forms.RightToLeft.No
            Me._txtSubject.Size = New System.Drawing.Size(423, 22)
            Me._txtSubject.TabIndex = 5
            '
            'txtTo
            '
            Me._txtTo.AcceptsReturn = True
            Me._txtTo.BackColor = System.Drawing.SystemColors.Window
            Me._txtTo.Cursor = System.Windows.Forms.Cursors.IBeam
            Me._txtTo.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
            Me._txtTo.ForeColor = System.Drawing.SystemColors.WindowText
            Me._txtTo.Location = New System.Drawing.Point(6, 24)
            Me._txtTo.MaxLength = 0
            Me._txtTo.Name = "txtTo"
            Me._txtTo.ReadOnly = True
            Me._txtTo.RightToLeft = System.Windows.Forms.RightToLeft.No
            Me._txtTo.Size = New System.Drawing.Size(423, 23)
            Me._txtTo.TabIndex = 4
            Me._txtTo.Text = "Your Name"
            '
            'lblMessage
            '
            Me._lblMessage.AutoSize = True
            Me._lblMessage.BackColor = System.Drawing.Color.Transparent
            Me._lblMessage.Cursor = System.Windows.Forms.Cursors.Default
            Me._lblMessage.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
            Me._lblMessage.ForeColor = System.Drawing.SystemColors.ControlText
            Me._lblMessage.Location = New System.Drawing.Point(6, 102)
            Me._lblMessage.Name = "lblMessage"
            Me._lblMessage.RightToLeft = System.Windows.Forms.RightToLeft.No
            Me._lblMessage.Size = New System.Drawing.Size(76, 16)
            Me._lblMessage.TabIndex = 9
            Me._lblMessage.Text = "Message :"
            '
            'lblSubject
            '
            Me._lblSubject.AutoSize = True
            Me._lblSubject.BackColor = System.Drawing.Color.Transparent
            Me._lblSubject.Cursor = System.Windows.Forms.Cursors.Default
            Me._lblSubject.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
            Me._lblSubject.ForeColor = System.Drawing.SystemColors.ControlText
            Me._lblSubject.Location = New System.Drawing.Point(6, 52)
            Me._lblSubject.Name = "lblSubject"
            Me._lblSubject.RightToLeft = System.Windows.Forms.RightToLeft.No
            Me._lblSubject.Size = New System.Drawing.Size(64, 16)
            Me._lblSubject.TabIndex = 8
            Me._lblSubject.Text = "Subject :"
            '
            'lblSendTo
            '
            Me._lblSendTo.AutoSize = True
            Me._lblSendTo.BackColor = System.Drawing.Color.Transparent
            Me._lblSendTo.Cursor = System.Windows.Forms.Cursors.Default
            Me._lblSendTo.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
            Me._lblSendTo.ForeColor = System.Drawing.SystemColors.ControlText
            Me._lblSendTo.Location = New System.Drawing.Point(6, 6)
            Me._lblSendTo.Name = "lblSendTo"
            Me._lblSendTo.RightToLeft = System.Windows.Forms.RightToLeft.No
            Me._lblSendTo.Size = New System.Drawing.Size(71, 16)
            Me._lblSendTo.TabIndex = 7
            Me._lblSendTo.Text = "Send To :"
            '
            'cmdSend
            '
            Me._cmdSend.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
            Me._cmdSend.BackColor = System.Drawing.SystemColors.Control
            Me._cmdSend.Cursor = System.Windows.Forms.Cursors.Default
            Me._cmdSend.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
            Me._cmdSend.ForeColor = System.Drawing.SystemColors.ControlText
            Me._cmdSend.Location = New System.Drawing.Point(270, 454)
            Me._cmdSend.Name = "cmdSend"
            Me._cmdSend.RightToLeft = System.Windows.Forms.RightToLeft.No
            Me._cmdSend.Size = New System.Drawing.Size(77, 24)
            Me._cmdSend.TabIndex = 15
            Me._cmdSend.Text = "&Send"
            Me._cmdSend.UseVisualStyleBackColor = False
            '
            'cmdCancel
            '
            Me._cmdCancel.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
            Me._cmdCancel.BackColor = System.Drawing.SystemColors.Control
            Me._cmdCancel.Cursor = System.Windows.Forms.Cursors.Default
            Me._cmdCancel.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
            Me._cmdCancel.ForeColor = System.Drawing.SystemColors.ControlText
            Me._cmdCancel.Location = New System.Drawing.Point(352, 454)
            Me._cmdCancel.Name = "cmdCancel"
            Me._cmdCancel.RightToLeft = System.Windows.Forms.RightToLeft.No
            Me._cmdCancel.Size = New System.Drawing.Size(77, 24)
            Me._cmdCancel.TabIndex = 14
            Me._cmdCancel.Text = "&Cancel"
            Me._cmdCancel.UseVisualStyleBackColor = False
            '
            'rtinHeader
            '
            Me._rtinHeader.Dock = System.Windows.Forms.DockStyle.Top
            Me._rtinHeader.Location = New System.Drawing.Point(0, 0)
            Me._rtinHeader.Name = "rtinHeader"
            Me._rtinHeader.Size = New System.Drawing.Size(432, 116)
            Me._rtinHeader.TabIndex = 16
            Me._rtinHeader.Text = ""
            '
            'frmOutlookEmail
            '
            Me.AutoScaleBaseSize = New System.Drawing.Size(5, 13)
            Me.ClientSize = New System.Drawing.Size(432, 482)
            Me.Controls.Add(Me._rtinHeader)
            Me.Controls.Add(Me._cmdSend)
            Me.Controls.Add(Me._cmdCancel)
            Me.Controls.Add(Me.Frame1)
            Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.Fixed3D
            Me.Name = "frmOutlookEmail"
            Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
            Me.Text = "Send By Email"
            Me.TopMost = True
            Me.Frame1.ResumeLayout(False)
            Me.Frame1.PerformLayout()
            Me.ResumeLayout(False)

        End Sub
    End Class
End Namespace
