Namespace App
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class OptionsForm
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(OptionsForm))
        Me.blockStyleLabel = New System.Windows.Forms.Label()
        Dim cancelOptionsButton As System.Windows.Forms.Button = New System.Windows.Forms.Button()
        Me.CancelButton = cancelOptionsButton
        Me.tabBlockStyle = New System.Windows.Forms.TabPage()
        Me.blockStyleText = New System.Windows.Forms.TextBox()
        Me.tabAddIn = New System.Windows.Forms.TabPage()
        Me.copyNowLabel = New System.Windows.Forms.Label()
        Me.copyLabel = New System.Windows.Forms.Label()
        Me.addCopyNowEditMenuCheck = New System.Windows.Forms.CheckBox()
        Me.addCopyEditMenuCheck = New System.Windows.Forms.CheckBox()
        Me.addCopyNowContextMenuCheck = New System.Windows.Forms.CheckBox()
        Me.addCopyContextMenuCheck = New System.Windows.Forms.CheckBox()
        Me.lineStyleText = New System.Windows.Forms.TextBox()
        Me.fileStyleLabel = New System.Windows.Forms.Label()
        Me.lineStyleLabel = New System.Windows.Forms.Label()
        Me.creditLabel = New System.Windows.Forms.LinkLabel()
        Me.tabLineStyle = New System.Windows.Forms.TabPage()
        Me.copyrightLabel = New System.Windows.Forms.Label()
        Me.versionLabel = New System.Windows.Forms.Label()
        Me.tabAbout = New System.Windows.Forms.TabPage()
        Me.licenseText = New System.Windows.Forms.TextBox()
        Me.removeIndentationCheck = New System.Windows.Forms.CheckBox()
        Me.tabSizeText = New System.Windows.Forms.TextBox()
        Me.fileStyleText = New System.Windows.Forms.TextBox()
        Me.overrideTabSizeCheck = New System.Windows.Forms.CheckBox()
        Me.fontListText = New System.Windows.Forms.TextBox()
        Me.tabs = New System.Windows.Forms.TabControl()
        Me.tabGeneral = New System.Windows.Forms.TabPage()
        Me.fontSizeText = New System.Windows.Forms.TextBox()
        Me.overrideFontSizeCheck = New System.Windows.Forms.CheckBox()
        Me.overrideFontListCheck = New System.Windows.Forms.CheckBox()
        Me.stripLineBreaksCheck = New System.Windows.Forms.CheckBox()
        Me.embedStylesCheck = New System.Windows.Forms.CheckBox()
        Me.numberLinesFromText = New System.Windows.Forms.TextBox()
        Me.numberLinesCheck = New System.Windows.Forms.CheckBox()
        Me.wrapWordsCheck = New System.Windows.Forms.CheckBox()
        Me.tabFileStyle = New System.Windows.Forms.TabPage()
        Me.okButton = New System.Windows.Forms.Button()
        Me.tabBlockStyle.SuspendLayout()
        Me.tabAddIn.SuspendLayout()
        Me.tabLineStyle.SuspendLayout()
        Me.tabAbout.SuspendLayout()
        Me.tabs.SuspendLayout()
        Me.tabGeneral.SuspendLayout()
        Me.tabFileStyle.SuspendLayout()
        Me.SuspendLayout()
        '
        'blockStyleLabel
        '
        Me.blockStyleLabel.Location = New System.Drawing.Point(8, 8)
        Me.blockStyleLabel.Name = "blockStyleLabel"
        Me.blockStyleLabel.Size = New System.Drawing.Size(392, 16)
        Me.blockStyleLabel.TabIndex = 3
        Me.blockStyleLabel.Text = "Block Style Elements, options, and values (one per line):"
        '
        'tabBlockStyle
        '
        Me.tabBlockStyle.Controls.Add(Me.blockStyleLabel)
        Me.tabBlockStyle.Controls.Add(Me.blockStyleText)
        Me.tabBlockStyle.Location = New System.Drawing.Point(4, 22)
        Me.tabBlockStyle.Name = "tabBlockStyle"
        Me.tabBlockStyle.Size = New System.Drawing.Size(416, 158)
        Me.tabBlockStyle.TabIndex = 3
        Me.tabBlockStyle.Text = "Code Block Style"
        '
        'blockStyleText
        '
        Me.blockStyleText.AcceptsReturn = True
        Me.blockStyleText.Location = New System.Drawing.Point(8, 24)
        Me.blockStyleText.Multiline = True
        Me.blockStyleText.Name = "blockStyleText"
        Me.blockStyleText.ScrollBars = System.Windows.Forms.ScrollBars.Vertical
        Me.blockStyleText.Size = New System.Drawing.Size(400, 128)
        Me.blockStyleText.TabIndex = 15
        '
        'tabAddIn
        '
        Me.tabAddIn.Controls.Add(Me.copyNowLabel)
        Me.tabAddIn.Controls.Add(Me.copyLabel)
        Me.tabAddIn.Controls.Add(Me.addCopyNowEditMenuCheck)
        Me.tabAddIn.Controls.Add(Me.addCopyEditMenuCheck)
        Me.tabAddIn.Controls.Add(Me.addCopyNowContextMenuCheck)
        Me.tabAddIn.Controls.Add(Me.addCopyContextMenuCheck)
        Me.tabAddIn.Location = New System.Drawing.Point(4, 22)
        Me.tabAddIn.Name = "tabAddIn"
        Me.tabAddIn.Size = New System.Drawing.Size(416, 158)
        Me.tabAddIn.TabIndex = 5
        Me.tabAddIn.Text = "Copy Add-in"
        '
        'copyNowLabel
        '
        Me.copyNowLabel.Location = New System.Drawing.Point(8, 80)
        Me.copyNowLabel.Name = "copyNowLabel"
        Me.copyNowLabel.Size = New System.Drawing.Size(400, 16)
        Me.copyNowLabel.TabIndex = 6
        Me.copyNowLabel.Text = "Copy Now: Copies and formats the code directly to the clipboard"
        '
        'copyLabel
        '
        Me.copyLabel.Location = New System.Drawing.Point(8, 8)
        Me.copyLabel.Name = "copyLabel"
        Me.copyLabel.Size = New System.Drawing.Size(400, 16)
        Me.copyLabel.TabIndex = 5
        Me.copyLabel.Text = "Copy: Displays the code and it's formatted clipboard buffer used to cut-and-pa" & _
            "ste"
        '
        'addCopyNowEditMenuCheck
        '
        Me.addCopyNowEditMenuCheck.BackColor = System.Drawing.SystemColors.Control
        Me.addCopyNowEditMenuCheck.Location = New System.Drawing.Point(8, 104)
        Me.addCopyNowEditMenuCheck.Name = "addCopyNowEditMenuCheck"
        Me.addCopyNowEditMenuCheck.Size = New System.Drawing.Size(400, 16)
        Me.addCopyNowEditMenuCheck.TabIndex = 3
        Me.addCopyNowEditMenuCheck.Text = "Add ""Copy Now"" to the Edit Dropdown Menu"
        Me.addCopyNowEditMenuCheck.UseVisualStyleBackColor = False
        '
        'addCopyEditMenuCheck
        '
        Me.addCopyEditMenuCheck.BackColor = System.Drawing.SystemColors.Control
        Me.addCopyEditMenuCheck.Location = New System.Drawing.Point(8, 32)
        Me.addCopyEditMenuCheck.Name = "addCopyEditMenuCheck"
        Me.addCopyEditMenuCheck.Size = New System.Drawing.Size(400, 16)
        Me.addCopyEditMenuCheck.TabIndex = 1
        Me.addCopyEditMenuCheck.Text = "Add ""Copy"" to the Edit Dropdown Menu"
        Me.addCopyEditMenuCheck.UseVisualStyleBackColor = False
        '
        'addCopyNowContextMenuCheck
        '
        Me.addCopyNowContextMenuCheck.BackColor = System.Drawing.SystemColors.Control
        Me.addCopyNowContextMenuCheck.Location = New System.Drawing.Point(8, 128)
        Me.addCopyNowContextMenuCheck.Name = "addCopyNowContextMenuCheck"
        Me.addCopyNowContextMenuCheck.Size = New System.Drawing.Size(400, 16)
        Me.addCopyNowContextMenuCheck.TabIndex = 4
        Me.addCopyNowContextMenuCheck.Text = "Add ""Copy Now"" to the Text Editor Context Menu"
        Me.addCopyNowContextMenuCheck.UseVisualStyleBackColor = False
        '
        'addCopyContextMenuCheck
        '
        Me.addCopyContextMenuCheck.BackColor = System.Drawing.SystemColors.Control
        Me.addCopyContextMenuCheck.Location = New System.Drawing.Point(8, 56)
        Me.addCopyContextMenuCheck.Name = "addCopyContextMenuCheck"
        Me.addCopyContextMenuCheck.Size = New System.Drawing.Size(400, 16)
        Me.addCopyContextMenuCheck.TabIndex = 2
        Me.addCopyContextMenuCheck.Text = "Add ""Copy"" to the Text Editor Context Menu"
        Me.addCopyContextMenuCheck.UseVisualStyleBackColor = False
        '
        'lineStyleText
        '
        Me.lineStyleText.AcceptsReturn = True
        Me.lineStyleText.Location = New System.Drawing.Point(8, 24)
        Me.lineStyleText.Multiline = True
        Me.lineStyleText.Name = "lineStyleText"
        Me.lineStyleText.ScrollBars = System.Windows.Forms.ScrollBars.Vertical
        Me.lineStyleText.Size = New System.Drawing.Size(400, 128)
        Me.lineStyleText.TabIndex = 14
        '
        'fileStyleLabel
        '
        Me.fileStyleLabel.Location = New System.Drawing.Point(8, 8)
        Me.fileStyleLabel.Name = "fileStyleLabel"
        Me.fileStyleLabel.Size = New System.Drawing.Size(392, 16)
        Me.fileStyleLabel.TabIndex = 1
        Me.fileStyleLabel.Text = "File Style Elements, options, and values (one per line):"
        '
        'lineStyleLabel
        '
        Me.lineStyleLabel.Location = New System.Drawing.Point(8, 8)
        Me.lineStyleLabel.Name = "lineStyleLabel"
        Me.lineStyleLabel.Size = New System.Drawing.Size(392, 16)
        Me.lineStyleLabel.TabIndex = 2
        Me.lineStyleLabel.Text = "Line Style Elements, options, and values (one per line):"
        '
        'creditLabel
        '
        Me.creditLabel.Location = New System.Drawing.Point(8, 136)
        Me.creditLabel.Name = "creditLabel"
        Me.creditLabel.Size = New System.Drawing.Size(334, 16)
        Me.creditLabel.TabIndex = 2
        Me.creditLabel.TabStop = True
        Me.creditLabel.Text = "Programming by Jordan Blake from www.c-sharpcorner.com"
        '
        'tabLineStyle
        '
        Me.tabLineStyle.Controls.Add(Me.lineStyleLabel)
        Me.tabLineStyle.Controls.Add(Me.lineStyleText)
        Me.tabLineStyle.Location = New System.Drawing.Point(4, 22)
        Me.tabLineStyle.Name = "tabLineStyle"
        Me.tabLineStyle.Size = New System.Drawing.Size(416, 158)
        Me.tabLineStyle.TabIndex = 2
        Me.tabLineStyle.Text = "Code Line Style"
        '
        'copyrightLabel
        '
        Me.copyrightLabel.Location = New System.Drawing.Point(8, 32)
        Me.copyrightLabel.Name = "copyrightLabel"
        Me.copyrightLabel.Size = New System.Drawing.Size(400, 16)
        Me.copyrightLabel.TabIndex = 8
        Me.copyrightLabel.Text = "Copyright 2013-2018 Morgan Reed"
        '
        'versionLabel
        '
        Me.versionLabel.Location = New System.Drawing.Point(8, 8)
        Me.versionLabel.Name = "versionLabel"
        Me.versionLabel.Size = New System.Drawing.Size(400, 16)
        Me.versionLabel.TabIndex = 6
        Me.versionLabel.Text = "Version 13.0.18"
        '
        'tabAbout
        '
        Me.tabAbout.Controls.Add(Me.creditLabel)
        Me.tabAbout.Controls.Add(Me.copyrightLabel)
        Me.tabAbout.Controls.Add(Me.versionLabel)
        Me.tabAbout.Controls.Add(Me.licenseText)
        Me.tabAbout.Location = New System.Drawing.Point(4, 22)
        Me.tabAbout.Name = "tabAbout"
        Me.tabAbout.Size = New System.Drawing.Size(416, 158)
        Me.tabAbout.TabIndex = 4
        Me.tabAbout.Text = "About"
        '
        'licenseText
        '
        Me.licenseText.Location = New System.Drawing.Point(8, 56)
        Me.licenseText.Multiline = True
        Me.licenseText.Name = "licenseText"
        Me.licenseText.ReadOnly = True
        Me.licenseText.ScrollBars = System.Windows.Forms.ScrollBars.Vertical
        Me.licenseText.Size = New System.Drawing.Size(400, 72)
        Me.licenseText.TabIndex = 1
        Me.licenseText.Text = resources.GetString("licenseText.Text")
        '
        'removeIndentationCheck
        '
        Me.removeIndentationCheck.BackColor = System.Drawing.SystemColors.Control
        Me.removeIndentationCheck.Location = New System.Drawing.Point(216, 56)
        Me.removeIndentationCheck.Name = "removeIndentationCheck"
        Me.removeIndentationCheck.Size = New System.Drawing.Size(128, 16)
        Me.removeIndentationCheck.TabIndex = 6
        Me.removeIndentationCheck.Text = "Remove Indentation"
        Me.removeIndentationCheck.UseVisualStyleBackColor = False
        '
        'tabSizeText
        '
        Me.tabSizeText.Location = New System.Drawing.Point(136, 80)
        Me.tabSizeText.Name = "tabSizeText"
        Me.tabSizeText.Size = New System.Drawing.Size(24, 20)
        Me.tabSizeText.TabIndex = 8
        '
        'fileStyleText
        '
        Me.fileStyleText.AcceptsReturn = True
        Me.fileStyleText.Location = New System.Drawing.Point(8, 24)
        Me.fileStyleText.Multiline = True
        Me.fileStyleText.Name = "fileStyleText"
        Me.fileStyleText.ScrollBars = System.Windows.Forms.ScrollBars.Vertical
        Me.fileStyleText.Size = New System.Drawing.Size(400, 128)
        Me.fileStyleText.TabIndex = 13
        '
        'overrideTabSizeCheck
        '
        Me.overrideTabSizeCheck.Location = New System.Drawing.Point(8, 80)
        Me.overrideTabSizeCheck.Name = "overrideTabSizeCheck"
        Me.overrideTabSizeCheck.Size = New System.Drawing.Size(120, 16)
        Me.overrideTabSizeCheck.TabIndex = 7
        Me.overrideTabSizeCheck.Text = "Override Tab Size"
        '
        'fontListText
        '
        Me.fontListText.Location = New System.Drawing.Point(136, 104)
        Me.fontListText.Name = "fontListText"
        Me.fontListText.Size = New System.Drawing.Size(272, 20)
        Me.fontListText.TabIndex = 10
        '
        'tabs
        '
        Me.tabs.Controls.Add(Me.tabGeneral)
        Me.tabs.Controls.Add(Me.tabFileStyle)
        Me.tabs.Controls.Add(Me.tabLineStyle)
        Me.tabs.Controls.Add(Me.tabBlockStyle)
        Me.tabs.Controls.Add(Me.tabAddIn)
        Me.tabs.Controls.Add(Me.tabAbout)
        Me.tabs.Location = New System.Drawing.Point(34, 24)
        Me.tabs.Name = "tabs"
        Me.tabs.SelectedIndex = 0
        Me.tabs.Size = New System.Drawing.Size(424, 184)
        Me.tabs.TabIndex = 18
        '
        'tabGeneral
        '
        Me.tabGeneral.Controls.Add(Me.removeIndentationCheck)
        Me.tabGeneral.Controls.Add(Me.tabSizeText)
        Me.tabGeneral.Controls.Add(Me.overrideTabSizeCheck)
        Me.tabGeneral.Controls.Add(Me.fontListText)
        Me.tabGeneral.Controls.Add(Me.fontSizeText)
        Me.tabGeneral.Controls.Add(Me.overrideFontSizeCheck)
        Me.tabGeneral.Controls.Add(Me.overrideFontListCheck)
        Me.tabGeneral.Controls.Add(Me.stripLineBreaksCheck)
        Me.tabGeneral.Controls.Add(Me.embedStylesCheck)
        Me.tabGeneral.Controls.Add(Me.numberLinesFromText)
        Me.tabGeneral.Controls.Add(Me.numberLinesCheck)
        Me.tabGeneral.Controls.Add(Me.wrapWordsCheck)
        Me.tabGeneral.Location = New System.Drawing.Point(4, 22)
        Me.tabGeneral.Name = "tabGeneral"
        Me.tabGeneral.Size = New System.Drawing.Size(416, 158)
        Me.tabGeneral.TabIndex = 0
        Me.tabGeneral.Text = "General"
        '
        'fontSizeText
        '
        Me.fontSizeText.Location = New System.Drawing.Point(136, 128)
        Me.fontSizeText.Name = "fontSizeText"
        Me.fontSizeText.Size = New System.Drawing.Size(24, 20)
        Me.fontSizeText.TabIndex = 12
        '
        'overrideFontSizeCheck
        '
        Me.overrideFontSizeCheck.Location = New System.Drawing.Point(8, 128)
        Me.overrideFontSizeCheck.Name = "overrideFontSizeCheck"
        Me.overrideFontSizeCheck.Size = New System.Drawing.Size(120, 16)
        Me.overrideFontSizeCheck.TabIndex = 11
        Me.overrideFontSizeCheck.Text = "Override Font Size"
        '
        'overrideFontListCheck
        '
        Me.overrideFontListCheck.Location = New System.Drawing.Point(8, 104)
        Me.overrideFontListCheck.Name = "overrideFontListCheck"
        Me.overrideFontListCheck.Size = New System.Drawing.Size(120, 16)
        Me.overrideFontListCheck.TabIndex = 9
        Me.overrideFontListCheck.Text = "Override Font List"
        '
        'stripLineBreaksCheck
        '
        Me.stripLineBreaksCheck.BackColor = System.Drawing.SystemColors.Control
        Me.stripLineBreaksCheck.Location = New System.Drawing.Point(216, 32)
        Me.stripLineBreaksCheck.Name = "stripLineBreaksCheck"
        Me.stripLineBreaksCheck.Size = New System.Drawing.Size(112, 16)
        Me.stripLineBreaksCheck.TabIndex = 4
        Me.stripLineBreaksCheck.Text = "Strip Line Breaks"
        Me.stripLineBreaksCheck.UseVisualStyleBackColor = False
        '
        'embedStylesCheck
        '
        Me.embedStylesCheck.BackColor = System.Drawing.SystemColors.Control
        Me.embedStylesCheck.Location = New System.Drawing.Point(8, 56)
        Me.embedStylesCheck.Name = "embedStylesCheck"
        Me.embedStylesCheck.Size = New System.Drawing.Size(96, 16)
        Me.embedStylesCheck.TabIndex = 5
        Me.embedStylesCheck.Text = "Embed Styles"
        Me.embedStylesCheck.UseVisualStyleBackColor = False
        '
        'numberLinesFromText
        '
        Me.numberLinesFromText.Location = New System.Drawing.Point(136, 8)
        Me.numberLinesFromText.Name = "numberLinesFromText"
        Me.numberLinesFromText.Size = New System.Drawing.Size(48, 20)
        Me.numberLinesFromText.TabIndex = 2
        '
        'numberLinesCheck
        '
        Me.numberLinesCheck.Location = New System.Drawing.Point(8, 8)
        Me.numberLinesCheck.Name = "numberLinesCheck"
        Me.numberLinesCheck.Size = New System.Drawing.Size(128, 16)
        Me.numberLinesCheck.TabIndex = 1
        Me.numberLinesCheck.Text = "Number Lines from"
        '
        'wrapWordsCheck
        '
        Me.wrapWordsCheck.BackColor = System.Drawing.SystemColors.Control
        Me.wrapWordsCheck.Location = New System.Drawing.Point(8, 32)
        Me.wrapWordsCheck.Name = "wrapWordsCheck"
        Me.wrapWordsCheck.Size = New System.Drawing.Size(88, 16)
        Me.wrapWordsCheck.TabIndex = 3
        Me.wrapWordsCheck.Text = "Wrap Words"
        Me.wrapWordsCheck.UseVisualStyleBackColor = False
        '
        'tabFileStyle
        '
        Me.tabFileStyle.Controls.Add(Me.fileStyleLabel)
        Me.tabFileStyle.Controls.Add(Me.fileStyleText)
        Me.tabFileStyle.Location = New System.Drawing.Point(4, 22)
        Me.tabFileStyle.Name = "tabFileStyle"
        Me.tabFileStyle.Size = New System.Drawing.Size(416, 158)
        Me.tabFileStyle.TabIndex = 1
        Me.tabFileStyle.Text = "File Style"
        '
        'okButton
        '
        Me.okButton.Location = New System.Drawing.Point(170, 216)
        Me.okButton.Name = "okButton"
        Me.okButton.Size = New System.Drawing.Size(75, 23)
        Me.okButton.TabIndex = 19
        Me.okButton.Text = "OK"
        '
        'cancelButton
        '
        cancelOptionsButton.DialogResult = System.Windows.Forms.DialogResult.Cancel
        cancelOptionsButton.Location = New System.Drawing.Point(251, 216)
        cancelOptionsButton.Name = "cancelButton"
        cancelOptionsButton.Size = New System.Drawing.Size(75, 23)
        cancelOptionsButton.TabIndex = 20
        cancelOptionsButton.Text = "Cancel"
        '
        'Options
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(492, 262)
        Me.Controls.Add(Me.tabs)
        Me.Controls.Add(Me.okButton)
        Me.Controls.Add(cancelOptionsButton)
        Me.Name = "Options"
        Me.Text = "Options"
        Me.tabBlockStyle.ResumeLayout(False)
        Me.tabBlockStyle.PerformLayout()
        Me.tabAddIn.ResumeLayout(False)
        Me.tabLineStyle.ResumeLayout(False)
        Me.tabLineStyle.PerformLayout()
        Me.tabAbout.ResumeLayout(False)
        Me.tabAbout.PerformLayout()
        Me.tabs.ResumeLayout(False)
        Me.tabGeneral.ResumeLayout(False)
        Me.tabGeneral.PerformLayout()
        Me.tabFileStyle.ResumeLayout(False)
        Me.tabFileStyle.PerformLayout()
        Me.ResumeLayout(False)

    End Sub
    Private WithEvents blockStyleLabel As System.Windows.Forms.Label
    Private WithEvents tabBlockStyle As System.Windows.Forms.TabPage
    Private WithEvents blockStyleText As System.Windows.Forms.TextBox
    Private WithEvents tabAddIn As System.Windows.Forms.TabPage
    Private WithEvents copyNowLabel As System.Windows.Forms.Label
    Private WithEvents copyLabel As System.Windows.Forms.Label
    Private WithEvents addCopyNowEditMenuCheck As System.Windows.Forms.CheckBox
    Private WithEvents addCopyEditMenuCheck As System.Windows.Forms.CheckBox
    Private WithEvents addCopyNowContextMenuCheck As System.Windows.Forms.CheckBox
    Private WithEvents addCopyContextMenuCheck As System.Windows.Forms.CheckBox
    Private WithEvents lineStyleText As System.Windows.Forms.TextBox
    Private WithEvents fileStyleLabel As System.Windows.Forms.Label
    Private WithEvents lineStyleLabel As System.Windows.Forms.Label
    Private WithEvents creditLabel As System.Windows.Forms.LinkLabel
    Private WithEvents tabLineStyle As System.Windows.Forms.TabPage
    Private WithEvents copyrightLabel As System.Windows.Forms.Label
    Private WithEvents versionLabel As System.Windows.Forms.Label
    Private WithEvents tabAbout As System.Windows.Forms.TabPage
    Private WithEvents licenseText As System.Windows.Forms.TextBox
    Private WithEvents removeIndentationCheck As System.Windows.Forms.CheckBox
    Private WithEvents tabSizeText As System.Windows.Forms.TextBox
    Private WithEvents fileStyleText As System.Windows.Forms.TextBox
    Private WithEvents overrideTabSizeCheck As System.Windows.Forms.CheckBox
    Private WithEvents fontListText As System.Windows.Forms.TextBox
    Private WithEvents tabs As System.Windows.Forms.TabControl
    Private WithEvents tabGeneral As System.Windows.Forms.TabPage
    Private WithEvents fontSizeText As System.Windows.Forms.TextBox
    Private WithEvents overrideFontSizeCheck As System.Windows.Forms.CheckBox
    Private WithEvents overrideFontListCheck As System.Windows.Forms.CheckBox
    Private WithEvents stripLineBreaksCheck As System.Windows.Forms.CheckBox
    Private WithEvents embedStylesCheck As System.Windows.Forms.CheckBox
    Private WithEvents numberLinesFromText As System.Windows.Forms.TextBox
    Private WithEvents numberLinesCheck As System.Windows.Forms.CheckBox
    Private WithEvents wrapWordsCheck As System.Windows.Forms.CheckBox
    Private WithEvents tabFileStyle As System.Windows.Forms.TabPage
    Private WithEvents okButton As System.Windows.Forms.Button
End Class
End Namespace
