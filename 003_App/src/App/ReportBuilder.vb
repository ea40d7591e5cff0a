' Builds a terms-and-conditions section for a print preview document by loading a file named in
' the options, filling its placeholders and adding it to the document body as rich text.
' BuildReport drives the work: it sets up a nested page layout and reads the file into a hidden
' RichTextBox. It then calls SearchReplaceString for each fixed placeholder and
' ExpandEnvironmentTokens for delimited environment names, and finally renders the RTF. Both
' helpers edit the box in place through its selection, so all edits must finish before the RTF is
' read.
Imports System.IO
Imports C1

Namespace App
Friend Class ReportBuilder
    ''' <summary>
    ''' Name passed to the logger when BuildReport starts its action.
    ''' </summary>
    Private m_cFilename As String = StringTable.ReadString(17869)
    Private Const m_sDefaultFont As String = "Trebuchet MS"

    ''' <summary>
    ''' Replaces every occurrence of searchText. Each pass calls Find over the whole text, which
    ''' selects the match, then overwrites that selection. The loop ends when Find returns -1, and
    ''' matchIndex starts at 1 only so the first pass runs.
    ''' </summary>
    Private Sub SearchReplaceString(ByRef reportBox As RichTextBox, _
        ByVal searchText As String, ByVal replacement As String)

        ' This routine is used for replacing Fields in the
        ' Word document. e.g. {DATE} are replaced by a userdefined string

        Dim matchIndex As Integer = 1

        Do While matchIndex >= 0
            matchIndex = reportBox.Find(searchText, RichTextBoxFinds.None)
            If matchIndex >= 0 Then
                reportBox.SelectedText = replacement
            End If
        Loop
    End Sub


    Friend Sub ExpandEnvironmentTokens(ByRef reportBox As RichTextBox)

        Dim tokenStart As Integer
        Dim tokenEnd As Integer
        Dim sVariable As String = ""
        Dim sText As String = ""
        Dim sContent As String = ""

        Dim scanning As Boolean = True

        tokenStart = 0
        Do While scanning

            ' Replaces each pair of delimiters enclosing a name with that environment variable's
            ' value. Example: delimiters at index 5 and 9 give a name starting at 6 with length 3,
            ' and a whole-token selection starting at 5 with length 5. After a substitution
            ' tokenStart is left unchanged, so the next search starts where the value was
            ' inserted.
            tokenStart = reportBox.Find(StringTable.ReadString(17514), tokenStart, RichTextBoxFinds.None)

            If tokenStart >= 0 Then

                tokenEnd = reportBox.Find(StringTable.ReadString(17514), tokenStart + 1, RichTextBoxFinds.None)

                ' Without a closing delimiter no complete token remains, so scanning stops.
                If tokenEnd <= 0 Then
                    scanning = False
                Else
                    If tokenEnd > (tokenStart + 1) Then
                        'Get the Variable
                        reportBox.SelectionStart = tokenStart + 1
                        reportBox.SelectionLength = tokenEnd - tokenStart - 1
                        sVariable = reportBox.SelectedText
                        'Select the Whole Expresion

                        reportBox.SelectionStart = tokenStart
                        reportBox.SelectionLength = tokenEnd - tokenStart + 1
                        'Analize the variable and put a text
                        sContent = Environ(sVariable)
                        If Not sContent Is Nothing Then
                            reportBox.SelectedText = sContent
                        Else
                            ' Moving one past the opening delimiter keeps the same token from
                            ' being found again on the next pass.
                            tokenStart = tokenStart + 1
                        End If
                    Else
                        ' An empty token stays as it is, and the next search starts at its
                        ' closing delimiter.
                        tokenStart = tokenStart + 1
                    End If
                End If

            Else
                scanning = False
            End If

        Loop


    End Sub

    'Print Terms and Conditions.

    Friend Function BuildReport(ByVal doc As BelveNex.PrintPreview.S1PrintDocument) As Boolean
        'Declare our variables.
        Dim oLayout As C1Preview.LayoutChangeNewPage
        Dim oPageLayout As C1Preview.PageLayout
        Dim area As BelveNex.PrintPreview.S1RenderArea
        Dim bPrint As Boolean
        Dim richText As C1Preview.RenderRichText
        Dim rtb As RichTextBox
        Dim errorText As String = ""
        Dim sContent As String = ""
        Dim sText As String = ""
        rtb = New RichTextBox
        richText = Nothing

        ' The result stays True unless an exception is caught; a missing file only shows a
        ' message.
        bPrint = True
        area = New BelveNex.PrintPreview.S1RenderArea(doc)

        Try
            Call FormatCommand.Logger.BeginAction(m_cFilename, StringTable.ReadString(3836), "")
            FormatCommand.bNoCheckTyp = True

            ' The area starts a nested new-page layout with an empty header and footer but the
            ' document's own page settings.
            oPageLayout = New C1Preview.PageLayout
            oPageLayout.PageHeader = New C1Preview.RenderEmpty
            oPageLayout.PageFooter = New C1Preview.RenderEmpty

            oLayout = New C1Preview.LayoutChangeNewPage(oPageLayout)
            area.LayoutChangeBefore = oLayout
            oLayout.Nested = True
            oLayout.PageLayout = New C1Preview.PageLayout
            oLayout.PageLayout.PageSettings = doc.PageLayout.PageSettings
            oLayout.PageLayout.PageFooter = New C1Preview.RenderEmpty
            oLayout.PageLayout.PageHeader = New C1Preview.RenderEmpty

            area.BreakBefore = C1.C1Preview.BreakEnum.None
            ' With the double-sided option, whatever follows this section begins on a new page.
            If FormatCommand.Options.HeaderText.DoubleSideOption Then area.BreakAfter = C1.C1Preview.BreakEnum.Page

            ' OutputMode stays Cover while the section is built and switches to Body only after
            ' the content is added.
            FormatCommand.OutputMode = FormatCommand.BorderStyle2.Cover

            ' The section is built only when the option is on, the title (used as a file path) is
            ' not blank, does not start with a string-table prefix compared without regard to
            ' case, and names an existing file.
            If FormatCommand.Options.HeaderText.PrintTermsAndConditions And Not Trim(FormatCommand.Options.HeaderText.Title) = "" Then
                If Not FormatCommand.StartsWithIgnoreCase(FormatCommand.Options.HeaderText.Title, StringTable.ReadString(17517)) Then
                    If FormatCommand.FileExists(FormatCommand.Options.HeaderText.Title) Then
                        Try
                            FileOpen(1, FormatCommand.Options.HeaderText.Title, OpenMode.Input)
                            sText = InputString(1, FileLen(FormatCommand.Options.HeaderText.Title))
                            FileClose(1)
                            sContent = ""
                            ' The file's suffix decides whether the box loads it as plain text or
                            ' rich text; any other suffix gives a warning and leaves the box
                            ' empty.
                            If FormatCommand.Options.HeaderText.Title.EndsWith(StringTable.ReadString(17528)) Then
                                rtb.LoadFile(FormatCommand.Options.HeaderText.Title, RichTextBoxStreamType.PlainText)
                            ElseIf FormatCommand.Options.HeaderText.Title.EndsWith(StringTable.ReadString(17537)) Then
                                rtb.LoadFile(FormatCommand.Options.HeaderText.Title, RichTextBoxStreamType.RichText)
                            Else
                                FormatCommand.ShowMessage(String.Format(FormatCommand.Messages.ResolveText(StringTable.ReadString(17546)), FormatCommand.Options.HeaderText.Title), "", MsgBoxStyle.Exclamation)
                            End If

                            ' Solution and project placeholders have their own Try with an empty
                            ' Catch, so a failed lookup skips the rest of this block but not the
                            ' date, time and environment replacements.
                            Try
                                Call SearchReplaceString(rtb, StringTable.ReadString(17555), System.IO.Path.GetFileName(FormatCommand.ActiveSolution.FullName))
                                Call SearchReplaceString(rtb, StringTable.ReadString(17586), FormatCommand.CurrentProject.Name)
                                Call SearchReplaceString(rtb, StringTable.ReadString(17615), FormatCommand.CurrentProject.FullName)
                                Call SearchReplaceString(rtb, StringTable.ReadString(17662), System.IO.Path.GetFileName(FormatCommand.CurrentProject.FullName))
                            Catch
                            End Try

                            Call SearchReplaceString(rtb, StringTable.ReadString(17711), FormatDateTime(Now, DateFormat.GeneralDate))
                            Call SearchReplaceString(rtb, StringTable.ReadString(17740), FormatDateTime(Now, DateFormat.LongDate))
                            Call SearchReplaceString(rtb, StringTable.ReadString(17763), FormatDateTime(Now, DateFormat.ShortDate))
                            Call SearchReplaceString(rtb, StringTable.ReadString(17788), FormatDateTime(Now, DateFormat.LongTime))
                            Call SearchReplaceString(rtb, StringTable.ReadString(17811), FormatDateTime(Now, DateFormat.ShortTime))
                            Call SearchReplaceString(rtb, StringTable.ReadString(17836), Now.ToString())

                            ExpandEnvironmentTokens(rtb)

                            ' The edited box's RTF becomes the rendered content.
                            richText = New C1.C1Preview.RenderRichText(rtb.Rtf)
                            area.Children.Add(richText)
                            doc.Body.Children.Add(area)

                            FormatCommand.OutputMode = FormatCommand.BorderStyle2.Body
                        Catch ex As Exception
                            ' A failure while loading or rendering shows the title with the
                            ' exception text, and the function returns False.
                            FormatCommand.ShowMessage(String.Format(FormatCommand.Messages.ResolveText(StringTable.ReadString(17851)), FormatCommand.Options.HeaderText.Title, ex.ToString), "", MsgBoxStyle.Exclamation)
                            bPrint = False
                        End Try
                    Else
                        FormatCommand.ShowMessage(String.Format(FormatCommand.Messages.ResolveText(StringTable.ReadString(17860)), FormatCommand.Options.HeaderText.Title), "", MsgBoxStyle.Exclamation)
                    End If
                End If
            End If

        Catch ex As Exception

            FormatCommand.LogError(ex, errorText)

            'Indicate the failure of the function.
            bPrint = False

        End Try

        Return bPrint

    End Function


End Class
End Namespace
