Namespace App
    <Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
    Partial Class ProgressForm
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
            Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(ProgressForm))
            Me.MiniToolStrip = New System.Windows.Forms.StatusStrip()
            Me.ProductVersionLabel = New System.Windows.Forms.Label()
            Me.lblAdvice = New System.Windows.Forms.Label()
            Me.ProjectItemProgressBar = New System.Windows.Forms.ProgressBar()
            Me.CancelButton = New System.Windows.Forms.Button()
            Me.ssStatus = New System.Windows.Forms.StatusStrip()
            Me.StatusLabel = New System.Windows.Forms.ToolStripStatusLabel()
            Me.ProjectProgressBar = New System.Windows.Forms.ProgressBar()
            Me.ProjectItemTextBox = New System.Windows.Forms.TextBox()
            Me.MemberTextBox = New System.Windows.Forms.TextBox()
            Me.MemberProgressBar = New System.Windows.Forms.ProgressBar()
            Me.lblProject = New System.Windows.Forms.Label()
            Me.lblProjectItem = New System.Windows.Forms.Label()
            Me.lblMember = New System.Windows.Forms.Label()
            Me.ProjectTextBox = New System.Windows.Forms.TextBox()
            Me.ProgressListBox = New System.Windows.Forms.ListBox()
            Me.TitlePictureBox = New System.Windows.Forms.PictureBox()
            Me.ssStatus.SuspendLayout()
            CType(Me.TitlePictureBox, System.ComponentModel.ISupportInitialize).BeginInit()
            Me.SuspendLayout()
            '
            'MiniToolStrip
            '
            Me.MiniToolStrip.AutoSize = False
            Me.MiniToolStrip.Dock = System.Windows.Forms.DockStyle.Top
            Me.MiniToolStrip.Location = New System.Drawing.Point(10, 200)
            Me.MiniToolStrip.Name = "miniToolStrip"
            Me.MiniToolStrip.Size = New System.Drawing.Size(412, 22)
            Me.MiniToolStrip.TabIndex = 137
            '
            'ProductVersionLabel
            '
            Me.ProductVersionLabel.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                        Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
            Me.ProductVersionLabel.BackColor = System.Drawing.Color.Transparent
            Me.ProductVersionLabel.Cursor = System.Windows.Forms.Cursors.Default
            Me.ProductVersionLabel.Font = New System.Drawing.Font("Verdana", 9.0!)
            Me.ProductVersionLabel.ForeColor = System.Drawing.SystemColors.ControlText
            Me.ProductVersionLabel.ImeMode = System.Windows.Forms.ImeMode.NoControl
            Me.ProductVersionLabel.Location = New System.Drawing.Point(0, 62)
            Me.ProductVersionLabel.Margin = New System.Windows.Forms.Padding(3, 1, 3, 3)
            Me.ProductVersionLabel.Name = "lblProductVersion"
            Me.ProductVersionLabel.RightToLeft = System.Windows.Forms.RightToLeft.No
            Me.ProductVersionLabel.Size = New System.Drawing.Size(422, 15)
            Me.ProductVersionLabel.TabIndex = 0
            Me.ProductVersionLabel.Text = "When you press the Esc Key - All processes and Threads within the IDE Will be Ter" & _
                "minated!!!!"
            Me.ProductVersionLabel.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
            '
            'lblAdvice
            '
            Me.lblAdvice.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                        Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
            Me.lblAdvice.ForeColor = System.Drawing.Color.Gray
            Me.lblAdvice.ImageAlign = System.Drawing.ContentAlignment.TopCenter
            Me.lblAdvice.ImeMode = System.Windows.Forms.ImeMode.NoControl
            Me.lblAdvice.Location = New System.Drawing.Point(16, 330)
            Me.lblAdvice.Name = "lblAdvice"
            Me.lblAdvice.Size = New System.Drawing.Size(304, 44)
            Me.lblAdvice.TabIndex = 1
            Me.lblAdvice.Text = "When you press the Esc Key - All processes and Threads within the IDE will be ter" & _
                "minated!!!!"
            '
            'ProjectItemProgressBar
            '
            Me.ProjectItemProgressBar.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                        Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
            Me.ProjectItemProgressBar.ImeMode = System.Windows.Forms.ImeMode.NoControl
            Me.ProjectItemProgressBar.Location = New System.Drawing.Point(116, 150)
            Me.ProjectItemProgressBar.Margin = New System.Windows.Forms.Padding(3, 3, 3, 2)
            Me.ProjectItemProgressBar.Name = "pbrProjectItem"
            Me.ProjectItemProgressBar.Size = New System.Drawing.Size(282, 16)
            Me.ProjectItemProgressBar.Step = 1
            Me.ProjectItemProgressBar.TabIndex = 7
            '
            'CancelButton
            '
            Me.CancelButton.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
            Me.CancelButton.AutoSizeMode = System.Windows.Forms.AutoSizeMode.GrowAndShrink
            Me.CancelButton.BackColor = System.Drawing.Color.WhiteSmoke
            Me.CancelButton.DialogResult = System.Windows.Forms.DialogResult.Cancel
            Me.CancelButton.ForeColor = System.Drawing.Color.Black
            Me.CancelButton.ImeMode = System.Windows.Forms.ImeMode.NoControl
            Me.CancelButton.Location = New System.Drawing.Point(326, 335)
            Me.CancelButton.Name = "cmdCancel"
            Me.CancelButton.Size = New System.Drawing.Size(72, 24)
            Me.CancelButton.TabIndex = 11
            Me.CancelButton.Text = "&Close"
            Me.CancelButton.UseVisualStyleBackColor = False
            '
            'ssStatus
            '
            Me.ssStatus.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.StatusLabel})
            Me.ssStatus.Location = New System.Drawing.Point(0, 379)
            Me.ssStatus.Name = "ssStatus"
            Me.ssStatus.Size = New System.Drawing.Size(422, 22)
            Me.ssStatus.TabIndex = 12
            '
            'StatusLabel
            '
            Me.StatusLabel.BackColor = System.Drawing.SystemColors.Control
            Me.StatusLabel.ForeColor = System.Drawing.Color.Black
            Me.StatusLabel.Name = "tssStatus"
            Me.StatusLabel.Size = New System.Drawing.Size(407, 17)
            Me.StatusLabel.Spring = True
            Me.StatusLabel.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
            '
            'ProjectProgressBar
            '
            Me.ProjectProgressBar.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                        Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
            Me.ProjectProgressBar.ImeMode = System.Windows.Forms.ImeMode.NoControl
            Me.ProjectProgressBar.Location = New System.Drawing.Point(116, 105)
            Me.ProjectProgressBar.Margin = New System.Windows.Forms.Padding(3, 3, 3, 2)
            Me.ProjectProgressBar.Name = "pbrProject"
            Me.ProjectProgressBar.Size = New System.Drawing.Size(282, 16)
            Me.ProjectProgressBar.Step = 1
            Me.ProjectProgressBar.TabIndex = 4
            '
            'ProjectItemTextBox
            '
            Me.ProjectItemTextBox.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                        Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
            Me.ProjectItemTextBox.BackColor = System.Drawing.SystemColors.Control
            Me.ProjectItemTextBox.BorderStyle = System.Windows.Forms.BorderStyle.None
            Me.ProjectItemTextBox.Font = New System.Drawing.Font("Verdana", 8.25!)
            Me.ProjectItemTextBox.ForeColor = System.Drawing.Color.MidnightBlue
            Me.ProjectItemTextBox.Location = New System.Drawing.Point(116, 134)
            Me.ProjectItemTextBox.Margin = New System.Windows.Forms.Padding(3, 1, 3, 3)
            Me.ProjectItemTextBox.Name = "txtProjectItem"
            Me.ProjectItemTextBox.Size = New System.Drawing.Size(282, 13)
            Me.ProjectItemTextBox.TabIndex = 5
            Me.ProjectItemTextBox.TabStop = False
            '
            'MemberTextBox
            '
            Me.MemberTextBox.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                        Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
            Me.MemberTextBox.BackColor = System.Drawing.SystemColors.Control
            Me.MemberTextBox.BorderStyle = System.Windows.Forms.BorderStyle.None
            Me.MemberTextBox.Font = New System.Drawing.Font("Verdana", 8.25!)
            Me.MemberTextBox.ForeColor = System.Drawing.Color.MidnightBlue
            Me.MemberTextBox.Location = New System.Drawing.Point(116, 181)
            Me.MemberTextBox.Margin = New System.Windows.Forms.Padding(3, 1, 3, 3)
            Me.MemberTextBox.Name = "txtMember"
            Me.MemberTextBox.Size = New System.Drawing.Size(282, 13)
            Me.MemberTextBox.TabIndex = 8
            Me.MemberTextBox.TabStop = False
            '
            'MemberProgressBar
            '
            Me.MemberProgressBar.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                        Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
            Me.MemberProgressBar.ImeMode = System.Windows.Forms.ImeMode.NoControl
            Me.MemberProgressBar.Location = New System.Drawing.Point(116, 197)
            Me.MemberProgressBar.Margin = New System.Windows.Forms.Padding(3, 3, 3, 2)
            Me.MemberProgressBar.Name = "pbrMember"
            Me.MemberProgressBar.Size = New System.Drawing.Size(282, 16)
            Me.MemberProgressBar.Step = 1
            Me.MemberProgressBar.TabIndex = 10
            '
            'lblProject
            '
            Me.lblProject.AutoSize = True
            Me.lblProject.Font = New System.Drawing.Font("Verdana", 8.25!, System.Drawing.FontStyle.Bold)
            Me.lblProject.ForeColor = System.Drawing.Color.FromArgb(CType(CType(64, Byte), Integer), CType(CType(64, Byte), Integer), CType(CType(64, Byte), Integer))
            Me.lblProject.ImeMode = System.Windows.Forms.ImeMode.NoControl
            Me.lblProject.Location = New System.Drawing.Point(13, 89)
            Me.lblProject.Margin = New System.Windows.Forms.Padding(0)
            Me.lblProject.Name = "lblProject"
            Me.lblProject.Size = New System.Drawing.Size(51, 13)
            Me.lblProject.TabIndex = 3
            Me.lblProject.Text = "Project :"
            '
            'lblProjectItem
            '
            Me.lblProjectItem.AutoSize = True
            Me.lblProjectItem.Font = New System.Drawing.Font("Verdana", 8.25!, System.Drawing.FontStyle.Bold)
            Me.lblProjectItem.ForeColor = System.Drawing.Color.FromArgb(CType(CType(64, Byte), Integer), CType(CType(64, Byte), Integer), CType(CType(64, Byte), Integer))
            Me.lblProjectItem.ImeMode = System.Windows.Forms.ImeMode.NoControl
            Me.lblProjectItem.Location = New System.Drawing.Point(13, 134)
            Me.lblProjectItem.Margin = New System.Windows.Forms.Padding(0)
            Me.lblProjectItem.Name = "lblProjectItem"
            Me.lblProjectItem.Size = New System.Drawing.Size(75, 13)
            Me.lblProjectItem.TabIndex = 6
            Me.lblProjectItem.Text = "Project Item :"
            '
            'lblMember
            '
            Me.lblMember.AutoSize = True
            Me.lblMember.Font = New System.Drawing.Font("Verdana", 8.25!, System.Drawing.FontStyle.Bold)
            Me.lblMember.ForeColor = System.Drawing.Color.FromArgb(CType(CType(64, Byte), Integer), CType(CType(64, Byte), Integer), CType(CType(64, Byte), Integer))
            Me.lblMember.ImeMode = System.Windows.Forms.ImeMode.NoControl
            Me.lblMember.Location = New System.Drawing.Point(13, 181)
            Me.lblMember.Margin = New System.Windows.Forms.Padding(0)
            Me.lblMember.Name = "lblMember"
            Me.lblMember.Size = New System.Drawing.Size(55, 13)
            Me.lblMember.TabIndex = 9
            Me.lblMember.Text = "Member :"
            '
            'ProjectTextBox
            '
            Me.ProjectTextBox.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                        Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
            Me.ProjectTextBox.BackColor = System.Drawing.SystemColors.Control
            Me.ProjectTextBox.BorderStyle = System.Windows.Forms.BorderStyle.None
            Me.ProjectTextBox.Font = New System.Drawing.Font("Verdana", 8.25!)
            Me.ProjectTextBox.ForeColor = System.Drawing.Color.MidnightBlue
            Me.ProjectTextBox.Location = New System.Drawing.Point(116, 89)
            Me.ProjectTextBox.Margin = New System.Windows.Forms.Padding(3, 1, 3, 3)
            Me.ProjectTextBox.Name = "txtProject"
            Me.ProjectTextBox.Size = New System.Drawing.Size(294, 13)
            Me.ProjectTextBox.TabIndex = 2
            Me.ProjectTextBox.TabStop = False
            '
            'ProgressListBox
            '
            Me.ProgressListBox.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                        Or System.Windows.Forms.AnchorStyles.Left) _
                        Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
            Me.ProgressListBox.BackColor = System.Drawing.Color.WhiteSmoke
            Me.ProgressListBox.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
            Me.ProgressListBox.ForeColor = System.Drawing.Color.Gray
            Me.ProgressListBox.FormattingEnabled = True
            Me.ProgressListBox.HorizontalScrollbar = True
            Me.ProgressListBox.Location = New System.Drawing.Point(19, 228)
            Me.ProgressListBox.Name = "lstProgress"
            Me.ProgressListBox.Size = New System.Drawing.Size(379, 93)
            Me.ProgressListBox.TabIndex = 157
            '
            'TitlePictureBox
            '
            Me.TitlePictureBox.BackgroundImage = CType(ImageResources.Form_Title_Canvas, System.Drawing.Image)
            Me.TitlePictureBox.Dock = System.Windows.Forms.DockStyle.Top
            Me.TitlePictureBox.Image = CType(resources.GetObject("picFormTitle.Image"), System.Drawing.Image)
            Me.TitlePictureBox.ImeMode = System.Windows.Forms.ImeMode.NoControl
            Me.TitlePictureBox.Location = New System.Drawing.Point(0, 0)
            Me.TitlePictureBox.Margin = New System.Windows.Forms.Padding(0)
            Me.TitlePictureBox.Name = "picFormTitle"
            Me.TitlePictureBox.Size = New System.Drawing.Size(422, 58)
            Me.TitlePictureBox.SizeMode = System.Windows.Forms.PictureBoxSizeMode.CenterImage
            Me.TitlePictureBox.TabIndex = 158
            Me.TitlePictureBox.TabStop = False
            '
            'ProgressForm
            '
            Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
            Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
            Me.BackColor = System.Drawing.SystemColors.Control
            Me.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Stretch
            Me.ClientSize = New System.Drawing.Size(422, 401)
            Me.ControlBox = False
            Me.Controls.Add(Me.TitlePictureBox)
            Me.Controls.Add(Me.ProgressListBox)
            Me.Controls.Add(Me.ProjectTextBox)
            Me.Controls.Add(Me.lblMember)
            Me.Controls.Add(Me.MemberProgressBar)
            Me.Controls.Add(Me.MemberTextBox)
            Me.Controls.Add(Me.ProjectItemProgressBar)
            Me.Controls.Add(Me.ProjectItemTextBox)
            Me.Controls.Add(Me.lblProjectItem)
            Me.Controls.Add(Me.lblProject)
            Me.Controls.Add(Me.ProjectProgressBar)
            Me.Controls.Add(Me.ssStatus)
            Me.Controls.Add(Me.ProductVersionLabel)
            Me.Controls.Add(Me.lblAdvice)
            Me.Controls.Add(Me.CancelButton)
            Me.DoubleBuffered = True
            Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle
            Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
            Me.MaximizeBox = False
            Me.MinimizeBox = False
            Me.Name = "ProgressForm"
            Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
            Me.ssStatus.ResumeLayout(False)
            Me.ssStatus.PerformLayout()
            CType(Me.TitlePictureBox, System.ComponentModel.ISupportInitialize).EndInit()
            Me.ResumeLayout(False)
            Me.PerformLayout()

        End Sub
        Friend WithEvents MiniToolStrip As System.Windows.Forms.StatusStrip
        Friend WithEvents ProductVersionLabel As System.Windows.Forms.Label
        Private WithEvents lblAdvice As System.Windows.Forms.Label
        Friend WithEvents ProjectItemProgressBar As System.Windows.Forms.ProgressBar
        Friend WithEvents CancelButton As System.Windows.Forms.Button
        Private WithEvents ssStatus As System.Windows.Forms.StatusStrip
        Friend WithEvents StatusLabel As System.Windows.Forms.ToolStripStatusLabel
        Friend WithEvents ProjectProgressBar As System.Windows.Forms.ProgressBar
        Friend WithEvents ProjectItemTextBox As System.Windows.Forms.TextBox
        Friend WithEvents MemberTextBox As System.Windows.Forms.TextBox
        Friend WithEvents MemberProgressBar As System.Windows.Forms.ProgressBar
        Private WithEvents lblProject As System.Windows.Forms.Label
        Private WithEvents lblProjectItem As System.Windows.Forms.Label
        Private WithEvents lblMember As System.Windows.Forms.Label
        Friend WithEvents ProjectTextBox As System.Windows.Forms.TextBox
        Friend WithEvents ProgressListBox As System.Windows.Forms.ListBox
        Friend WithEvents TitlePictureBox As System.Windows.Forms.PictureBox
    End Class
End Namespace
