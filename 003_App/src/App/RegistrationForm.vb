' Registration dialog that checks a user name and registration code, stores an accepted pair in
' the shared options and saves the settings file. Apply first runs the two-argument
' _CheckKeyToUpgradeCode, which creates a LicenseValidator2 whose events fill this form's fields,
' and then screens the result. A result of 8896 is accepted directly. A result of Code8897 also
' needs a second code, checked by the Boolean overload against FormatCommand.ListenPorts.
' Acceptance only finishes when the host Dte.Version starts with one of four table strings.
Namespace App
	Partial Friend Class RegistrationForm
		Inherits System.Windows.Forms.Form
		
		Private Const FormName As String = "frmRegister"
		
		''' <summary>
		''' Declared WithEvents so the Handles clauses below receive its events only while this
		''' field holds an instance; _ValidateRegistration sets it to Nothing afterwards, which
		''' detaches them.
		''' </summary>
		Private WithEvents CheckRegistration As LicenseValidator2
		
		''' <summary>
		''' Filled by SetRegisteredName during validation and later split on "-" to read a version
		''' group.
		''' </summary>
		Private registeredName As String
		Private pendingUpgradeCode As Short
		Private pendingRegistrationCode As String
		Private registrationApplied As Boolean
		''' <summary>
		''' Filled by SetLicenseStatus during validation; reset to Code9999 before each check so a
		''' stale status is not returned.
		''' </summary>
		Private licenseStatus As ValidationConstants.ResultCode
		Friend Event VersionChanged As VersionChangedHandler
		Friend Event UserChanged As UserChangedHandler
		Friend Event KeyChanged As KeyChangedHandler
		
		''' <summary>
		''' Events from the validator arrive while CheckRegistration holds it, so any values they
		''' carry land in the fields before this method returns.
		''' </summary>
		Private Sub _ValidateRegistration(ByVal User As String, ByVal Key As String)
			CheckRegistration = New LicenseValidator2
			CheckRegistration.ValidateKey(User, Key)
			CheckRegistration = Nothing
		End Sub
		
		
		''' <summary>
		''' Handles Apply through the handler attached in RegistrationForm_Shown. An empty code
		''' shows a message and focuses the code box. The Shading values are stored in the options
		''' before the version check, so they change even when the form stays open.
		''' </summary>
		Private Sub cmdApply_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
			Dim iKey As ValidationConstants.ResultCode
			Dim Key As String
			Dim User As String = Trim(UserNameBox.Text)
            Dim lValue As String
            If Trim(RegistrationCodeBox.Text) = "" Then
                Call FormatCommand.ShowMessage(StringTable.ReadString(62002), StringTable.ReadString(62011), MsgBoxStyle.OkOnly)
                RegistrationCodeBox.Focus()
                Return
            Else
                Key = Trim(RegistrationCodeBox.Text)
                If Key <> "" Then
                    iKey = _CheckKeyToUpgradeCode(User, Key)
                    Select Case iKey
                        Case CType(8896, ValidationConstants.ResultCode)
                            With FormatCommand.Options
                                .Shading.Key = Key
                                .Shading.User = User
                            End With
                            ' Saving, showing the message and closing happen only for these four
                            ' host version prefixes; any other host only clears IsPrintSupported
                            ' and leaves the dialog open.
                            If FormatCommand.Dte.Version.StartsWith(StringTable.ReadString(2750)) Or FormatCommand.Dte.Version.StartsWith(StringTable.ReadString(2745)) Or FormatCommand.Dte.Version.StartsWith(StringTable.ReadString(2740)) Or FormatCommand.Dte.Version.StartsWith(StringTable.ReadString(2737)) Then
                                FormatCommand.IsPrintSupported = True
                                FormatCommand.Options.SaveSettingsFile(StringTable.ReadString(62078), "")
                                Call FormatCommand.ShowMessage(StringTable.ReadString(62119), StringTable.ReadString(62128), MsgBoxStyle.Information)
                                Me.Close()
                            Else
                                FormatCommand.IsPrintSupported = False
                            End If
                        ' The first Apply press on this path only reveals the upgrade box and
                        ' returns; the next press supplies its text.
                        Case ValidationConstants.ResultCode.Code8897
                            lValue = Trim(UpgradeRegistrationCodeBox.Text)
                            UpgradeRegistrationCodeBox.Visible = True
                            UpgradeCodeLabel.Visible = True
                            If lValue = "" Then
                                UpgradeRegistrationCodeBox.Focus()
                                Exit Sub
                            End If
                            ' Or does not short-circuit, so all six calls run; any True accepts
                            ' the upgrade code.
                            If _CheckKeyToUpgradeCode(User, lValue, ValidationConstants.ResultCode.Code8888) Or _CheckKeyToUpgradeCode(User, lValue, ValidationConstants.ResultCode.Code8889) Or _CheckKeyToUpgradeCode(User, lValue, ValidationConstants.ResultCode.Code8890) Or _CheckKeyToUpgradeCode(User, lValue, ValidationConstants.ResultCode.Code8891) Or _CheckKeyToUpgradeCode(User, lValue, ValidationConstants.ResultCode.Code8892) Or _CheckKeyToUpgradeCode(User, lValue, ValidationConstants.ResultCode.Code8893) Then
                                With FormatCommand.Options
                                    .Shading.UpgradeCode = lValue
                                    .Shading.Key = Key
                                    .Shading.User = User
                                End With
                                If FormatCommand.Dte.Version.StartsWith(StringTable.ReadString(2750)) Or FormatCommand.Dte.Version.StartsWith(StringTable.ReadString(2745)) Or FormatCommand.Dte.Version.StartsWith(StringTable.ReadString(2740)) Or FormatCommand.Dte.Version.StartsWith(StringTable.ReadString(2737)) Then
                                    FormatCommand.IsPrintSupported = True
                                    FormatCommand.Options.SaveSettingsFile(StringTable.ReadString(62175), "")
                                    Call FormatCommand.ShowMessage(StringTable.ReadString(62119), StringTable.ReadString(62128), MsgBoxStyle.Information)
                                    Me.Close()
                                Else
                                    FormatCommand.IsPrintSupported = False
                                End If
                            Else
                                Call FormatCommand.ShowMessage(StringTable.ReadString(62230), StringTable.ReadString(62239), MsgBoxStyle.Information)
                                UpgradeRegistrationCodeBox.Focus()
                                Exit Sub
                            End If
                        Case Else
                            Call FormatCommand.ShowMessage(StringTable.ReadString(62230), StringTable.ReadString(62239), MsgBoxStyle.Information)
                            UpgradeRegistrationCodeBox.Focus()
                    End Select
                End If
            End If
        End Sub
		
		
		''' <summary>
		''' Accepts Key when its first "-" part, after a table prefix is put in front, parses to a
		''' Long equal to one ListenPorts entry and parts 1 to 3 are non-empty. For "123-A-B-C" the
		''' prefix plus "123" must parse and match an entry. If the split or parse throws, the
		''' exception is swallowed and lHash stays 0. A Nothing key leaves keyparts Nothing, which
		''' fails the test. enumResult is set to Code8897 on a match and Code9999 otherwise.
		''' </summary>
		Private Function _CheckKeyToUpgradeCode(ByVal User As String, ByVal Key As String, ByRef enumResult As ValidationConstants.ResultCode) As Boolean
			Dim lHash As Long
			Dim c As Integer
            Dim validator As New LicenseValidator
            Dim keyparts As String() = Nothing
			Dim foundit As Boolean = False
			Try
                keyparts = Key.Split(CChar("-"))
                lHash = CLng(StringTable.ReadString(3772) & keyparts(0))
			Catch ex As Exception
				
			End Try
			
			For c = 0 To FormatCommand.ListenPorts.Length - 1
				If keyparts IsNot Nothing AndAlso keyparts.Length >= 4 AndAlso (lHash = FormatCommand.ListenPorts(c) And keyparts(1) <> "" And keyparts(2) <> "" And keyparts(3) <> "") Then
					foundit = True
					Exit For
				End If
			Next c
			
		
			If foundit Then
				enumResult = ValidationConstants.ResultCode.Code8897
			Else
				enumResult = ValidationConstants.ResultCode.Code9999
			End If
			
			_CheckKeyToUpgradeCode = foundit
			
		End Function
		
		
		''' <summary>
		''' Returns licenseStatus as set by the validator's events, or 0 when any screen rejects the
		''' user or name; the Apply handler treats 0 through its Case Else branch.
		''' </summary>
		<System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.NoInlining Or System.Runtime.CompilerServices.MethodImplOptions.NoOptimization)> _
		Private Function _CheckKeyToUpgradeCode(ByVal User As String, ByVal Key As String) As ValidationConstants.ResultCode
			licenseStatus = ValidationConstants.ResultCode.Code9999
			registeredName = ""
			_ValidateRegistration(User, Key)
			
			Dim bFoundIt As Boolean = False
			Dim bin() As Byte
			Dim userinfo() As String
			Dim param1 As String
			Dim c As Integer
			Dim ac As Integer
			Dim ar As Integer
			Dim useparts() As String
			Dim mpVer As String
			
			
			bin = FormatCommand.KeyBytes
			userinfo = FormatCommand.GetDefaultFilters()
			Dim UserParams As Char() = System.Convert.ToString(User).ToCharArray()
			
			
			' Each filter entry is AES-decrypted with the key bytes, password and salt and
			' compared with User character by character; comparison only happens when the lengths
			' are equal.
			For c = 0 To userinfo.Length() - 1
				param1 = AesDecryptor.DecryptString(userinfo(c), bin, FormatCommand.CipherPassword, FormatCommand.CipherSalt)
				Dim ParamParams As Char() = param1.ToCharArray()
				If ParamParams.Length = User.Length Then
					bFoundIt = True
					For ac = 0 To ParamParams.Length() - 1
						If UserParams(ac) <> ParamParams(ac) Then
							bFoundIt = False
							Exit For
						End If
					Next ac
				End If
				
			Next c
			
			' A user matching a decrypted filter entry yields 0, whatever status the validator
			' reported.
			If bFoundIt Then
				Return CType(0, ValidationConstants.ResultCode)
			End If
			
			If registeredName Is Nothing Then Return CType(0, ValidationConstants.ResultCode)
			
			' The registered name must have exactly five "-" parts, and its third part must be
			' four hex digits encoding the version.
			useparts = registeredName.Split(CChar("-"))
			If useparts.Length <> 5 Then Return CType(0, ValidationConstants.ResultCode)
			
			mpVer = useparts(2)
			If mpVer.Length <> 4 Then Return CType(0, ValidationConstants.ResultCode)
			
			' Each hex pair is divided by 8 and rounded by CInt; "2810" gives 0x28 = 40 / 8 = 5
			' for major and 0x10 = 16 / 8 = 2 for minor, which must equal the running assembly's
			' version.
			ar = CInt(System.Int32.Parse(mpVer.Substring(0, 2), System.Globalization.NumberStyles.HexNumber) / 8)
			ac = CInt(System.Int32.Parse(mpVer.Substring(2), System.Globalization.NumberStyles.HexNumber) / 8)
			
			If ar <> My.Application.Info.Version.Major Then Return CType(0, ValidationConstants.ResultCode)
			If ac <> My.Application.Info.Version.Minor Then Return CType(0, ValidationConstants.ResultCode)
			
            Return licenseStatus

		End Function
		
		
		Private Sub cmdCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
			Me.Close()
		End Sub
		
		''' <summary>
		''' These four handlers only copy the validator's ByRef event arguments into fields read by
		''' _CheckKeyToUpgradeCode.
		''' </summary>
		Private Sub SetRegisteredName(ByRef Key As String) Handles CheckRegistration.KeyChanged
			registeredName = Key
		End Sub
		
		Private Sub OnCheckProgress(ByRef Version As Short) Handles CheckRegistration.VersionChanged
			pendingUpgradeCode = Version
		End Sub
		
		Private Sub SetPendingRegistrationCode(ByRef User As String) Handles CheckRegistration.UserChanged
			pendingRegistrationCode = User
		End Sub
		
		Private Sub SetLicenseStatus(ByRef Status As ValidationConstants.ResultCode) Handles CheckRegistration.ProductCodeChanged
			licenseStatus = Status
		End Sub
		
		''' <summary>
		''' Translates the form's text, shows the status message and wires the buttons at show time.
		''' The upgrade box and label start hidden until a key returns Code8897.
		''' </summary>
		Private Sub RegistrationForm_Shown(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Shown
			Call FormatCommand.Messages.ApplyTranslation(FormatCommand.SymbolKind.Register, Me, True)
			ProductVersionLabel.Text = FormatCommand.StatusMessage
			
			AddHandler ApplyButton.Click, AddressOf cmdApply_Click
            AddHandler CancelButton.Click, AddressOf cmdCancel_Click
            UpgradeRegistrationCodeBox.Visible = False
			UpgradeCodeLabel.Visible = False
			
		End Sub
		
		''' <summary>
		''' Releasing capture and sending WM_NCLBUTTONDOWN with the caption hit-test value 2 to the
		''' default window procedure lets a left-button drag on the title picture move the
		''' borderless form.
		''' </summary>
		Private Sub picFormtitle_MouseDown(ByVal ctrl As System.Windows.Forms.Control, ByVal e As System.Windows.Forms.MouseEventArgs) Handles FormTitlePicture.MouseDown
			
            If e.Button = System.Windows.Forms.MouseButtons.Left Then
                ctrl.Capture = False
                Dim msg As Message = Message.Create(Me.Handle, &HA1, New System.IntPtr(2), System.IntPtr.Zero)
                Me.DefWndProc(msg)
            End If
		End Sub
		
		Private Sub ApplyButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ApplyButton.Click
			
		End Sub
		
		''' <summary>
		''' Signatures for this form's own events; ByRef arguments let a handler change the value
		''' seen by the raiser.
		''' </summary>
		Friend Delegate Sub VersionChangedHandler(ByRef Version As Short)
		Friend Delegate Sub KeyChangedHandler(ByRef Key As String)
		Friend Delegate Sub UserChangedHandler(ByRef User As String)
	End Class
End Namespace
