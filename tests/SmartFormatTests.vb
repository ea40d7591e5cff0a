' Smart format (FormatRunner.RunFormatCommand, as HandleCommand runs it) on a copy of the sample solution through the host stand-in.
Public Class SmartFormatTests

    ''' <summary>
    ''' Each test instance gets its own temp folder name. Host's copy creates the folder, and each
    ''' test deletes it in Finally, so a test leaves nothing behind.
    ''' </summary>
    Private ReadOnly _dir As String = IO.Path.Combine(IO.Path.GetTempPath(), "smartformat-" & Guid.NewGuid().ToString("N"))

    ' A copy of the sample, with the lines of one file knocked out of their indentation.
    Private Function Host(file As String, ParamArray lines() As String) As VsHost.HostDte
        ' Host must run first in each test. It fills _dir with the sample, overwrites the named
        ' file with the given lines, and then points FormatCommand's shared Dte, Messages and
        ' Options at fresh objects that the format run reads.
        My.Computer.FileSystem.CopyDirectory(IO.Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "Sample"), _dir)
        IO.File.WriteAllLines(IO.Path.Combine(_dir, file), lines)
        Dim dte As New VsHost.HostDte(IO.Path.Combine(_dir, "Sample.sln"))
        FormatCommand.Dte = dte
        FormatCommand.Messages = New VScodePrint.clsMessages()
        FormatCommand.Options = New DocumentPropertySync()
        FormatCommand.Options.SmartFormat.Label = ".vb"
        Return dte
    End Function

    ''' <summary>
    ''' Descends one name at a time from the first project's items, so Item(dte, "My Project",
    ''' "AssemblyInfo.vb") reaches a file inside a folder.
    ''' </summary>
    Private Function Item(dte As VsHost.HostDte, ParamArray path() As String) As EnvDTE.ProjectItem
        Dim items As EnvDTE.ProjectItems = dte.Solution.Projects.Item(1).ProjectItems
        Dim found As EnvDTE.ProjectItem = Nothing
        For Each name As String In path
            found = items.Item(name)
            items = found.ProjectItems
        Next
        Return found
    End Function

    <Fact>
    Public Sub ProjectSmartFormatFormatsAFileInAFolder()
        ' Only the third line is indented, and Greeter.vb is the file activated, so the project
        ' scope has to reach into the My Project folder to fix it.
        Dim dte = Host("VbLib/My Project/AssemblyInfo.vb", "Imports System.Reflection", "", "    <Assembly: AssemblyTitle(""VbLib"")>")
        Try
            Item(dte, "Greeter.vb").Open(EnvDTE.Constants.vsViewKindCode).Activate()
            FormatCommand.Options.CollapseSettings.PrintWhat = FormatCommand.PrintTag.CurrentProject
            FormatRunner.RunFormatCommand()
            Assert.Equal("<Assembly: AssemblyTitle(""VbLib"")>", IO.File.ReadAllLines(IO.Path.Combine(_dir, "VbLib/My Project/AssemblyInfo.vb"))(2))
        Finally
            IO.Directory.Delete(_dir, True)
        End Try
    End Sub

    <Fact>
    Public Sub NamespaceSmartFormatChangesOnlyThatNamespace()
        Dim dte = Host("VbLib/Shapes.vb",
            "Namespace Shapes", "Public Module Area", "End Module", "End Namespace",
            "Namespace Other", "Public Module Volume", "End Module", "End Namespace")
        Try
            Item(dte, "Shapes.vb").Open(EnvDTE.Constants.vsViewKindCode).Activate()
            ' The caret goes to Public Module Area, inside Namespace Shapes, which is the
            ' namespace the current-namespace scope takes.
            CType(dte.ActiveDocument.Selection, EnvDTE.TextSelection).MoveToLineAndOffset(2, 1)
            FormatCommand.Options.CollapseSettings.PrintWhat = FormatCommand.PrintTag.CurrentNamespace
            FormatRunner.RunFormatCommand()
            Dim text As EnvDTE.TextDocument = CType(dte.ActiveDocument.Object("TEXT"), EnvDTE.TextDocument)
            ' Only the Shapes block gains four spaces of indentation, and the Other block stays as
            ' written. TrimEnd drops trailing line breaks.
            Assert.Equal(String.Join(Environment.NewLine,
                "Namespace Shapes", "    Public Module Area", "    End Module", "End Namespace",
                "Namespace Other", "Public Module Volume", "End Module", "End Namespace"),
                text.StartPoint.CreateEditPoint().GetText(text.EndPoint).TrimEnd())
        Finally
            IO.Directory.Delete(_dir, True)
        End Try
    End Sub

End Class
