' Form that reports progress of a long operation through three progress bars, each paired with a
' text box, plus a status label and a timestamped message list. Callers choose the bar with a
' FormatCommand.BorderSide value: StartProgress sets its range and shows it, UpdateProgress moves
' it, and HideProgressBars or ShowProgressBars reset it to a one-step range. Most setters and
' methods call FormatCommand.ProcessMessages so the form repaints while work continues on the same
' thread. Mouse-down handlers let the window be dragged by its body, and the cancel button raises
' Completed(True).
Imports VB = Microsoft.VisualBasic

Namespace App
	Partial Class ProgressForm

#Region "    events    "
		Friend Delegate Sub CompletedHandler(ByVal ShowOutput As Boolean)

		''' <summary>
		''' Raised only by the cancel button, always with ShowOutput set to True.
		''' </summary>
		Friend Event Completed As CompletedHandler
#End Region
#Region "    Properties   "

		Friend WriteOnly Property CurrentStatus() As String
			Set(ByVal value As String)
				StatusMessage = value
				' Unlike StatusMessage, this setter also pumps pending messages so the new text is
				' painted at once.
				FormatCommand.ProcessMessages()
			End Set
		End Property

		Friend WriteOnly Property DefaultProjectText() As String
			Set(ByVal value As String)
				' Fills the box only while it is empty, so a name already set by StartProgress or
				' SetItemText is kept.
				If ProjectTextBox.Text = "" Then ProjectTextBox.Text = value
			End Set
		End Property

		Friend WriteOnly Property StatusMessage() As String
			Set(ByVal value As String)
				StatusLabel.Text = value
			End Set
		End Property

		Friend WriteOnly Property ProjectItemText() As String
			Set(ByVal value As String)
				ProjectItemTextBox.Text = value
			End Set
		End Property

		Friend WriteOnly Property MemberText() As String
			Set(ByVal value As String)
				MemberTextBox.Text = value
			End Set
		End Property
#End Region
#Region "    Methods   "
#Region "    InternalMethods   "

		Private Sub InitiateFormMove(ByVal ctrl As Control, ByVal e As MouseEventArgs)
			If e.Button = MouseButtons.Left Then
				' Mouse capture is released first so the caption-drag loop started by DefWndProc
				' receives the mouse instead of the clicked control.
				ctrl.Capture = False
				' WM_NCLBUTTONDOWN on the caption area
				Dim msg As Message = Message.Create(Me.Handle, 161, New IntPtr(2), IntPtr.Zero)
				Me.DefWndProc(msg)
			End If
		End Sub ' InitiateFormMove

#End Region
#Region "    PublicMethods   "
#Region "    updateProgressInfo   "
		''' <summary>
		''' write the output from something to the listbox 
		''' </summary>
		''' <param name="command"></param>
		Friend Sub AddProgressMessage(ByVal command As String)
			Dim output As String = String.Format("{0} - {1}", VB.Now.ToShortTimeString, command)

			With ProgressListBox
				.Items.Add(output)
				' Selecting the newest line scrolls it into view, and clearing the selection right
				' after leaves no row highlighted.
				.SelectedIndex = .Items.Count - 1

				.SelectedIndex = -1
			End With

			' The log line carries the full date and time, while the list shows only the short
			' time.
			FormatCommand.Logger.WriteToFile(String.Format("{0} - {1}", VB.Now.ToString, command))

			FormatCommand.ProcessMessages()
		End Sub ' AddProgressMessage

		Friend Sub StartProgress(ByVal ControlType As FormatCommand.BorderSide, ByVal ItemCount As Integer, ByVal Item As String)
			Dim bar As ProgressBar = Nothing
			Dim barMaximum = 1
			Dim itemTextBox As TextBox = Nothing

			Try
				Select Case ControlType
					' The BorderSide values map to bars one level up: projectItem drives the
					' project bar, Member the project-item bar and references the member bar.
					Case FormatCommand.BorderSide.projectItem
						bar = ProjectProgressBar
						itemTextBox = ProjectTextBox
					Case FormatCommand.BorderSide.Member
						bar = ProjectItemProgressBar
						itemTextBox = ProjectItemTextBox
					Case FormatCommand.BorderSide.references
						bar = MemberProgressBar
						itemTextBox = MemberTextBox
				End Select

				barMaximum = ItemCount

				' A count of 0 or 1 becomes 2, so the range is never empty; for example, ItemCount
				' 0 gives 1..2 with Value 1, while ItemCount 10 gives 1..10.
				If barMaximum <= 1 Then
					barMaximum = 2
				End If

				' Any other BorderSide leaves bar empty, so only the message pump below runs.
				If Not bar Is Nothing Then
					With bar
						.Minimum = 1
						.Maximum = barMaximum
						.Visible = True
						.Value = 1
						.Step = 1
					End With

					If Not Item = "" Then
						itemTextBox.Text = Item
					End If
				End If

				FormatCommand.ProcessMessages()


			Catch ex As Exception

			End Try
		End Sub ' StartProgress

		Friend Sub UpdateProgress(ByVal ControlType As FormatCommand.BorderSide, ByVal newItemCount As Integer, ByVal Item As String)
			Dim bar As ProgressBar = Nothing
			Dim itemTextBox As TextBox = Nothing

			Try
				Select Case ControlType
					Case FormatCommand.BorderSide.projectItem
						bar = ProjectProgressBar 'progressbar control object
						itemTextBox = ProjectTextBox
					Case FormatCommand.BorderSide.Member
						bar = ProjectItemProgressBar 'progressbar control object
						itemTextBox = ProjectItemTextBox
					Case FormatCommand.BorderSide.references
						bar = MemberProgressBar 'progressbar control object
						itemTextBox = MemberTextBox
					Case FormatCommand.BorderSide.ReplaceStatus
						If Not Item = "" Then
							StatusMessage = Item
						End If
				End Select

				' Zero is raised to 1 because every bar's Minimum is 1, and a Value below Minimum
				' would throw.
				If newItemCount = 0 Then
					newItemCount = 1
				End If

				If Not bar Is Nothing Then
					' Value is set only below Maximum; with Maximum 10, a count of 10 leaves the
					' bar at its previous value. Negative counts throw and are swallowed by the
					' Catch.
					If newItemCount < bar.Maximum Then
						bar.Value = newItemCount
					End If
				End If

				Me.BringToFront()

			Catch ex As Exception

			End Try
		End Sub ' UpdateProgress

		Friend Sub HideProgressBars(ByVal ControlType As FormatCommand.BorderSide)

			Try
				Select Case ControlType
					' The project bar is deliberately left as it is for this case.
					Case FormatCommand.BorderSide.projectItem

					Case FormatCommand.BorderSide.Member

						With ProjectItemProgressBar
							' Setting Maximum to 1 with Value 1 keeps the bar valid while hidden,
							' and StartProgress widens it again later.
							.Minimum = 1
							.Maximum = 1
							.Visible = False
							.Value = 1
							.Step = 1
						End With

					Case FormatCommand.BorderSide.references

						With MemberProgressBar
							.Minimum = 1
							.Maximum = 1
							.Visible = False
							.Value = 1
							.Step = 1
						End With
				End Select


			Catch ex As Exception
			End Try
		End Sub ' HideProgressBars 

		Friend Sub ShowProgressBars(ByVal ControlType As FormatCommand.BorderSide)

			Try
				Select Case ControlType
					' Each shown bar starts with a one-step range (1..1) until StartProgress gives
					' it a real maximum.
					Case FormatCommand.BorderSide.projectItem
						With ProjectProgressBar
							.Minimum = 1
							.Maximum = 1
							.Visible = True
							.Value = 1
							.Step = 1
						End With
					Case FormatCommand.BorderSide.Member
						With ProjectItemProgressBar
							.Minimum = 1
							.Maximum = 1
							.Visible = True
							.Value = 1
							.Step = 1
						End With
					Case FormatCommand.BorderSide.references
						With MemberProgressBar
							.Minimum = 1
							.Maximum = 1
							.Visible = True
							.Value = 1
							.Step = 1
						End With
				End Select

			Catch ex As Exception
			End Try
		End Sub ' ShowProgressBars 

		Friend Sub SetItemText(ByVal ControlType As FormatCommand.BorderSide, ByVal Item As String)

			Try

				' An empty Item leaves the text unchanged. A Nothing Item throws on Equals, and
				' the Catch swallows it.
				If Not Item.Equals("") Then
					Select Case ControlType
						Case FormatCommand.BorderSide.projectItem
							ProjectTextBox.Text = Item
						Case FormatCommand.BorderSide.Member
							ProjectItemTextBox.Text = Item
						Case FormatCommand.BorderSide.references
							MemberTextBox.Text = Item
					End Select
				End If

			Catch ex As Exception
			End Try
		End Sub ' SetItemText 
#End Region
#End Region
#End Region

#Region "    Form Event Handlers   "

		Private Sub ProgressForm_Shown(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Shown
			FormatCommand.Messages.ApplyTranslation(FormatCommand.SymbolKind.Form, Me, True)
			' Runs once the form is on screen, after the translated captions have been applied.
			ProductVersionLabel.Text = FormatCommand.StatusMessage
		End Sub

		Private Sub ProgressForm_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles Me.MouseDown
			InitiateFormMove(Me, e)
		End Sub

		Private Sub lblAdvice_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles lblAdvice.MouseDown
			InitiateFormMove(lblAdvice, e)
		End Sub

		Private Sub picFormTitle_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs)
			InitiateFormMove(TitlePictureBox, e)
		End Sub

		''' <summary>
		''' Signals that the progress window is done and the output should be shown
		''' </summary>
		''' <param name="sender"></param>
		''' <param name="e"></param>
		Private Sub CancelButton_Click(sender As Object, e As System.EventArgs) Handles CancelButton.Click
			RaiseEvent Completed(True)
		End Sub ' CancelButton_Click 

#End Region

	End Class
End Namespace
