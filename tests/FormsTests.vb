' The forms that the jobs show, made as their jobs make them: the layout read from each form's
' resources puts every control inside its parent, clear of its siblings.
Public Class FormsTests

    <Fact>
    Public Sub EachFormAJobShowsHasItsControlsInsideTheirParentsWithoutOverlaps()
        Dim selection As New frmCustomSelection()
        Dim forms As Form() = {New AboutForm, New BuyNowDialog, New HelpForm(), New TitleBarForm(), New PrintSettingsForm(),
            New RegistrationForm, selection, New PreviewForm, New AboutBox, New SolutionLoaderProgressForm,
            New RestoreOptionsForm, New SendMailForm, New frmFormatProgress, New frmGenerateProgress}
        For Each f In forms
            Using f
                ' The custom-selection form centres its loading notice over the tree itself.
                Assert.Empty(Faults(f, selection.WaitPanel))
            End Using
        Next
    End Sub

    ' The Options dialog made as its job makes it (AddInCommandBars.ShowOptionsForm): with no settings loaded (README:
    ' hidden texts) its fill stops partway, and the dialog still answers its controls, here the alternate-lines check.
    <Fact>
    Public Sub OptionsDialogTakesEditsAfterItsFillStopsPartway()
        FormatCommand.Options = New DocumentPropertySync()
        FormatCommand.Messages = New VScodePrint.clsMessages()
        ' The add-in's error reports are modal forms; the timer ticks in their message loop and closes each one.
        Using timer As Timer = StartClosingModalForms(), dialog As New PrintSettingsForm()
            FillOptionsDialog(dialog)
            dialog.EnableCheckBox.Checked = Not FormatCommand.Options.AlternateLines.IsEnabled
            Assert.Equal(dialog.EnableCheckBox.Checked, FormatCommand.Options.AlternateLines.IsEnabled)
        End Using
    End Sub

    ' Opening the Options dialog (AddInCommandBars.ShowOptionsForm) keeps the colour mode the settings hold, and its fill
    ' runs to the end: the layouts' list is filled.
    <Fact>
    Public Sub OpeningTheOptionsDialogKeepsTheColourModeAndFillsItsLists()
        FormatCommand.Options = New DocumentPropertySync()
        FormatCommand.Messages = New VScodePrint.clsMessages()
        FormatCommand.Options.Fonts.ColorUsing = enColorUsing.CUSTOM_FONTS_AND_COLORS
        Using timer As Timer = StartClosingModalForms(), dialog As New PrintSettingsForm()
            FillOptionsDialog(dialog)
            Assert.Equal(enColorUsing.CUSTOM_FONTS_AND_COLORS, FormatCommand.Options.Fonts.ColorUsing)
            Assert.Equal(8, dialog.PrinterComboBox.Items.Count)
        End Using
    End Sub

    ' The margins the Options dialog loads (LoadOptions, again here with its handlers live) stay
    ' as loaded, and the box that shows a margin, edited, changes that margin: top, bottom, left and right each their own.
    <Fact>
    Public Sub EachMarginBoxOfTheOptionsDialogChangesTheMarginItShows()
        FormatCommand.Options = New DocumentPropertySync()
        FormatCommand.Messages = New VScodePrint.clsMessages()
        Using timer As Timer = StartClosingModalForms(), dialog As New PrintSettingsForm()
            FillOptionsDialog(dialog)
            Dim margins As Decimal() = {1.25D, 2.5D, 3.75D, 4.5D}
            With FormatCommand.Options.PageSetup.PageMargins
                .Top = margins(0) : .Bottom = margins(1) : .Left = margins(2) : .Right = margins(3)
            End With
            dialog.LoadOptions()
            Assert.Equal(margins, PageMargins())
            Dim boxes As List(Of NumericUpDown) = Nested(Of NumericUpDown)(dialog)
            For Each margin In margins
                boxes.Single(Function(box) box.Value = margin).Value = margin + 10
            Next
            Assert.Equal(margins.Select(Function(margin) margin + 10), PageMargins())
        End Using
    End Sub

    ' Switching the Options dialog's margin unit from centimetres to inches converts each margin, one over 5 cm too.
    <Fact>
    Public Sub SwitchingTheMarginUnitToInchesConvertsEachMargin()
        FormatCommand.Options = New DocumentPropertySync()
        FormatCommand.Messages = New VScodePrint.clsMessages()
        Using timer As Timer = StartClosingModalForms(), dialog As New PrintSettingsForm()
            FillOptionsDialog(dialog)
            With FormatCommand.Options.PageSetup.PageMargins
                .Top = 6 : .Bottom = 7 : .Left = 8 : .Right = 9 : .Unit = StringTable.ReadString(32393)
            End With
            LoadOptionsAsTheDialogsLoadDoes(dialog)
            dialog.ColorNameCombo.SelectedIndex = 0     ' inches
            Assert.Equal({6 * 0.394D, 7 * 0.394D, 8 * 0.394D, 9 * 0.394D}, PageMargins())
        End Using
    End Sub

    ' A margin stored at the top of its box's range (20) loads into the Options dialog, and the load goes on past the margins.
    <Fact>
    Public Sub MarginsAtTheTopOfTheirRangeLoadAndTheDialogLoadGoesOn()
        FormatCommand.Options = New DocumentPropertySync()
        FormatCommand.Messages = New VScodePrint.clsMessages()
        Using timer As Timer = StartClosingModalForms(), dialog As New PrintSettingsForm()
            FillOptionsDialog(dialog)
            With FormatCommand.Options.PageSetup.PageMargins
                .Top = 20 : .Bottom = 20 : .Left = 20 : .Right = 20
            End With
            FormatCommand.Options.LineNumbering.Enabled = Not dialog.IncludeHeadersCheckBox.Checked
            LoadOptionsAsTheDialogsLoadDoes(dialog)
            Assert.Equal({20D, 20D, 20D, 20D}, PageMargins())
            Assert.Equal(FormatCommand.Options.LineNumbering.Enabled, dialog.IncludeHeadersCheckBox.Checked)
        End Using
    End Sub

    ' The size the Options dialog stored (actual size, as its size buttons store it) is the one it shows when opened again.
    <Fact>
    Public Sub TheOptionsDialogShowsTheStoredActualSize()
        FormatCommand.Options = New DocumentPropertySync()
        FormatCommand.Messages = New VScodePrint.clsMessages()
        FormatCommand.Options.PageSetup.SizeMode = FormatCommand.MeasureUnit.ActualSize
        Using timer As Timer = StartClosingModalForms(), dialog As New PrintSettingsForm()
            FillOptionsDialog(dialog)
            Assert.True(dialog.ActualSizeRadioButton.Checked)
        End Using
    End Sub

    ' A font chosen in the Options dialog while no font item is selected renames nothing, in colour mode 2 and in the others.
    <Fact>
    Public Sub ChoosingAFontWithNoFontItemSelectedRenamesNothing()
        FormatCommand.Options = New DocumentPropertySync()
        FormatCommand.Messages = New VScodePrint.clsMessages()
        Using timer As Timer = StartClosingModalForms(), dialog As New PrintSettingsForm()
            FillOptionsDialog(dialog)
            For Each mode In {enColorUsing.Log, enColorUsing.CUSTOM_FONTS_AND_COLORS}
                FormatCommand.Options.Fonts.ColorUsing = mode
                dialog.FontItemList.SelectedIndex = -1
                dialog.EncodingComboBox.Items.Add(Drawing.FontFamily.GenericMonospace.Name)
                Assert.Null(Record.Exception(Sub() dialog.EncodingComboBox.SelectedIndex = dialog.EncodingComboBox.Items.Count - 1))
            Next
        End Using
    End Sub

    ' The page margins the settings hold, in the order top, bottom, left, right.
    Private Shared Function PageMargins() As Decimal()
        With FormatCommand.Options.PageSetup.PageMargins
            Return {.Top, .Bottom, .Left, .Right}
        End With
    End Function

    ' The controls of one kind on a form, through the nested containers.
    Private Shared Function Nested(Of T As Control)(ByVal parent As Control) As List(Of T)
        Dim found As New List(Of T)
        For Each c As Control In parent.Controls
            If TypeOf c Is T Then found.Add(CType(c, T))
            found.AddRange(Nested(Of T)(c))
        Next
        Return found
    End Function

    ' The controls lying outside their parent or over a sibling, through the nested containers.
    Private Shared Function Faults(ByVal parent As Control, ByVal overlay As Control) As List(Of String)
        Dim found As New List(Of String)
        parent.PerformLayout()   ' as showing the form does
        If TypeOf parent Is TabControl Then Dim handle = parent.Handle ' its pages take their size then
        Dim kids As New List(Of Control)
        For Each c As Control In parent.Controls
            If c IsNot overlay Then kids.Add(c)
        Next
        For i = 0 To kids.Count - 1
            If Not parent.ClientRectangle.Contains(kids(i).Bounds) Then found.Add(parent.Name & ">" & kids(i).Name)
            For j = i + 1 To kids.Count - 1
                If Not TypeOf parent Is TabControl AndAlso kids(i).Bounds.IntersectsWith(kids(j).Bounds) Then
                    found.Add(parent.Name & ">" & kids(i).Name & "/" & kids(j).Name)
                End If
            Next
            If TypeOf kids(i) Is Panel OrElse TypeOf kids(i) Is GroupBox OrElse TypeOf kids(i) Is TabControl OrElse
                TypeOf kids(i) Is SplitContainer Then found.AddRange(Faults(kids(i), overlay))
        Next
        Return found
    End Function

End Class
