Namespace VScodePrint
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmLanguageSelector
  Inherits System.Windows.Forms.Form

  'Das Formular überschreibt den Löschvorgang, um die Komponentenliste zu bereinigen.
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

  'Wird vom Windows Form-Designer benötigt.
  Private components As System.ComponentModel.IContainer

  'Hinweis: Die folgende Prozedur ist für den Windows Form-Designer erforderlich.
  'Das Bearbeiten ist mit dem Windows Form-Designer möglich.  
  'Das Bearbeiten mit dem Code-Editor ist nicht möglich.
  <System.Diagnostics.DebuggerStepThrough()> _
  Private Sub InitializeComponent()
    Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmLanguageSelector))
    Me.RadioButtonEnglish = New System.Windows.Forms.RadioButton()
    Me.RadioButtonGerman = New System.Windows.Forms.RadioButton()
    Me.SuspendLayout()
    '
    'RadioButtonEnglish
    '
    resources.ApplyResources(Me.RadioButtonEnglish, "RadioButtonEnglish")
    Me.RadioButtonEnglish.Name = "RadioButtonEnglish"
    Me.RadioButtonEnglish.TabStop = True
    Me.RadioButtonEnglish.UseVisualStyleBackColor = True
    '
    'RadioButtonGerman
    '
    resources.ApplyResources(Me.RadioButtonGerman, "RadioButtonGerman")
    Me.RadioButtonGerman.Name = "RadioButtonGerman"
    Me.RadioButtonGerman.TabStop = True
    Me.RadioButtonGerman.UseVisualStyleBackColor = True
    '
    'frmLanguageSelector
    '
    resources.ApplyResources(Me, "$this")
    Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
    Me.Controls.Add(Me.RadioButtonGerman)
    Me.Controls.Add(Me.RadioButtonEnglish)
    Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedToolWindow
    Me.Name = "frmLanguageSelector"
    Me.TopMost = True
    Me.ResumeLayout(False)
    Me.PerformLayout()

  End Sub
  Private WithEvents RadioButtonEnglish As System.Windows.Forms.RadioButton
  Private WithEvents RadioButtonGerman As System.Windows.Forms.RadioButton
End Class
End Namespace
