' Hosts a print preview control in a form, restoring the saved window bounds on load and the saved
' zoom when shown, and writing both back to the preview options on close. Closing is refused while
' the preview pane is busy or while FormatCommand is not busy. The control's PreviewReady event is
' passed on through the form's own event.
Option Strict On

Namespace App
Partial Class PreviewForm

    Private Const FormName As String = "frmPreview"

    Private cancelRequested As Boolean

    Public Delegate Sub SimpleHandler()
    Public Delegate Sub PreviewReadyHandler()

    Public Event PreviewReady As PreviewReadyHandler

    Private Sub PreviewForm_Disposed(ByVal sender As Object, ByVal e As EventArgs) Handles Me.Disposed

        ' Clears the document's items before disposing the control, then drops the reference so a
        ' later dispose finds nothing.
        If Not PreviewControl Is Nothing Then
            If Not PreviewControl.S1MultiDocument Is Nothing Then
                PreviewControl.S1MultiDocument.Items.Clear()
            End If
            PreviewControl.Dispose()
            PreviewControl = Nothing
        End If
    End Sub

    Private Sub PreviewForm_Load(ByVal sender As Object, ByVal e As EventArgs) Handles Me.Load

        Dim context As String = ""

        Try
            FormatCommand.Logger.BeginAction(StringTable.ReadString(27951), StringTable.ReadString(61082), "")

            Me.Text = FormatCommand.StatusPrefix

            FormatCommand.IsInitialized = False

            cancelRequested = False

            ' Appending the separator before splitting means an empty setting gives only two
            ' elements and is skipped. Four saved values such as "10,20,300,400" give five
            ' elements, so the bounds are applied.
            Dim bounds() As String = Split(FormatCommand.Options.Preview.WindowBounds & StringTable.ReadString(29824), StringTable.ReadString(29824))
            If bounds.Length > 3 Then
                With Me
                    ' A non-numeric entry makes Parse throw, and the handler below logs it,
                    ' leaving the default bounds in place.
                    .Left = Integer.Parse(bounds(0))
                    .Top = Integer.Parse(bounds(1))
                    .Height = Integer.Parse(bounds(2))
                    .Width = Integer.Parse(bounds(3))
                    If .Left < 0 Then .Left = 0
                    If .Top < 0 Then .Top = 0
                    ' Values under 200 fall back to a fixed size, so a saved height of 150 becomes
                    ' 400.
                    If .Height < 200 Then .Height = 400
                    If .Width < 200 Then .Width = 500
                End With
            End If

        Catch ex As Exception
            FormatCommand.LogError(ex, context)
        End Try
    End Sub

    Private Sub PreviewForm_FormClosing(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles Me.FormClosing

        If PreviewControl.PreviewPane.Busy Then e.Cancel = True : Exit Sub

        If FormatCommand.IsBusy Then
            'save window position and zoom
            With FormatCommand.Options.Preview
                ' Saved in the order Left, Top, Height, Width, which is the order that
                ' PreviewForm_Load reads.
                .WindowBounds = CStr(Me.Left) & StringTable.ReadString(29824) & CStr(Me.Top) & StringTable.ReadString(29824) & CStr(Me.Height) & StringTable.ReadString(29824) & CStr(Me.Width)

                .ZoomMode = PreviewControl.ZoomMode
                .Scale = PreviewControl.ZoomFactor

                ' Close print preview to make sure all data is off the
                'control so that each report is processed by itself.
                PreviewControl.Document = Nothing

                FormatCommand.Options.SaveSettingsFile(StringTable.ReadString(61113), "")
            End With
        Else
            Beep()
            e.Cancel = True
        End If
    End Sub

    Private Sub PreviewControl_LongOperation(ByVal sender As Object, ByVal e As C1.C1Preview.LongOperationEventArgs)
        ' Lets the control abort a long operation once cancelRequested is set.
        If cancelRequested Then e.Cancel = True
        FormatCommand.ProcessMessages()
    End Sub

    Private Sub PreviewForm_Shown(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Shown
        Try
            PreviewControl.AvailablePreviewActions = CType(1920466722, C1.Win.C1Preview.C1PreviewActionFlags)
            PreviewControl.ZoomMode = FormatCommand.Options.Preview.ZoomMode
            ' The saved scale is applied only in Custom zoom mode.
            If PreviewControl.ZoomMode = C1.Win.C1Preview.ZoomModeEnum.Custom Then
                PreviewControl.ZoomFactor = FormatCommand.Options.Preview.Scale
            End If
        Catch
        End Try
    End Sub

    ''' <summary>
    ''' Relays the control's event to the form's subscribers.
    ''' </summary>
    Private Sub PreviewControl_PreviewReady() Handles PreviewControl.PreviewReady
        RaiseEvent PreviewReady()
    End Sub

End Class

End Namespace
