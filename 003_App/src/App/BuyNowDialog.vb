' Dialog form that applies translated text when shown and then puts the status message into the
' version label. The notice, title image and form body can drag the window with the left mouse
' button by passing a caption click to the default window procedure. The website link and the
' buying-options button each hand a target to the shell through ShellExecute, with the verb and
' another argument read from the string table.
Namespace App
Partial Friend Class BuyNowDialog

    Private Const FormName As String = "frmBuyNow"
    Dim licenseStatus As ValidationConstants.ResultCode

    Private Sub frmBuyNow_Shown(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles MyBase.Shown
        Call FormatCommand.Messages.ApplyTranslation(FormatCommand.SymbolKind.ProductType, Me, True)
        ' Set after ApplyTranslation, so this text is the last one written.
        ProductVersionLabel.Text = FormatCommand.StatusMessage
    End Sub

    Private Sub lblNotice_MouseDown(ByVal eventSender As Object, ByVal eventArgs As System.Windows.Forms.MouseEventArgs) Handles Notice.MouseDown
        Call DragForm(Notice, eventArgs)
    End Sub

    Private Sub picFormTitle_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles FormTitle.MouseDown
        DragForm(FormTitle, e)
    End Sub

    ''' <summary>
    ''' Unlike the other drag handlers, this one fires on mouse move, so moving over the form body
    ''' with the left button held also starts a drag.
    ''' </summary>
    Private Sub frmBuyNow_MouseMove(ByVal eventSender As Object, ByVal eventArgs As System.Windows.Forms.MouseEventArgs) Handles MyBase.MouseMove
        Call DragForm(Me, eventArgs)
    End Sub

    ''' <summary>
    ''' Sends WM_NCLBUTTONDOWN (&amp;HA1) with hit-test HTCAPTION (2) to the form's default
    ''' procedure, so Windows moves the window as if its title bar were pressed.
    ''' </summary>
    Private Sub DragForm(ByVal pressedControl As System.Windows.Forms.Control, ByVal eventArgs As System.Windows.Forms.MouseEventArgs)
        If eventArgs.Button = System.Windows.Forms.MouseButtons.Left Then
            ' Release capture first; otherwise the pressed control keeps the mouse messages and
            ' the native drag does not take over.
            pressedControl.Capture = False
            Dim msg As System.Windows.Forms.Message = System.Windows.Forms.Message.Create(Me.Handle, &HA1, New System.IntPtr(2), System.IntPtr.Zero)
            DefWndProc(msg)
        End If
    End Sub

    Private Sub OnWebsiteLinkClicked(ByVal eventSender As System.Object, ByVal eventArgs As System.Windows.Forms.LinkLabelLinkClickedEventArgs) Handles Website.LinkClicked
        Dim result As Long
        ' Opens the link label's own text, so changing Website.Text changes the target; 1 is the
        ' normal show-window mode.
        result = FormatCommand.ShellExecute(Me.Handle.ToInt32, StringTable.ReadString(39816), Website.Text, Nothing, StringTable.ReadString(39825), 1)
    End Sub

    Private Sub picFormTitle_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles FormTitle.Click

    End Sub

    Private Sub cmdBuyingOptions_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles BuyingOptions.Click
        Dim result As Long
        result = FormatCommand.ShellExecute(Me.Handle.ToInt32, StringTable.ReadString(39816), StringTable.ReadString(40505), Nothing, StringTable.ReadString(39825), 1)
    End Sub

End Class
End Namespace
