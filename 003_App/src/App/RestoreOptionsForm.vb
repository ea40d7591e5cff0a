Namespace App
Partial Class RestoreOptionsForm

    Private FormName As String = "ApplicationOptionsRestoreForm"
    Private Const _lngDefaultLogLevel As Integer = 10000
    ''' <summary>
    ''' Declared WithEvents so that APO_SendToOutput receives AttributeChanged; it is created on
    ''' Load and released on close.
    ''' </summary>
    Private WithEvents _objRestoreOptions As XmlSyncer

    ''' <summary>
    ''' Close the restore options form and cleanup
    ''' </summary>
    Private Sub ApplicationOptionsRestoreForm_FormClosed(ByVal sender As Object, ByVal e As FormClosedEventArgs) Handles Me.FormClosed


        ' Clearing a WithEvents field also detaches AttributeChanged, so no log lines are written
        ' after the form closes.
        _objRestoreOptions = Nothing

    End Sub

    ''' <summary>
    ''' Do any initialization specific to the form
    ''' </summary>

    Private Sub ApplicationOptionsRestoreForm_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load

        ' The checkbox starts unchecked, so this assignment raises CheckedChanged, which fills in
        ' the default path and disables manual entry.
        chkDefaultOptions.Checked = True
        lblWait.Text = ""
        WaitPicture.Visible = False
        ' Clicking ApplyButton sets the form's DialogResult to OK before its Click handler runs,
        ' so any path that must keep the dialog open has to reset it to None.
        Me.DialogResult = System.Windows.Forms.DialogResult.None

        'Application Options managed class
        _objRestoreOptions = New XmlSyncer()

    End Sub

    ''' <summary>
    ''' Launch the select file dialog
    ''' </summary>

    Private Sub btnBrowse_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles BrowseButton.Click

        Const _strTHIS_PROCEDURE As String = "btnBrowse_Click"
        Dim _strDetailedError As String = ""

        Try

            Call FormatCommand.Logger.BeginAction(FormName, _strTHIS_PROCEDURE, "")


            With OpenFileDialog

                .Filter = FormatCommand.Messages.GetTextByEnum(FormatCommand.SymbolKind.resourceCatalog, "OptionsBackupFileFilter")
                ' FilterIndex is one-based, so this selects the second filter in the localized
                ' filter string.
                .FilterIndex = 2
                .DefaultExt = "*.*"
                .CheckFileExists = True
                ' Clears the designer's placeholder name so the dialog opens without a preset file
                ' name.
                .FileName = ""

                If (.ShowDialog = Windows.Forms.DialogResult.OK) Then

                    ' A cancelled dialog leaves the current file name unchanged.
                    txtFilename.Text = .FileName

                End If
            End With

        Catch _objException As Exception

            'Log any error that has been trapped.  
            Call FormatCommand.LogError(_objException, _strDetailedError)

        End Try

    End Sub

    ''' <summary>
    ''' Close the form
    ''' </summary>
    Private Sub cmdClose_Click(ByVal sender As Object, ByVal e As EventArgs) Handles CloseButton.Click

        Me.DialogResult = System.Windows.Forms.DialogResult.Cancel

    End Sub

    ''' <summary>
    ''' Use the defaults or browse for files
    ''' </summary>
    Private Sub chkDefaultOptions_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles chkDefaultOptions.CheckedChanged

        'If set to default then set the dialog no-enabled
        If chkDefaultOptions.Checked = True Then

            txtFilename.Text = FormatCommand.GetAssemblyRelativePath()

            txtFilename.Enabled = False
            BrowseButton.Enabled = False
        Else
            ' Unchecking clears the default path so a file must be typed or browsed for.
            txtFilename.Text = ""
            txtFilename.Enabled = True
            BrowseButton.Enabled = True
        End If

    End Sub

    ''' <summary>
    ''' Restore the application options
    ''' </summary>
    Private Sub cmdApply_Click(ByVal sender As Object, ByVal e As EventArgs) Handles ApplyButton.Click

        '*****************************************************************
        '*Purpose          : Applies the restoration of the printing options          *
        '*                   from the backup file                                *
        '*****************************************************************

        If ((Not (txtFilename.Text.Trim() = "")) And (System.IO.File.Exists(txtFilename.Text) = True)) Then

            Try

                'Display the wait dialog
                lblWait.Text = FormatCommand.Messages.GetTextByEnum(FormatCommand.SymbolKind.resourceCatalog, "ApplyingOptionsFromFile")
                WaitPicture.Visible = True

                FormatCommand.ProcessMessages()

                If (txtFilename.Text.Trim() = "") Then

                    FormatCommand.ShowMessage("No file selected!", "Options Restoration.", MsgBoxStyle.Information)
                    'Put the focus on the file name control
                    txtFilename.Focus()
                    ' Reset to None so the Apply button's OK result does not close the form.
                    Me.DialogResult = Windows.Forms.DialogResult.None

                Else

                    If (_objRestoreOptions.SyncFiles(txtFilename.Text, FormatCommand.GetAppDataFolder())) Then

                        'Close the form
                        FormatCommand.ProcessMessages()
                        Me.DialogResult = Windows.Forms.DialogResult.OK
                    Else

                        lblWait.Text = ""
                        WaitPicture.Visible = False

                        FormatCommand.ShowMessage(String.Format(FormatCommand.Messages.GetTextByEnum(FormatCommand.SymbolKind.resourceCatalog, "ErrorRestoringOptionsFile"), txtFilename.Text, ""), "", MsgBoxStyle.Information Or MsgBoxStyle.MsgBoxSetForeground)

                        'Put the focus on the file name control
                        txtFilename.Focus()
                        ' Reset to None so the Apply button's OK result does not close the form.
                        Me.DialogResult = Windows.Forms.DialogResult.None
                    End If

                End If

            Catch _objException As System.Exception

                'An error has occured reading the data file, therefore warn the user and tidy up.
                lblWait.Text = ""
                WaitPicture.Visible = False

                ' ToString puts the exception type, message and stack trace into the message.
                FormatCommand.ShowMessage(String.Format(FormatCommand.Messages.GetTextByEnum(FormatCommand.SymbolKind.resourceCatalog, "ErrorRestoringOptionsFile"), txtFilename.Text, _objException.ToString), "", MsgBoxStyle.Information Or MsgBoxStyle.MsgBoxSetForeground)

                'Put the focus on the file name control
                txtFilename.Focus()
                ' The form stays open so the user can pick another file after the error.
                Me.DialogResult = Windows.Forms.DialogResult.None

            End Try
        Else

            lblWait.Text = ""
            WaitPicture.Visible = False

            'The file does not exist
            FormatCommand.ShowMessage(String.Format(FormatCommand.Messages.GetTextByEnum(FormatCommand.SymbolKind.resourceCatalog, "BackupFileDoesNotExist"), txtFilename.Text), "", MsgBoxStyle.Critical)
            'Put the focus on the file name control
            txtFilename.Focus()
            ' Reached when the path is blank, whitespace only, or names no existing file.
            Me.DialogResult = Windows.Forms.DialogResult.None

        End If

    End Sub

    ''' <summary>
    ''' Log the attribute changes reported by the options synchroniser
    ''' </summary>
    Private Sub APO_SendToOutput(ByVal nodePath As String, ByVal attributeName As String, ByVal oldValue As String, ByVal newValue As String) Handles _objRestoreOptions.AttributeChanged

        ' Raised once for each changed attribute, so each change gives one log line.
        Call FormatCommand.Logger.BeginAction(FormName, "APO_SendToOutput", "")
        'Write the output to the logging file
        Call FormatCommand.Logger.AppendLog(String.Format("RESTORE : {0} - {1} - {2} - {3}", nodePath, attributeName, oldValue, newValue))

    End Sub

    ''' <summary>
    ''' Set a sensible caption and get the default application options file option
    ''' </summary>
    Private Sub ApplicationOptionsRestoreForm_Shown(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Shown

        FormatCommand.Messages.ApplyTranslation(FormatCommand.SymbolKind.resourceCatalog, Me, True)

        ' Assigned after ApplyCulture so that any caption it puts on the form is replaced.
        Me.Text = FormatCommand.Messages.GetTextByEnum(FormatCommand.SymbolKind.resourceCatalog, "APO")


        'Set fixed options backup file
        txtFilename.Text = FormatCommand.GetAssemblyRelativePath()

    End Sub

End Class
End Namespace
