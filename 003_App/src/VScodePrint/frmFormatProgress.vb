' Shows progress of a format run: the caller sets project, item and status texts through
' write-only properties, and Cancel sets FormatCommand.CancelRequested for that caller to check.
' Left-button presses on the form, or moves over the title picture box, drag the window as if its
' title bar were pressed.
Imports App

Namespace VScodePrint
Public Class frmFormatProgress

    Private Sub frmFormatProgress_MouseMove(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles Me.MouseMove
        MoveForm(Me.FormTitlePictureBox, e)
    End Sub

    Private Sub frmFormatProgress_Shown(sender As Object, e As EventArgs) Handles Me.Shown
        FormatCommand.Messages.ApplyTranslation(FormatCommand.SymbolKind.ParentForm, Me, True)
        ' Set after ApplyTranslation, so any text that call puts on this label is replaced.
        ProductVersionLabel.Text = FormatCommand.StatusMessage

    End Sub

    Private Sub frmFormatProgress_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles Me.MouseDown

        MoveForm(Me, e)

    End Sub

    Private Sub frmProgress_MouseMove(sender As Object, e As System.Windows.Forms.MouseEventArgs)

        MoveForm(Me.FormTitlePictureBox, e)

    End Sub

    Private Sub MoveForm(ByVal pControl As Control, ByVal e As System.Windows.Forms.MouseEventArgs)

        ' The following code makes the control draggable
        If e.Button = Windows.Forms.MouseButtons.Left Then
            ' Released first, or the control keeps the mouse and Windows cannot run its move loop.
            pControl.Capture = False
            Dim msg As Message
            ' WM_NCLBUTTONDOWN (&HA1) with HTCAPTION (2) makes the default procedure treat this as
            ' a title-bar press and drag the window.
            msg = Message.Create(Me.Handle, &HA1, New IntPtr(2), IntPtr.Zero)
            DefWndProc(msg)
        End If

    End Sub

    Private Sub cmdCancel_Click(sender As Object, e As EventArgs) Handles CancelButton.Click

        ' Only sets the flag; the form does not close itself.
        FormatCommand.CancelRequested = True

    End Sub

    Friend WriteOnly Property ProjectItemName As String
        Set(value As String)
            ' Text is set before ProcessMessages is called, as in each setter here.
            txtProjectItemName.Text = value
            FormatCommand.ProcessMessages()
        End Set
    End Property

    Friend WriteOnly Property ProjectName As String
        Set(value As String)
            txtProjectName.Text = value
            FormatCommand.ProcessMessages()
        End Set
    End Property

    Friend WriteOnly Property StatusText As String
        Set(value As String)
            StatusLabel.Text = value
            FormatCommand.ProcessMessages()
        End Set
    End Property

End Class
End Namespace
