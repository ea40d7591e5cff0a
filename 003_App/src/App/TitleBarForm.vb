' Lets the user press the left button on the form or its title picture to hand the press to the
' default window procedure, applies a translation when the form is shown, and sets the label text
' through a write-only property.
Namespace App
Friend Class TitleBarForm
    Private Sub TitleBarForm_Shown(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Shown
        FormatCommand.Messages.ApplyTranslation(FormatCommand.SymbolKind.AppHandle, Me, True)
    End Sub

    Private Sub OnFormTitleMouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles FormTitlePicture.MouseDown
        FormMouseDown(FormTitlePicture, e)
    End Sub

    Private Sub TitleBarForm_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles Me.MouseDown
        FormMouseDown(Me, e)
    End Sub

    ''' <summary>
    ''' Shared by both mouse-down handlers; presses with other buttons are ignored.
    ''' </summary>
    Private Sub FormMouseDown(ByVal control As Control, ByVal e As System.Windows.Forms.MouseEventArgs)
        If e.Button = Windows.Forms.MouseButtons.Left Then
            ' Capture is released first so the default window procedure, not this control, handles
            ' the mouse from here.
            control.Capture = False
            Dim msg As System.Windows.Forms.Message = System.Windows.Forms.Message.Create(Handle, &HA1, New IntPtr(2), IntPtr.Zero)
            Me.DefWndProc(msg)
        End If
    End Sub
    ' Sets the message shown to the user.
    Friend WriteOnly Property Message() As String
        Set(ByVal value As String)
            MessageLabel.Text = value
            FormatCommand.ProcessMessages()
        End Set
    End Property

    Private Sub FormTitlePicture_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles FormTitlePicture.Click

    End Sub
End Class
End Namespace
