' Shows an error report for an exception and lets the user send it as e-mail by opening a mailto
' URL with the system's default handler. ShowErrorReport fills the subject and body from the
' executing assembly's name and version, the exception and the method name, then opens the form
' modally. It does this only while the shared FormatCommand.IsReportClosed flag is False. Send and
' Cancel both set that flag to True before closing, so once one report is dismissed, later reports
' are suppressed. UrlEncode escapes each field before it goes into the URL.
Namespace App
Partial Friend Class SendMailForm

    <System.Diagnostics.DebuggerNonUserCode()> Public Sub New()
        MyBase.New()
        'This call is required by the Windows Form Designer.
        InitializeComponent()
    End Sub

    #Region "Form Event Handlers - Mouse"
    Private Sub CancelActionButton_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles CancelActionButton.Click
        ' Setting the shared flag suppresses every later report, not only this one.
        FormatCommand.IsReportClosed = True
        Me.Close()
    End Sub

    Private Sub SendButton_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles SendButton.Click

        Dim mailtoUrl As String = ""

        Try
            ' Each field is encoded on its own so that characters such as ? or & in the user's
            ' text cannot break the query part of the URL.
            mailtoUrl = "mailto:" & UrlEncode(ToTextBox.Text) & "?Subject=" & UrlEncode(SubjectTextBox.Text) & "&Body=" & UrlEncode(BodyTextBox.Text)
            FormatCommand.ShellExecute(Me.Handle.ToInt32, "open", mailtoUrl, Nothing, "", 1)
        Catch ex As Exception
            ' The exception text is inserted into a translated error message through
            ' String.Format.
            FormatCommand.ShowMessage(String.Format(FormatCommand.Messages.GetTextByEnum(FormatCommand.SymbolKind.ErrorReport, StringTable.ReadString(42632)), ex.Message), "", MsgBoxStyle.Critical)
        End Try
        ' This runs whether or not the launch failed. While IsReportClosed stays True,
        ' ShowErrorReport does nothing.
        FormatCommand.IsReportClosed = True
        Me.Close()

    End Sub

    ''' <summary>
    ''' Trims the input, keeps ASCII letters and digits, drops double quotes (code 34), and turns
    ''' every other character into %XX. For example, "a b" gives "a%20b", and a tab (code 9) gives
    ''' "%09" because the hex value is padded to two digits.
    ''' </summary>
    Friend Function UrlEncode(ByVal email As String) As String
        Dim i As Integer
        Dim c As String = ""
        Dim n As Integer
        Dim h As String = ""
        Dim result As String = ""

        email = Trim(email)

        For i = 1 To Len(email)

            c = Mid(email, i, 1)
            n = Asc(c)
            ' And binds tighter than Or, so this tests three ranges: digits, lowercase letters and
            ' uppercase letters.
            If n >= 48 And n <= 57 Or n >= 97 And n <= 122 Or n >= 65 And n <= 90 Then
                result = result & c
            ElseIf n <> 34 Then
                h = Hex(n)
                If h.Length = 1 Then
                    h = "0" & h
                End If
                result = result & "%" & h
            End If
        Next i

        Return result

    End Function

    #End Region

    Friend Sub ShowErrorReport(ByVal ex As System.Exception, ByVal methodName As String)

        Dim assemblyInfo As ApplicationServices.AssemblyInfo
        Dim mailBody As String = ""
        Dim tmpText As String = ""

        assemblyInfo = New ApplicationServices.AssemblyInfo(System.Reflection.Assembly.GetExecutingAssembly())

        ' Once Send or Cancel has run, nothing is shown.
        If FormatCommand.IsReportClosed = False Then
            If FormatCommand.Messages IsNot Nothing Then
                FormatCommand.Messages.ApplyTranslation(FormatCommand.SymbolKind.ErrorReport, Me, True)
            End If
            Me.Text = FormatCommand.StatusPrefix
            If methodName Is Nothing Then
                methodName = ""
            End If

            If assemblyInfo.Title.Length > 0 Then
                tmpText = assemblyInfo.Title
            Else
                tmpText = System.IO.Path.GetFileNameWithoutExtension(assemblyInfo.AssemblyName)
            End If
            ' When translations are loaded, the translated title replaces the StatusPrefix set
            ' above.
            If FormatCommand.Messages IsNot Nothing Then Me.Text = FormatCommand.Messages.GetTextByEnum(FormatCommand.SymbolKind.ErrorReport, "Error")
            FormatCommand.ProductName = assemblyInfo.AssemblyName
            FormatCommand.StatusMessage = String.Format("Ver. {0}.{1}.{2}.{3}", assemblyInfo.Version.Major, assemblyInfo.Version.Minor, assemblyInfo.Version.Build, assemblyInfo.Version.Revision)
            SubjectTextBox.Text = StringTable.ReadString(42647) & FormatCommand.ProductName & StringTable.ReadString(42698) & FormatCommand.StatusMessage
            ' The body repeats the subject line. The exception lines are added only when ex is
            ' given, and the method line is always added.
            mailBody = SubjectTextBox.Text & vbCrLf
            If Not ex Is Nothing Then
                mailBody = mailBody & StringTable.ReadString(42714) & ex.Message & vbCrLf
            End If

            mailBody = mailBody & StringTable.ReadString(42733) & methodName & vbCrLf

            If Not ex Is Nothing Then
                mailBody = mailBody & StringTable.ReadString(42748) & ex.StackTrace
            End If

            BodyTextBox.Text = mailBody

            With BodyTextBox
                ' The body is made editable so the user can add details before sending.
                .Enabled = True
                .ReadOnly = False
            End With

            Me.Refresh()
            ' Blocks until Send or Cancel closes the form.
            Me.ShowDialog()

        End If

    End Sub

End Class
End Namespace
