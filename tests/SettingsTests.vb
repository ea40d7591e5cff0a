' The settings file as the Options dialog's OK saves it (DocumentPropertySync.SaveSettingsFile).
Public Class SettingsTests

    ' Section names are hidden paths: a marker names only the document's root, so the file's root is the section
    ' looked at. A full LoadPrintSettings stops here at hidden default numbers (README).
    <Fact>
    Public Sub OptionsOkSavesTheExtensionListCleanedWhereTheLoadReadsIt()
        Dim folder As String = IO.Path.Combine(IO.Path.GetTempPath(), "settings-" & Guid.NewGuid().ToString("N"))
        Dim previous As String = Environment.CurrentDirectory
        IO.Directory.CreateDirectory(folder)
        Environment.CurrentDirectory = folder
        Try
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
        Finally
            Environment.CurrentDirectory = previous
            IO.Directory.Delete(folder, True)
        End Try
    End Sub

    ' Restoring the options (RestoreOptionsForm's Apply) from a file that is not a settings file writes nothing: the
    ' dialog stays open instead of closing with OK, on which the Options dialog reloads and reports a restore.
    <Fact>
    Public Sub RestoreFromAFileThatIsNotASettingsFileKeepsTheDialogOpen()
        Dim folder As String = IO.Path.Combine(IO.Path.GetTempPath(), "restore-" & Guid.NewGuid().ToString("N"))
        Dim previous As String = Environment.CurrentDirectory
        IO.Directory.CreateDirectory(folder)
        Environment.CurrentDirectory = folder
        Try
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
        Finally
            Environment.CurrentDirectory = previous
            IO.Directory.Delete(folder, True)
        End Try
    End Sub

End Class
