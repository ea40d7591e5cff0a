' Hosts the progress window shown while a solution loads. Mouse-down on the title picture, the
' warning label or the form body all go through one drag helper. Status updates are shown in the
' status strip, written to the shared logger and followed by a message-processing call. The cancel
' button only raises a shared flag, and translated texts are applied when the form is first shown.
Namespace App
Partial Class SolutionLoaderProgressForm

    Friend Enum ProgressMode
        Idle
        Active
    End Enum

    ''' <summary>
    ''' Passed to the logger as the form's identifier.
    ''' </summary>
    Private Const FormName As String = "frmSolutionLoaderProgress"

#Region " Moving the Custom Configuration "
    Private Sub BeginFormDrag(ByVal sourceControl As System.Windows.Forms.Control, ByVal e As System.Windows.Forms.MouseEventArgs)
        If e.Button = System.Windows.Forms.MouseButtons.Left Then
            ' Capture is released before the default window procedure gets the message built
            ' below, so the control no longer holds the mouse.
            sourceControl.Capture = False
            Call DefWndProc(System.Windows.Forms.Message.Create(Me.Handle, 161, New System.IntPtr(2), System.IntPtr.Zero))
        End If
    End Sub
    Private Sub OnFormTitleMouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles PicFormTitle.MouseDown
        Call BeginFormDrag(Me.PicFormTitle, e)
    End Sub
    Private Sub LblWarning_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles LblWarning.MouseDown
        Call BeginFormDrag(Me.LblWarning, e)
    End Sub
    Private Sub Form_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles Me.MouseDown
        Call BeginFormDrag(Me, e)
    End Sub
#End Region

#Region " Status Changing "
    Friend Sub SetStatusText(ByVal statusText As String)
        ' Stays empty, so errors are logged with no extra context.
        Dim errorInfo As String = ""
        Try
            FormatCommand.Logger.BeginAction(FormName, StringTable.ReadString(63003), "")
            Me.TssMain.Text = statusText
            Call FormatCommand.Logger.AppendLog(statusText)
            Call FormatCommand.ProcessMessages()
        Catch ex As System.Exception
            ' Errors are logged and not rethrown, so a failed status update never reaches the
            ' caller.
            Call FormatCommand.LogError(ex, errorInfo)
        End Try
    End Sub
    Friend Sub SetWarningText(ByVal warningText As String)
        Me.LblWarning.Text = warningText
    End Sub
#End Region

#Region " Aborting the Load "
    ' Aborting the Load
    Private Sub BtnCancel_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnCancel.Click
        ' The load is not stopped here; code that reads this flag must check it.
        FormatCommand.CancelRequested = True
    End Sub
#End Region

#Region " On Show Event Handling"
    Private Sub Form_Shown(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Shown
        FormatCommand.Messages.ApplyTranslation( _
                FormatCommand.SymbolKind.SolutionLoaderProgress, Me, True)
    End Sub
    Private Sub PicFormTitle_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles PicFormTitle.Click
    End Sub
#End Region

End Class
End Namespace
