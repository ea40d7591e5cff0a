' A dialog form that translates itself when first displayed, fills a three-column list of terms,
' and can be dragged by pressing the left button on its background, its information label or its
' title picture. The Shown handler translates the form first and then sets the version label and
' rebuilds the list, so translation cannot overwrite either. The three mouse-down handlers all go
' through MoveForm, which hands the press to the default window procedure as a title-bar drag.
Imports App

Namespace VScodePrint
Public Class frmTranslationCredits

    Public Sub New()

        ' This call is required by the Windows Form Designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.

    End Sub

    ''' <summary>
    ''' Each mouse-down handler passes the control that got the press, because that control holds
    ''' the mouse capture MoveForm must release.
    ''' </summary>
    Private Sub lblInformation_MouseDown(ByVal sender As System.Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles lblInformation.MouseDown
        MoveForm(lblInformation, e)
    End Sub

    Private Sub frmTranslationCredits_MouseDown(ByVal sender As System.Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles Me.MouseDown
        MoveForm(Me, e)
    End Sub

    Private Sub FormTitlePictureBox_MouseDown(ByVal sender As System.Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles FormTitlePictureBox.MouseDown
        MoveForm(FormTitlePictureBox, e)
    End Sub

    Private Sub frmTranslationCredits_Shown(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.Shown

        ' Applies the current culture to the form and its controls
        FormatCommand.Messages.ApplyTranslation(FormatCommand.SymbolKind.Normal, Me, True)

        ' Set after ApplyTranslation so the status text replaces the designer's version placeholder.
        ProductVersionLabel.Text = FormatCommand.StatusMessage

        ' Fills the list view with localized column headers and rows
        TranslateListViewHeaders()
    End Sub

    Private Sub MoveForm(ByVal sender As System.Windows.Forms.Control,
                         ByVal e As System.Windows.Forms.MouseEventArgs)

        ' Simulates a mouse down on the title bar
        ' to move the form when clicking on a label or icon.
        If e.Button <> System.Windows.Forms.MouseButtons.Left Then
            ' Only the left button starts a drag; other buttons keep their normal behaviour.
            Return
        End If
        ' The pressed control holds the mouse capture, and releasing it lets the window run its
        ' own move loop.
        sender.Capture = False
        Dim msg As System.Windows.Forms.Message = System.Windows.Forms.Message.Create(Handle, &HA1, New IntPtr(2),
                                    IntPtr.Zero)
        ' DefWndProc handles the message at once, so the form follows the mouse until the button
        ' is released.
        DefWndProc(msg)
    End Sub

    Private Sub TranslateListViewHeaders()

        Dim oItem As System.Windows.Forms.ListViewItem

        With lvCredits
            .View = System.Windows.Forms.View.Details
            ' Columns and items are cleared first, so running this again rebuilds the list rather
            ' than appending to it.
            .Columns.Clear()

            ' A width of -1 sizes the column to its content, but the AutoResizeColumns call below
            ' then resizes every column to its header.
            .Columns.Add(FormatCommand.Messages.GetTextByEnum(FormatCommand.SymbolKind.Normal, "Term"), -1, Windows.Forms.HorizontalAlignment.Left)


            .Columns.Add(FormatCommand.Messages.GetTextByEnum(FormatCommand.SymbolKind.Normal, "Usage"), -1, Windows.Forms.HorizontalAlignment.Left)
            .Columns.Add(FormatCommand.Messages.GetTextByEnum(FormatCommand.SymbolKind.Normal, "Names"), -1, Windows.Forms.HorizontalAlignment.Left)

            .Items.Clear()
            ' Items.Add returns the new row, and each SubItems.Add fills the next column to the
            ' right.
            oItem = .Items.Add("Selection")
            oItem.SubItems.Add("StartSrcLine, EndSrcLine")
            oItem.SubItems.Add("StartSrcPos, EndSrcPos")

            oItem = .Items.Add("Original Selection")

            oItem.SubItems.Add(FormatCommand.Messages.GetTextByEnum(FormatCommand.SymbolKind.Normal, "Start, End and Submit Locations"))
            oItem.SubItems.Add(FormatCommand.Messages.GetTextByEnum(FormatCommand.SymbolKind.Normal, "Locations (code-indentation-exclusive)"))

            oItem = .Items.Add("Submit Gap")
            oItem.SubItems.Add(FormatCommand.Messages.GetTextByEnum(FormatCommand.SymbolKind.Normal, "Start, End and Submit Locations"))
            oItem.SubItems.Add(FormatCommand.Messages.GetTextByEnum(FormatCommand.SymbolKind.Normal, "Locations (code-indentation-exclusive)"))

            oItem = .Items.Add("Origin")
            oItem.SubItems.Add(FormatCommand.Messages.GetTextByEnum(FormatCommand.SymbolKind.Normal, "Start, End and Submit Locations"))
            oItem.SubItems.Add(FormatCommand.Messages.GetTextByEnum(FormatCommand.SymbolKind.Normal, "Locations (code-indentation-exclusive)"))
            .AutoResizeColumns(ColumnHeaderAutoResizeStyle.HeaderSize)

            ' Make the last column fill the remaining width.
            .Columns(2).Width = -2

        End With
    End Sub


    ''' <summary>
    ''' The Handles clause ties this handler to OkButton, whatever its name says, and closing the
    ''' form ends the dialog.
    ''' </summary>
    Private Sub cmdOK_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles OkButton.Click
        Close()
    End Sub


End Class
End Namespace
