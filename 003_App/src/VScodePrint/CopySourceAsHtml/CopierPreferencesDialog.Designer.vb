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
        Me.SuspendLayout()
        Me.ClientSize = New System.Drawing.Size(558, 408)
        Me.Name = App.StringTable.ReadString(79943)
        Me.ResumeLayout(False)
    End Sub

End Class
End Namespace
