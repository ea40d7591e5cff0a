' The About dialog fills its text from the translation table when it is shown, and then sets its
' height from the current language suffix. A left-button press on the form, either label or the
' title picture reaches one shared helper. That helper hands the form's window a fixed message
' through the default window procedure.
Namespace App
Partial Friend Class AboutBox

    Private Sub OkButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Close()
    End Sub

    Private Sub AboutBox_Shown(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.Shown

        Dim retVal As Boolean
        retVal = FormatCommand.Messages.ApplyTranslation(FormatCommand.SymbolKind.ChildFormName, Me, True)

        ' Set after ApplyTranslation, so this text is the last one written.
        ProductVersionLabel.Text = FormatCommand.StatusMessage

        ' With no wildcard characters, Like compares the whole string, so only the exact suffix
        ' gets the shorter height of 310. Any other suffix gets 350.
        If FormatCommand.CultureSettings.LanguageSuffix Like "vbProjectForm" Then
            Me.Height = 310
        Else
            Me.Height = 350
        End If

    End Sub

    Private Sub CopyRight1Label_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles CopyRight1Label.MouseDown
        Call MovingForm(CopyRight1Label, e)
    End Sub

    Private Sub MovingForm(ByVal c As Control, ByVal e As System.Windows.Forms.MouseEventArgs)
        If e.Button = System.Windows.Forms.MouseButtons.Left Then
            ' Capture is released first, so the clicked control stops holding mouse input before
            ' the message goes to the form's handle.
            c.Capture = False
            Dim msg As System.Windows.Forms.Message = _
            System.Windows.Forms.Message.Create(Me.Handle, &HA1, New System.IntPtr(2), System.IntPtr.Zero)
            ' Only the left button reaches this point, and the other buttons do nothing.
            Me.DefWndProc(msg)
        End If
    End Sub

    Private Sub AboutBox_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles Me.MouseDown
        Call MovingForm(Me, e)
    End Sub

    Private Sub NoticeLabel_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles NoticeLabel.MouseDown
        Call MovingForm(NoticeLabel, e)
    End Sub

    Private Sub OnFormTitleMouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles FormTitlePicture.MouseDown
        Call MovingForm(FormTitlePicture, e)
    End Sub

    Private Sub FormTitlePicture_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles FormTitlePicture.Click

    End Sub
End Class
End Namespace
