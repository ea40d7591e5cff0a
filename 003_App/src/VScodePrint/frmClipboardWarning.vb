' Runs a modal warning dialog that closes with OK from Continue or Cancel from Abort, and either
' button stores a suppression option when the checkbox is ticked. Left-button presses on the form,
' title picture or notice text drag the window through MoveForm. When shown, it applies
' translations and picks its height by language.
Imports App
Namespace VScodePrint
Public Class frmClipboardWarning

	Private Sub frmClipboardWarning_MouseMove(ByVal eventSender As System.Object, ByVal eventArgs As System.Windows.Forms.MouseEventArgs) Handles Me.MouseMove
		MoveForm(picFormTitle, eventArgs)
	End Sub
	
	''' <summary>
	''' Releasing the control's mouse capture and handing the default window procedure a
	''' caption-area press lets Windows drag the form as if its title bar were grabbed.
	''' </summary>
	Private Sub MoveForm(ByVal objControl As System.Windows.Forms.Control, ByVal eventArgs As System.Windows.Forms.MouseEventArgs)
		If eventArgs.Button = System.Windows.Forms.MouseButtons.Left Then
			objControl.Capture = False
			Call Me.DefWndProc(Windows.Forms.Message.Create(Me.Handle, &HA1S, New System.IntPtr(2), System.IntPtr.Zero))
		End If
	End Sub
	
	Private Sub frmClipboardWarning_Shown(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles Me.Shown
		FormatCommand.Messages.ApplyTranslation(FormatCommand.SymbolKind.Dialog, Me, True)
		LblProductVersion.Text = FormatCommand.StatusMessage
		
		' Height is 310 when the language suffix matches the Like pattern read from the string
		' table, otherwise 360.
		If FormatCommand.CultureSettings.LanguageSuffix Like StringTable.ReadString(40780) Then
			Me.Height = 310
		Else
			Me.Height = 360
		End If
	End Sub
	
	Private Sub cmdAbort_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles CmdAbort.Click
		' The suppression option is saved whether the user aborts or continues; leaving the box
		' unchecked leaves the stored option unchanged.
		If ChkSupressWarning.Checked Then
			FormatCommand.Options.CollapseSettings.ClipboardWarning = True
		End If
		DialogResult = Windows.Forms.DialogResult.Cancel
	End Sub
	
	Private Sub cmdContinue_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles CmdContinue.Click
		If ChkSupressWarning.Checked Then
			FormatCommand.Options.CollapseSettings.ClipboardWarning = True
		End If
		DialogResult = Windows.Forms.DialogResult.OK
	End Sub
	
	Private Sub frmClipboardWarning_MouseDown(ByVal eventSender As System.Object, ByVal eventArgs As System.Windows.Forms.MouseEventArgs) Handles Me.MouseDown
		MoveForm(Me, eventArgs)
	End Sub
	
	Private Sub txtNotice_MouseDown(ByVal eventSender As System.Object, ByVal eventArgs As System.Windows.Forms.MouseEventArgs) Handles TxtNotice.MouseDown
		MoveForm(TxtNotice, eventArgs)
	End Sub
	
	Private Sub picFormTitle_MouseDown(ByVal eventSender As System.Object, ByVal eventArgs As System.Windows.Forms.MouseEventArgs) Handles picFormTitle.MouseDown
		MoveForm(picFormTitle, eventArgs)
	End Sub
End Class
End Namespace
