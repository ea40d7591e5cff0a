' The forms that the jobs show, made as their jobs make them: the layout read from each form's
' resources puts every control inside its parent, clear of its siblings.
Public Class FormsTests

    <Fact>
    Public Sub EachFormAJobShowsHasItsControlsInsideTheirParentsWithoutOverlaps()
        Dim selection As New frmCustomSelection()
        Dim forms As Form() = {New AboutForm, New BuyNowDialog, New HelpForm(), New TitleBarForm(), New PrintSettingsForm(),
            New RegistrationForm, selection, New PreviewForm, New AboutBox, New SolutionLoaderProgressForm,
            New RestoreOptionsForm, New SendMailForm, New frmFormatProgress, New frmGenerateProgress}
        For Each f In forms
            Using f
                ' The custom-selection form centres its loading notice over the tree itself.
                Assert.Empty(Faults(f, selection.WaitPanel))
            End Using
        Next
    End Sub

    ' The Options dialog made as its job makes it (AddInCommandBars.ShowOptionsForm): with no settings loaded (README:
    ' hidden texts) its fill stops partway, and the dialog still answers its controls, here the alternate-lines check.
    <Fact>
    Public Sub OptionsDialogTakesEditsAfterItsFillStopsPartway()
        FormatCommand.Options = New DocumentPropertySync()
        FormatCommand.Messages = New VScodePrint.clsMessages()
        ' The add-in's error reports are modal forms; the timer ticks in their message loop and closes each one.
        Using timer As Timer = StartClosingModalForms(), dialog As New PrintSettingsForm()
            dialog.LoadOptions()
            FormatCommand.Messages.ApplyTranslation(FormatCommand.SymbolKind.OptionsForm, dialog, True)
            dialog.PopulateControls(False)
            dialog.EnableCheckBox.Checked = Not FormatCommand.Options.AlternateLines.IsEnabled
            Assert.Equal(dialog.EnableCheckBox.Checked, FormatCommand.Options.AlternateLines.IsEnabled)
        End Using
    End Sub

    ' The controls lying outside their parent or over a sibling, through the nested containers.
    Private Shared Function Faults(ByVal parent As Control, ByVal overlay As Control) As List(Of String)
        Dim found As New List(Of String)
        parent.PerformLayout()   ' as showing the form does
        If TypeOf parent Is TabControl Then Dim handle = parent.Handle ' its pages take their size then
        Dim kids As New List(Of Control)
        For Each c As Control In parent.Controls
            If c IsNot overlay Then kids.Add(c)
        Next
        For i = 0 To kids.Count - 1
            If Not parent.ClientRectangle.Contains(kids(i).Bounds) Then found.Add(parent.Name & ">" & kids(i).Name)
            For j = i + 1 To kids.Count - 1
                If Not TypeOf parent Is TabControl AndAlso kids(i).Bounds.IntersectsWith(kids(j).Bounds) Then
                    found.Add(parent.Name & ">" & kids(i).Name & "/" & kids(j).Name)
                End If
            Next
            If TypeOf kids(i) Is Panel OrElse TypeOf kids(i) Is GroupBox OrElse TypeOf kids(i) Is TabControl OrElse
                TypeOf kids(i) Is SplitContainer Then found.AddRange(Faults(kids(i), overlay))
        Next
        Return found
    End Function

End Class
