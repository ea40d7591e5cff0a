' Lets the user compose an email in To, Subject and Body boxes and, on Send, hands it to
' ShellExecuteA as a to/subject/body query string. Each field is percent-encoded by UrlEncodeField
' first. ShowError reuses the form as a modal error dialog by putting a report in the body.
Option Strict Off
Option Explicit On

Namespace MessageComposer
    Partial Friend Class MessageForm

        Public Sub New()
            MyBase.New()

            'This call is required by the Windows Form Designer.
            InitializeComponent()
        End Sub

        Private Sub cmdCancel_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles _cmdCancel.Click
            Me.Close()
        End Sub

        Private Sub cmdSend_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles _cmdSend.Click
            Dim sEmailMessage As String = ""
            Try
                ' Each value is encoded on its own so an & or = typed by the user cannot split the
                ' query, e.g. a subject "A&B" becomes "A%26B".
                sEmailMessage = "to=" & UrlEncodeField(_txtTo.Text) & "&subject=" & UrlEncodeField(_txtSubject.Text) & "&body=" & UrlEncodeField(_txtBody.Text)
                Dim sOperation As String = "email:"
                Dim sParameters As String = vbNullString
                Dim sDirectory As String = "1"
                BelveNex.PrintPreview.BasPrintPreviewMain.ShellExecuteA(Me.Handle.ToInt32, sOperation, sEmailMessage, sParameters, sDirectory, 1)
            Catch exp As Exception
                MsgBox("There was an error Sending The Email." & vbNewLine & exp.Message, MsgBoxStyle.Information)
            End Try

            ' This runs after the Catch too, so the form closes whether the hand-off worked or
            ' failed.
            Me.Close()
        End Sub

        Public Function UrlEncodeField(ByVal s As String) As String
            Dim strHexVal As String
            Dim strChar As String = ""
            Dim strRet As String = ""

            ' Leading and trailing spaces are trimmed, so they never appear as %20.
            s = Trim(s)

            For i As Integer = 1 To Len(s)

                strChar = Mid(s, i, 1)

                Select Case Asc(strChar)

                    ' Only ASCII digits and letters pass unchanged. Anything else becomes % plus
                    ' its hex code padded to two digits, e.g. tab (9) gives "9", which becomes
                    ' "%09".
                    Case 48 To 57, 97 To 122, 65 To 90
                        strRet = strRet & strChar

                    Case 34
                        ' quotes are dropped

                    Case Else
                        strHexVal = Hex(Asc(strChar))
                        If strHexVal.Length = 1 Then
                            strHexVal = "0" & strHexVal
                        End If
                        strRet = strRet & Chr(37) & strHexVal

                End Select

            Next i

            Return strRet
        End Function

        Private Sub Form_Load(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles MyBase.Load
            Me._rtinHeader.Text = "test"
        End Sub

        Friend Sub ShowError(ByVal ex As Exception, ByVal addMsgText As String)
            Dim sReportErr As String = ""

            ' A Nothing label becomes an empty string so the report lines still build.
            If addMsgText Is Nothing Then
                addMsgText = ""
            End If

            sReportErr = vbTab & "The Type of Error is: " & vbTab & ex.Message & vbNewLine
            sReportErr = sReportErr & vbTab & "FunctionName: " & vbTab & addMsgText & vbNewLine
            sReportErr = sReportErr & vbTab & "The Error Description is: " & vbTab & ex.StackTrace

            _txtBody.Text = sReportErr
            Me.Refresh()
            ' Refresh paints the new body before ShowDialog blocks the caller until the form
            ' closes.
            Me.ShowDialog()
        End Sub
    End Class
End Namespace
