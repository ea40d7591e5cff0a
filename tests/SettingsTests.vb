' The settings file as the Options dialog's OK saves it (DocumentPropertySync.SaveSettingsFile).
Public Class SettingsTests

    ' Section names are hidden paths: a marker names only the document's root, so the file's root is the section
    ' looked at. A full LoadPrintSettings stops here at hidden default numbers (README).
    <Fact>
    Public Sub OptionsOkSavesTheExtensionListCleanedWhereTheLoadReadsIt()
        InATempFolder(Sub(folder)
            Dim file As String = FormatCommand.BuildAppDataFolderPath()
            IO.File.WriteAllText(file, "<" & StringTable.ReadString(29966) & "/>")
            FormatCommand.PageDocument = New Xml.XmlDocument()
            FormatCommand.PageDocument.Load(file)
            FormatCommand.Messages = New VScodePrint.clsMessages()
            FormatCommand.Options = New DocumentPropertySync()
            With FormatCommand.Options
                ' What a load leaves behind.
                .Entries = New FormatCommand.ElementFormat(15) {}
                .IsDirty = True
                .ExcludePatterns = ""
                .SmartFormat.Label = ".vb" & StringTable.ReadString(3272) & ".cs" & StringTable.ReadString(10511)
                .SaveSettingsFile(StringTable.ReadString(25959), "")
            End With

            FormatCommand.PageDocument = New Xml.XmlDocument()
            FormatCommand.PageDocument.Load(file)
            Assert.Equal(".vb" & StringTable.ReadString(12872) & ".cs",
                         FormatCommand.Options.ReadAttributeValue(StringTable.ReadString(29966), StringTable.ReadString(36089), ""))
        End Sub)
    End Sub

    ' Restoring the options (RestoreOptionsForm's Apply) from a file that is not a settings file writes nothing: the
    ' dialog stays open instead of closing with OK, on which the Options dialog reloads and reports a restore.
    <Fact>
    Public Sub RestoreFromAFileThatIsNotASettingsFileKeepsTheDialogOpen()
        InATempFolder(Sub(folder)
            FormatCommand.Messages = New VScodePrint.clsMessages()
            Dim notes As String = IO.Path.Combine(folder, "notes.txt")
            IO.File.WriteAllText(notes, "notes")
            ' The add-in's messages are modal forms; the timer ticks in their message loop and closes each one.
            Using timer As Timer = StartClosingModalForms(), dialog As New RestoreOptionsForm()
                dialog.Show()
                CType(dialog.Controls.Find("chkDefaultOptions", True)(0), CheckBox).Checked = False
                dialog.Controls.Find("txtFilename", True)(0).Text = notes
                dialog.ApplyButton.PerformClick()
                Assert.Equal(DialogResult.None, dialog.DialogResult)
            End Using
        End Sub)
    End Sub

    ' Restoring (the Options dialog's restore button) settings the program saved in centimetres keeps their unit and
    ' margins: the reload fills the unit and margin boxes without their handlers converting and writing them back.
    ' The load here stops before the margins (README), so the settings keep the ones saved.
    <Fact>
    Public Sub RestoringCentimetreSettingsKeepsTheirMargins()
        InATempFolder(Sub(folder)
            Dim saved As String = IO.Path.Combine(folder, "saved.xml")
            ' The timer applies the restore dialog to the saved file and closes every other modal form. Mono closes a modal
            ' form as soon as a button gives it a result, before the button's Click runs, so Apply's own Click gives it.
            Using timer As New Timer With {.Interval = 200}
                AddHandler timer.Tick, Sub()
                                           For Each form As Form In New List(Of Form)(Application.OpenForms.Cast(Of Form))
                                               If TypeOf form Is RestoreOptionsForm Then
                                                   CType(form.Controls.Find("chkDefaultOptions", True)(0), CheckBox).Checked = False
                                                   form.Controls.Find("txtFilename", True)(0).Text = saved
                                                   CType(form, RestoreOptionsForm).ApplyButton.DialogResult = DialogResult.None
                                                   form.BeginInvoke(New Action(AddressOf CType(form, RestoreOptionsForm).ApplyButton.PerformClick))
                                               ElseIf form.Modal Then
                                                   form.Close()
                                               End If
                                           Next
                                       End Sub
                timer.Start()
                FormatCommand.Messages = New VScodePrint.clsMessages()
                FormatCommand.Options = New DocumentPropertySync()
                Dim margins As Decimal() = {3D, 4D, 2.5D, 2D}
                With FormatCommand.Options
                    .PageSetup.PageMargins.Unit = StringTable.ReadString(32393)
                    .PageSetup.PageMargins.Top = margins(0) : .PageSetup.PageMargins.Bottom = margins(1)
                    .PageSetup.PageMargins.Left = margins(2) : .PageSetup.PageMargins.Right = margins(3)
                    .Entries = New FormatCommand.ElementFormat(15) {} : .ExcludePatterns = "" : .SmartFormat.Label = "" : .IsDirty = True
                    FormatCommand.PageDocument = New Xml.XmlDocument()
                    FormatCommand.PageDocument.LoadXml("<" & StringTable.ReadString(32340) & "/>")
                    .SaveSettingsFile(StringTable.ReadString(25856), saved)
                End With
                Using dialog As New PrintSettingsForm()
                    FillOptionsDialog(dialog)
                    dialog.Show()
                    Application.DoEvents()
                    dialog.BrowseButton2.PerformClick()
                    With FormatCommand.Options.PageSetup.PageMargins
                        Assert.Equal({StringTable.ReadString(32393), margins(0), margins(1), margins(2), margins(3)}, {.Unit, .Top, .Bottom, .Left, .Right})
                    End With
                End Using
            End Using
        End Sub)
    End Sub

    ' Runs the test in a new temporary folder made the current directory, where the settings file's path leads, and
    ' afterwards restores the current directory and deletes the folder.
    Private Shared Sub InATempFolder(test As Action(Of String))
        Dim folder As String = IO.Path.Combine(IO.Path.GetTempPath(), "settings-" & Guid.NewGuid().ToString("N"))
        Dim previous As String = Environment.CurrentDirectory
        IO.Directory.CreateDirectory(folder)
        Environment.CurrentDirectory = folder
        Try
            test(folder)
        Finally
            Environment.CurrentDirectory = previous
            IO.Directory.Delete(folder, True)
        End Try
    End Sub

End Class
