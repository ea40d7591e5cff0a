' Shows product version and license details when the form appears, and decides from the stored
' registration data whether FormatCommand.IsPrintSupported is set. OnShown translates the form,
' calls CheckRegistration, then fills the labels with either the stored name and codes or an
' unregistered message, depending on that flag. CheckRegistration sends the key to
' DecodeSerialNumber and, for one result code, the upgrade code to DecodeUpgradeCode.
' DecodeSerialNumber depends on a LicenseValidator2 whose KeyChanged and ProductCodeChanged events
' write registeredName and licenseStatus while ValidateKey runs. A left mouse press on the form or
' on several of its controls drags the window.
Namespace App
Friend Class AboutForm
	Inherits System.Windows.Forms.Form
#Region "Variable Declarations"
    'Code specific to this form only, not in any clases
    Dim licenseStatus As ValidationConstants.ResultCode
    ''' <summary>
    ''' Written only by SetRegisteredName when the validator raises KeyChanged.
    ''' </summary>
    Dim registeredName As String
    Dim pendingRegistrationCode As String
    Dim pendingUpgradeCode As String
    Private Const FormName As String = "frmAbout"
    ' Prefix that makes CLng read the serial number's first part as hexadecimal.
    Private Const g_cstrPreFix As String = "&H"
    ''' <summary>
    ''' Declared WithEvents so the Handles clauses below attach to whichever instance is assigned
    ''' here.
    ''' </summary>
    Private WithEvents Registration As LicenseValidator2
#End Region

    Private Sub OnOkClick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles OkButton.Click
        Me.Close()
    End Sub

    Private Sub OnWebsiteLinkClicked(ByVal sender As Object, ByVal e As System.Windows.Forms.LinkLabelLinkClickedEventArgs) Handles WebsiteLink.LinkClicked
        Dim l As Long
        ' Opens the link text with the shell's default handler; the return value is not used.
        l = FormatCommand.ShellExecute(Me.Handle.ToInt32, "open", WebsiteLink.Text, vbNullString, vbNullString, vbNormalFocus)
    End Sub

    Private Sub UpdateRegistrationDetails(ByVal user As String, ByVal serial As String)
        ' Assigning a fresh instance to the WithEvents field hooks the handlers, so events raised
        ' during ValidateKey reach licenseStatus and registeredName; setting it to Nothing
        ' afterwards unhooks them.
        Registration = New LicenseValidator2
        Registration.ValidateKey(user, serial)
        Registration = Nothing
    End Sub

    Private Sub CheckRegistration()
        Dim sName As String = ""
        Dim sCode As String = ""
        ' Cleared first so every path that does not set it explicitly (empty key, Code9999, failed
        ' upgrade code) leaves it False.
        FormatCommand.IsPrintSupported = False
        sName = Trim(FormatCommand.Options.Shading.User)
        sCode = Trim(FormatCommand.Options.Shading.Key)
        Dim sUpgradeCode As String = Trim(FormatCommand.Options.Shading.UpgradeCode)

        Dim g As ValidationConstants.ResultCode
        ' With an empty key no decoding runs and the flag stays False.
        If sCode <> "" Then
            g = DecodeSerialNumber(sName, sCode)
            Select Case g
                Case ValidationConstants.ResultCode.Code8896
                    ' Enabled only when the host version string starts with one of these prefixes;
                    ' for example "11.0" gives True and "12.0" gives False.
                    If FormatCommand.Dte.Version.StartsWith("13.") Or FormatCommand.Dte.Version.StartsWith("11.") Or FormatCommand.Dte.Version.StartsWith("10.") Or FormatCommand.Dte.Version.StartsWith("9.") Or FormatCommand.Dte.Version.StartsWith("8.") Then
                        FormatCommand.IsPrintSupported = True
                    Else
                        FormatCommand.IsPrintSupported = False
                    End If
                Case ValidationConstants.ResultCode.Code8897
                    If sUpgradeCode = "" Then
                    Else
                        ' g is passed ByRef, so DecodeUpgradeCode overwrites it with Code8897 or
                        ' Code9999.
                        If DecodeUpgradeCode(sName, Trim(sUpgradeCode), g) Then
                            FormatCommand.IsPrintSupported = True
                        End If
                    End If
                Case ValidationConstants.ResultCode.Code9999
                    'Not registered
            End Select
        End If
    End Sub

#Region "Start of Decoder"
    ''' <summary>
    ''' Clears both fields, runs the validator to refill them, then compares the name with each
    ''' decrypted filter string and checks the version encoded in the serial number. It returns
    ''' licenseStatus only if the name check fails and the serial's version matches the running
    ''' application.
    ''' </summary>
    Private Function DecodeSerialNumber(ByVal sName As String, ByVal sSN As String) As ValidationConstants.ResultCode
        'xxyy in the third part of the serial number defines the major and minor versions, hex divided by 8
        licenseStatus = 0
        registeredName = ""
        UpdateRegistrationDetails(sName, sSN)
        Dim blnUnscrambleOK As Boolean = False
        Dim i As Integer
        Dim j As Integer
        Dim bSNArray() As Byte = FormatCommand.KeyBytes
        Dim aFilters() As String = FormatCommand.GetDefaultFilters()
        Dim aName() As Char = sName.ToCharArray()
        Dim aSNCode() As String
        Dim sVersion As String
        Dim iMajor As Integer
        Dim iMinor As Integer
        'First of all unscramble the name, go round loop for each of the keys in the number
        For i = 0 To aFilters.Length - 1
            ' Each filter string is decrypted with the shared key bytes, salt and vector. The flag
            ' becomes True only on a length match and is reset at the first differing character,
            ' and a later filter can overwrite it.
            Dim bNameArray() As Char = AesDecryptor.DecryptString(aFilters(i), bSNArray, FormatCommand.CipherSalt, FormatCommand.CipherVector).ToCharArray
            If bNameArray.Length = sName.Length Then
                'See if the unscrambled name is the same as the original name
                blnUnscrambleOK = True
                For j = 0 To bNameArray.Length - 1
                    If aName(j) <> bNameArray(j) Then
                        blnUnscrambleOK = False
                        Exit For
                    End If
                Next j
            End If
        Next i

        ' A name that matches a decrypted filter gives status 0.
        If blnUnscrambleOK Then Return 0
        'Now check serial number
        If sSN Is Nothing Then Return 0 'No serial number sent
        'Now unscramble the number
        aSNCode = sSN.Split("-"c)
        ' The serial must have exactly five dash-separated parts, for example "A-B-0810-C-D".
        If aSNCode.Length <> 5 Then Return 0

        sVersion = aSNCode(2)
        If sVersion.Length <> 4 Then Return 0
        ' Each hex pair is divided by 8 and rounded by CInt: "0810" gives 8/8 = 1 and 16/8 = 2, so
        ' version 1.2. Text that is not hex throws a FormatException, which this method does not
        ' catch.
        iMajor = CInt(Integer.Parse(sVersion.Substring(0, 2), System.Globalization.NumberStyles.HexNumber) / 8)
        iMinor = CInt(Integer.Parse(sVersion.Substring(2), System.Globalization.NumberStyles.HexNumber) / 8)
        If iMajor = My.Application.Info.Version.Major And iMinor = My.Application.Info.Version.Minor Then
            ' licenseStatus was set by SetLicenseStatus during UpdateRegistrationDetails above.
            Return licenseStatus
        Else
            Return 0
        End If
    End Function

    '=======================================
    Private Function DecodeUpgradeCode(ByVal sName As String, ByVal sCode As String, ByRef eProductType As ValidationConstants.ResultCode) As Boolean
        Dim l As Long
        Dim i As Integer
        Dim o As New LicenseValidator
        Dim bOK As Boolean = False

        ' The &H prefix makes CLng read the first part as hex, so "1A2B-..." gives 6699. Any
        ' conversion failure is swallowed and leaves l at 0.
        Try
            Dim aCodeArray() As String = sCode.Split("-"c)
            'First level check - Is the code REALLY too short!
            l = CLng(g_cstrPreFix & aCodeArray(0))
        Catch
        End Try
        'Second level check - see if its in our list of valid codes
        For i = 0 To FormatCommand.ListenPorts.Length - 1
            ' The code counts as valid only if that number equals an entry in ListenPorts.
            If l = FormatCommand.ListenPorts(i) Then
                bOK = True
                Exit For
            End If
        Next i
        ' The caller also receives the outcome through eProductType.
        If bOK Then
            eProductType = ValidationConstants.ResultCode.Code8897
        Else
            eProductType = ValidationConstants.ResultCode.Code9999
        End If
        Return bOK
    End Function
#End Region

    ''' <summary>
    ''' The ByRef parameter matches the signature of the validator's event.
    ''' </summary>
    Private Sub SetRegisteredName(ByRef newName As String) Handles Registration.KeyChanged
        registeredName = newName
    End Sub

    Private Sub SetLicenseStatus(ByRef ProductType As ValidationConstants.ResultCode) Handles Registration.ProductCodeChanged
        licenseStatus = ProductType
    End Sub

    ''' <summary>
    ''' VersionChanged is handled but does nothing.
    ''' </summary>
    Private Sub OnCheckProgress(ByRef v As Short) Handles Registration.VersionChanged

    End Sub

    Private Sub OnShown(ByVal eventSender As Object, ByVal eventArgs As System.EventArgs) Handles MyBase.Shown
        Dim sName As String
        ' Applies translated text to this form's controls; the result is not used.
        Dim Way As Boolean = FormatCommand.Messages.ApplyTranslation(FormatCommand.SymbolKind.About, Me, True)
        sName = FormatCommand.Options.Shading.User
        Me.ProductVersionLabel.Text = FormatCommand.StatusMessage


        ' Must run before the test below, because it recomputes IsPrintSupported.
        CheckRegistration()

        If FormatCommand.IsPrintSupported Then
            Me.LicensedTo.Text = sName
            Me.RegistrationCode.Text = FormatCommand.Options.Shading.Key
            Me.UpgradeCode.Text = FormatCommand.Options.Shading.UpgradeCode
        Else
            ' The unregistered text fills both the name and registration fields.
            Me.LicensedTo.Text = FormatCommand.Messages.GetTextByEnum(FormatCommand.SymbolKind.About, "csUnRegistered")
            Me.RegistrationCode.Text = Me.LicensedTo.Text
            Me.UpgradeCode.Text = ""
        End If
        ' Hidden each time the form is shown.
        Me.TranslationCreditsLink.Visible = False
    End Sub

    Private Sub picFormTitle_MouseDown(ByVal eventSender As Object, ByVal eventArgs As System.Windows.Forms.MouseEventArgs) Handles FormTitle2.MouseDown
        MovePicture(Me.FormTitle2, eventArgs)
    End Sub

    ''' <summary>
    ''' Releasing mouse capture and then passing WM_NCLBUTTONDOWN with HTCAPTION to the default
    ''' window procedure makes Windows treat the press as a title-bar press, so the user drags the
    ''' whole form. Only the left button does this.
    ''' </summary>
    Private Sub MovePicture(ByVal pic As System.Windows.Forms.Control, ByVal eventArgs As System.Windows.Forms.MouseEventArgs)

        ' Release pic and move the form.
        If eventArgs.Button = System.Windows.Forms.MouseButtons.Left Then
            pic.Capture = False
            Const WM_NCLBUTTONDOWN As Integer = &HA1
            Dim HTCAPTION As IntPtr = New IntPtr(2)

            Dim msg As Message = _
                Message.Create(Me.Handle, WM_NCLBUTTONDOWN, HTCAPTION, IntPtr.Zero)
            Me.DefWndProc(msg)
        End If
    End Sub

    Private Sub OnUpgradePanelMouseDown(ByVal eventSender As Object, ByVal eventArgs As System.Windows.Forms.MouseEventArgs) Handles RegistrationDetails.MouseDown
        MovePicture(Me.RegistrationDetails, eventArgs)
    End Sub

    Private Sub OnProductVersionMouseDown(ByVal eventSender As Object, ByVal eventArgs As System.Windows.Forms.MouseEventArgs) Handles ProductVersionLabel.MouseDown
        MovePicture(Me.ProductVersionLabel, eventArgs)
    End Sub

    Private Sub OnCopyRightMouseDown(ByVal eventSender As Object, ByVal eventArgs As System.Windows.Forms.MouseEventArgs) Handles CopyRightLabel.MouseDown
        MovePicture(CopyRightLabel, eventArgs)
    End Sub

    Private Sub OnWarningMouseDown(ByVal eventSender As Object, ByVal eventArgs As System.Windows.Forms.MouseEventArgs) Handles WarningLabel.MouseDown
        MovePicture(Me.WarningLabel, eventArgs)
    End Sub

    Private Sub OnFormMouseDown(ByVal eventSender As Object, ByVal eventArgs As System.Windows.Forms.MouseEventArgs) Handles MyBase.MouseDown
        MovePicture(Me, eventArgs)
    End Sub

    Private Sub OnTranslationCreditsClicked(ByVal sender As Object, ByVal e As System.Windows.Forms.LinkLabelLinkClickedEventArgs) Handles TranslationCreditsLink.LinkClicked
        ' Shows the translation credits form as a modal dialog; the result is ignored.
        Dim frmTranslation As New VScodePrint.frmTranslationCredits
        Dim Way As DialogResult = frmTranslation.ShowDialog()
    End Sub

End Class
End Namespace
