' A progress dialog that a long-running caller updates through SetProgress and polls through
' Cancelled to learn whether to stop. A Cancel click stores Cancel in DialogResult, and the Shown
' handler resets it to None. SetProgress processes pending messages so that label and bar changes
' appear and a click can register. Mouse presses on the form, title picture and label let the
' window be dragged.
Namespace VScodePrint
Public Class frmGenerateProgress

    ''' <summary>
    ''' Becomes True once Cancel is clicked, because the click handler stores Cancel in
    ''' DialogResult.
    ''' </summary>
    Public ReadOnly Property Cancelled() As Boolean
        Get
            Return DialogResult = Windows.Forms.DialogResult.Cancel
        End Get
    End Property

    Private Sub btnCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnCancel.Click
        DialogResult = Windows.Forms.DialogResult.Cancel

        ' Disabling the button blocks repeat clicks until the next SetProgress call.
        btnCancel.Enabled = False
    End Sub

    Public Sub SetProgress(ByVal text As String, ByVal complete As Single)

        StatusLabel.Text = text

        ' complete is a fraction, so a value of 0.374 is scaled to 37.4 and truncated to 37.
        GenerateProgressBar.Value = CInt(Math.Truncate(complete * 100))

        ' This is re-enabled on each update unless a Cancel click is still pending.
        btnCancel.Enabled = Not Cancelled

        'make sure the screen updates or things get... complicated
        App.FormatCommand.ProcessMessages()

    End Sub

    Public Sub SetProgress(ByVal text As String)
        ' Shows only new text, with the bar set at half.
        SetProgress(text, 0.5F)
    End Sub

    Private Sub frmGenerateProgress_Shown(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Shown

        App.FormatCommand.Messages.ApplyTranslation(App.FormatCommand.SymbolKind.ClosableProgressForm, Me, True)

        ProductVersionLabel.Text = App.FormatCommand.StatusMessage
        ' Clears any Cancel left over from an earlier showing, so Cancelled starts as False.
        DialogResult = Windows.Forms.DialogResult.None


    End Sub

    Private Sub frmGenerateProgress_MouseDown(ByVal sender As Object, ByVal e As  _
            System.Windows.Forms.MouseEventArgs) Handles Me.MouseDown
        ''Allows form to be moved in Windows98 style
        DoMovement(Me, e)
    End Sub

    Private Sub FormTitlePicture_MouseDown(ByVal sender As Object, ByVal e As  _
            System.Windows.Forms.MouseEventArgs) Handles FormTitlePicture.MouseDown
        DoMovement(FormTitlePicture, e)
    End Sub

    Private Sub lblFormatting_MouseDown(ByVal sender As Object, ByVal e As  _
            System.Windows.Forms.MouseEventArgs) Handles lblFormatting.MouseDown
        DoMovement(lblFormatting, e)
    End Sub

    Private Sub DoMovement(ByVal ctl As Control, ByVal e As MouseEventArgs)
        ' Sending WM_NCLBUTTONDOWN with HTCAPTION makes Windows treat the press as a press on the
        ' title bar, which starts a window move.
        Const WM_NCLBUTTONDOWN As Integer = &HA1
        Const HTCAPTION As Integer = 2

        If e.Button = MouseButtons.Left Then
            ' Mouse capture is released first so that the system's move handling can take over the
            ' press.
            ctl.Capture = False
            Dim msg As Message = Message.Create(Handle, WM_NCLBUTTONDOWN, New IntPtr(HTCAPTION), IntPtr.Zero)
            DefWndProc(msg)
        End If
    End Sub

End Class
End Namespace
