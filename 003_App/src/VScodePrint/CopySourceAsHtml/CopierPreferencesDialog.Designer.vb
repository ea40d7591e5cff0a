Imports System.ComponentModel

Namespace VScodePrint.CopySourceAsHtml
Partial Class CopierPreferencesDialog
    Inherits Form

    Private tabControl As System.Windows.Forms.TabControl
    Private generalTab As System.Windows.Forms.TabPage
    Private numberLinesCheckBox As System.Windows.Forms.CheckBox
    Private numberLinesText As System.Windows.Forms.TextBox
    Private wrapWordsCheckBox As System.Windows.Forms.CheckBox
    Private embedStylesCheckBox As System.Windows.Forms.CheckBox
    Private stripLineBreaksCheckBox As System.Windows.Forms.CheckBox
    Private removeIndentationCheckBox As System.Windows.Forms.CheckBox
    Private overrideTabSizeCheckBox As System.Windows.Forms.CheckBox
    Private tabSizeText As System.Windows.Forms.TextBox
    Private overrideFontListCheckBox As System.Windows.Forms.CheckBox
    Private fontListText As System.Windows.Forms.TextBox
    Private overrideFontSizeCheckBox As System.Windows.Forms.CheckBox
    Private fontSizeText As System.Windows.Forms.TextBox
    Private stylesTab As System.Windows.Forms.TabPage
    Private fileStyleLabel As System.Windows.Forms.Label
    Private fileStyleText As System.Windows.Forms.TextBox
    Private lineStyleTab As System.Windows.Forms.TabPage
    Private lineStyleLabel As System.Windows.Forms.Label
    Private lineStyleText As System.Windows.Forms.TextBox
    Private blockStyleTab As System.Windows.Forms.TabPage
    Private blockStyleLabel As System.Windows.Forms.Label
    Private blockStyleText As System.Windows.Forms.TextBox
    Private menusTab As TabPage
    Private contextCopyPageMenuCheckbox As CheckBox
    Private contextCopyNowMenuCheckbox As CheckBox
    Private aboutTab As TabPage
    Private copierLabel As Label
    Private versionLabel As Label
    Private aboutText As TextBox
    Private copierUrlLink As LinkLabel
    Private OkCloseButton As Button
    Private components As Container = Nothing
    Private editCopyNowMenuCheckbox As CheckBox
    Private editCopypageMenuCheckbox As CheckBox
    Private editMenuLabel As Label
    Private contextMenuLabel As Label

    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing Then
            If Not (Me.components Is Nothing) Then
                Me.components.Dispose()
            End If
        End If
        MyBase.Dispose(disposing)
    End Sub

    Private Sub InitializeComponent()
        Me.tabControl = New System.Windows.Forms.TabControl()
        Me.generalTab = New System.Windows.Forms.TabPage()
        Me.numberLinesCheckBox = New System.Windows.Forms.CheckBox()
        Me.numberLinesText = New System.Windows.Forms.TextBox()
        Me.wrapWordsCheckBox = New System.Windows.Forms.CheckBox()
        Me.embedStylesCheckBox = New System.Windows.Forms.CheckBox()
        Me.stripLineBreaksCheckBox = New System.Windows.Forms.CheckBox()
        Me.removeIndentationCheckBox = New System.Windows.Forms.CheckBox()
        Me.overrideTabSizeCheckBox = New System.Windows.Forms.CheckBox()
        Me.tabSizeText = New System.Windows.Forms.TextBox()
        Me.overrideFontListCheckBox = New System.Windows.Forms.CheckBox()
        Me.fontListText = New System.Windows.Forms.TextBox()
        Me.overrideFontSizeCheckBox = New System.Windows.Forms.CheckBox()
        Me.fontSizeText = New System.Windows.Forms.TextBox()
        Me.stylesTab = New System.Windows.Forms.TabPage()
        Me.fileStyleLabel = New System.Windows.Forms.Label()
        Me.fileStyleText = New System.Windows.Forms.TextBox()
        Me.lineStyleTab = New System.Windows.Forms.TabPage()
        Me.lineStyleLabel = New System.Windows.Forms.Label()
        Me.lineStyleText = New System.Windows.Forms.TextBox()
        Me.blockStyleTab = New System.Windows.Forms.TabPage()
        Me.blockStyleLabel = New System.Windows.Forms.Label()
        Me.blockStyleText = New System.Windows.Forms.TextBox()
        Me.menusTab = New TabPage()
        Me.editMenuLabel = New Label()
        Me.editCopypageMenuCheckbox = New CheckBox()
        Me.editCopyNowMenuCheckbox = New CheckBox()
        Me.contextMenuLabel = New Label()
        Me.contextCopyPageMenuCheckbox = New CheckBox()
        Me.contextCopyNowMenuCheckbox = New CheckBox()
        Me.aboutTab = New TabPage()
        Me.copierLabel = New Label()
        Me.versionLabel = New Label()
        Me.aboutText = New TextBox()
        Me.copierUrlLink = New LinkLabel()
        Me.OkCloseButton = New Button()
        Me.SuspendLayout()
        '
        'tabControl: one page per group of settings, each a column of its controls
        '
        Me.tabControl.Location = New System.Drawing.Point(8, 8)
        Me.tabControl.Size = New System.Drawing.Size(542, 354)
        Me.tabControl.Anchor = AnchorStyles.Top Or AnchorStyles.Bottom Or AnchorStyles.Left Or AnchorStyles.Right
        Dim pages()() As Object = {
            New Object() {Me.generalTab, Me.numberLinesCheckBox, Me.numberLinesText, Me.wrapWordsCheckBox, Me.embedStylesCheckBox, Me.stripLineBreaksCheckBox, Me.removeIndentationCheckBox, Me.overrideTabSizeCheckBox, Me.tabSizeText, Me.overrideFontListCheckBox, Me.fontListText, Me.overrideFontSizeCheckBox, Me.fontSizeText},
            New Object() {Me.stylesTab, Me.fileStyleLabel, Me.fileStyleText},
            New Object() {Me.lineStyleTab, Me.lineStyleLabel, Me.lineStyleText},
            New Object() {Me.blockStyleTab, Me.blockStyleLabel, Me.blockStyleText},
            New Object() {Me.menusTab, Me.editMenuLabel, Me.editCopypageMenuCheckbox, Me.editCopyNowMenuCheckbox, Me.contextMenuLabel, Me.contextCopyPageMenuCheckbox, Me.contextCopyNowMenuCheckbox},
            New Object() {Me.aboutTab, Me.copierLabel, Me.versionLabel, Me.copierUrlLink, Me.aboutText}}
        For Each page As Object() In pages
            Dim tab As TabPage = CType(page(0), TabPage)
            Dim top As Integer = 8
            For i As Integer = 1 To page.Length - 1
                Dim ctl As Control = CType(page(i), Control)
                ctl.Location = New System.Drawing.Point(8, top)
                ctl.Width = 500
                If TypeOf ctl Is TextBox AndAlso page.Length = 3 Then
                    CType(ctl, TextBox).Multiline = True
                    ctl.Height = 260
                End If
                top += ctl.Height + 4
                tab.Controls.Add(ctl)
            Next
            Me.tabControl.TabPages.Add(tab)
        Next
        Me.aboutText.Multiline = True
        Me.aboutText.ReadOnly = True
        Me.aboutText.Height = 160
        '
        'OkCloseButton
        '
        Me.OkCloseButton.Location = New System.Drawing.Point(470, 372)
        Me.OkCloseButton.Size = New System.Drawing.Size(80, 26)
        Me.OkCloseButton.Anchor = AnchorStyles.Bottom Or AnchorStyles.Right
        AddHandler Me.OkCloseButton.Click, AddressOf Me.OkCloseButtonClick
        AddHandler Me.numberLinesCheckBox.CheckedChanged, AddressOf Me.NumberLinesButtonSelectionChanged
        AddHandler Me.overrideTabSizeCheckBox.CheckedChanged, AddressOf Me.OverrideTabSizeSelectionChanged
        AddHandler Me.overrideFontListCheckBox.CheckedChanged, AddressOf Me.OverrideFontListSelectionChanged
        AddHandler Me.overrideFontSizeCheckBox.CheckedChanged, AddressOf Me.OverrideFontSizeSelectionChanged
        AddHandler Me.copierUrlLink.LinkClicked, AddressOf Me.CopierUrlLinkLinkClicked
        '
        'CopierPreferencesDialog
        '
        Me.AcceptButton = Me.OkCloseButton
        Me.ClientSize = New System.Drawing.Size(558, 408)
        Me.Controls.Add(Me.tabControl)
        Me.Controls.Add(Me.OkCloseButton)
        Me.Name = App.StringTable.ReadString(79943)
        Me.ResumeLayout(False)
    End Sub

End Class
End Namespace
