' The add-in's messages and error reports are modal forms. The timer this returns ticks in their message loop and
' closes each one, so a test runs on past them as a user clicking OK would.
Friend Module ModalForms

    Friend Function StartClosingModalForms() As Timer
        Dim timer As New Timer With {.Interval = 200}
        AddHandler timer.Tick, Sub()
                                   For Each form As Form In New List(Of Form)(Application.OpenForms.Cast(Of Form))
                                       If form.Modal Then form.Close()
                                   Next
                               End Sub
        timer.Start()
        Return timer
    End Function

    ' Fills the Options dialog as AddInCommandBars.ShowOptionsForm does before it shows it; with no settings loaded, the
    ' fill's error reports are modal forms.
    Friend Sub FillOptionsDialog(ByVal dialog As PrintSettingsForm)
        dialog.LoadOptions()
        FormatCommand.Messages.ApplyTranslation(FormatCommand.SymbolKind.OptionsForm, dialog, True)
        dialog.PopulateControls(False)
    End Sub

    ' Loads the options into the dialog with its handlers held off, as the dialog's Load does (OnFormLoad).
    Friend Sub LoadOptionsAsTheDialogsLoadDoes(ByVal dialog As PrintSettingsForm)
        FormatCommand.SuppressOptionEvents = True
        dialog.LoadOptions()
        FormatCommand.SuppressOptionEvents = False
    End Sub

End Module
