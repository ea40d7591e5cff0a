' Turns the language radio buttons into a LocaleChanged event carrying a two-letter locale code,
' so listeners react without reading the form's controls.
Namespace VScodePrint
Public Class frmLanguageSelector
  Public Event LocaleChanged(Name As String)


  Private Sub RadioButtonEnglish_CheckedChanged(sender As System.Object, e As System.EventArgs) Handles RadioButtonEnglish.CheckedChanged
    ' CheckedChanged fires for the button being cleared too, so this check makes only the newly
    ' selected button raise the event, once per switch.
    If RadioButtonEnglish.Checked Then
      RaiseEvent LocaleChanged("en")
    End If
  End Sub

  Private Sub RadioButtonGerman_CheckedChanged(sender As System.Object, e As System.EventArgs) Handles RadioButtonGerman.CheckedChanged
    If RadioButtonGerman.Checked Then
      RaiseEvent LocaleChanged("de")
    End If
  End Sub

End Class
End Namespace
