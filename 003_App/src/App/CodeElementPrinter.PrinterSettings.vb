' Applies the saved page setup (printer, paper, orientation and margins) to a print document and
' decides, through a licence check, whether printing is supported. ApplyPrinterSettings drives the
' work: it configures the document, then calls DetectLegacyVersion, which calls ValidateLicense,
' which calls SaveSetting. SaveSetting runs LicenseValidator2 while it is held in the Registration
' field, whose event handlers copy values into fields such as _licenseState. ValidateLicense then
' reads _licenseState back. With Option Compare Text, every "=" and "<>" string comparison here
' ignores case, including the margin-unit check and the filtered-name check.
Option Compare Text
Option Strict Off
Option Explicit On

Imports System.Drawing.Printing
Imports BelveNex.PrintPreview

Namespace App

Partial Friend Class CodeElementPrinter
    Implements IDisposable

    ''' <summary>
    ''' Writes the options into the document in a fixed order. The printer is set first because the
    ''' paper list is read for that printer. Paper, orientation and margins follow, and
    ''' DetectLegacyVersion runs before Reserved is read from IsPrintSupported. Each margin failure
    ''' falls back on its own, so one bad value does not stop the others.
    ''' </summary>
    Friend Sub ApplyPrinterSettings(document As S1PrintDocument)

        Dim sMsg As String
        Dim MarginUnit As String

        sMsg = ""

        Try
            FormatCommand.Logger.BeginAction(StringTable.ReadString(1242), StringTable.ReadString(1524), "")
            With document

                'Cerco di assegnare la stampante
                FormatCommand.Logger.LogMessage(StringTable.ReadString(1559) & Trim(FormatCommand.Options.Printer.Name), True)
                ' If the named printer cannot be assigned, the fallback name from string 1578 is
                ' used, so the paper lookup below always has a printer.
                Try
                    .Printer = Trim(FormatCommand.Options.Printer.Name)
                Catch ex As Exception

                    .Printer = StringTable.ReadString(1578)
                End Try

                ' The paper list is read once and kept in _paperSizes. Later calls reuse it even
                ' if a different printer was assigned on those calls.
                If _paperSizes Is Nothing Then
                    _paperSizes = document.PaperSizes(.Printer)
                End If

                Dim PaperFound As Boolean = False

                Dim P As PaperSize

                For Each P In _paperSizes
                    ' The option stores the raw paper number, so it is matched against RawKind.
                    ' The first match wins because of the Exit For.
                    If P.RawKind = FormatCommand.Options.PageSetup.PaperSize Then
                        PaperFound = True
                        If P.Kind = System.Drawing.Printing.PaperKind.Custom Then

                            .PaperKind = Printing.PaperKind.Custom

                            ' PaperSize reports sizes in hundredths of an inch. A custom paper of
                            ' 850 by 1100 becomes 8.5 by 11 inches.
                            .PageLayout.PageSettings.Height = New C1.C1Preview.Unit(P.Height / 100, C1.C1Preview.UnitTypeEnum.Inch)
                            .PageLayout.PageSettings.Width = New C1.C1Preview.Unit(P.Width / 100, C1.C1Preview.UnitTypeEnum.Inch)

                            FormatCommand.Logger.LogMessage(String.Format(StringTable.ReadString(1595), P.Height, P.Width), True)
                        Else
                            Try
                                FormatCommand.Logger.LogMessage(String.Format(StringTable.ReadString(1714), P.PaperName), True)
                                ' A non-custom size is assigned straight from the raw option
                                ' number. If the document rejects it, the exception is logged and
                                ' Letter is used.
                                .PaperKind = FormatCommand.Options.PageSetup.PaperSize
                                FormatCommand.Logger.LogMessage(String.Format(StringTable.ReadString(1753), .PaperKind.ToString), True)
                            Catch ex As Exception

                                FormatCommand.Logger.AppendLog(String.Format(StringTable.ReadString(1820), ex.ToString))

                                .PaperKind = Printing.PaperKind.Letter
                            End Try

                        End If
                        Exit For
                    End If

                Next

                ' When no paper matches, only a log line is written and PaperKind keeps whatever
                ' value the document already had.
                If Not PaperFound Then
                    FormatCommand.Logger.LogMessage(String.Format(StringTable.ReadString(1937), FormatCommand.Options.PageSetup.PaperSize, .Printer), True)
                End If

                FormatCommand.Logger.LogMessage(String.Format(StringTable.ReadString(2036), .PaperKind.ToString, _
                                        .PageLayout.PageSettings.Height, .PageLayout.PageSettings.Width), True)

                FormatCommand.Logger.LogMessage(StringTable.ReadString(2135) & CInt(FormatCommand.Options.PageSetup.Orientation), True)

                ' Landscape is true only when Orientation equals the Landscape member. Every other
                ' value gives portrait.
                .Landscape = (FormatCommand.Options.PageSetup.Orientation = FormatCommand.MeasureUnit.Landscape)
                FormatCommand.Logger.LogMessage(String.Format(StringTable.ReadString(2164), .Landscape), True)

                MarginUnit = FormatCommand.Options.PageSetup.PageMargins.Unit

                FormatCommand.Logger.LogMessage(StringTable.ReadString(2189) & FormatCommand.Options.PageSetup.PageMargins.Top & MarginUnit, True)

                Try

                    If MarginUnit = StringTable.ReadString(2214) Then
                        document.MarginTop = New C1.C1Preview.Unit(Convert.ToDouble(FormatCommand.Options.PageSetup.PageMargins.Top), C1.C1Preview.UnitTypeEnum.Inch)
                    Else
                        document.MarginTop = New C1.C1Preview.Unit(Convert.ToDouble(FormatCommand.Options.PageSetup.PageMargins.Top), C1.C1Preview.UnitTypeEnum.Cm)
                    End If
                Catch ex As System.Exception
                    FormatCommand.Logger.LogMessage(String.Format(StringTable.ReadString(2219), FormatCommand.Options.PageSetup.PageMargins.Top & MarginUnit, ex.ToString), True)
                    document.MarginTop = New C1.C1Preview.Unit(0, C1.C1Preview.UnitTypeEnum.Point)
                End Try

                FormatCommand.Logger.LogMessage(StringTable.ReadString(2314) & FormatCommand.Options.PageSetup.PageMargins.Bottom & MarginUnit, True)

                Try

                    If MarginUnit = StringTable.ReadString(2214) Then
                        document.MarginBottom = New C1.C1Preview.Unit(Convert.ToDouble(FormatCommand.Options.PageSetup.PageMargins.Bottom), C1.C1Preview.UnitTypeEnum.Inch)
                    Else
                        document.MarginBottom = New C1.C1Preview.Unit(Convert.ToDouble(FormatCommand.Options.PageSetup.PageMargins.Bottom), C1.C1Preview.UnitTypeEnum.Cm)
                    End If
                Catch ex As System.Exception
                    FormatCommand.Logger.LogMessage(String.Format(StringTable.ReadString(2345), FormatCommand.Options.PageSetup.PageMargins.Bottom & MarginUnit, ex.ToString), True)
                    document.MarginBottom = New C1.C1Preview.Unit(0, C1.C1Preview.UnitTypeEnum.Point)
                End Try

                FormatCommand.Logger.LogMessage(StringTable.ReadString(2446) & FormatCommand.Options.PageSetup.PageMargins.Left & MarginUnit, True)
                Try

                    If MarginUnit = StringTable.ReadString(2214) Then

                        document.MarginLeft = New C1.C1Preview.Unit(Convert.ToDouble(FormatCommand.Options.PageSetup.PageMargins.Left), C1.C1Preview.UnitTypeEnum.Inch)
                    Else
                        document.MarginLeft = New C1.C1Preview.Unit(Convert.ToDouble(FormatCommand.Options.PageSetup.PageMargins.Left), C1.C1Preview.UnitTypeEnum.Cm)
                    End If
                Catch ex As System.Exception
                    FormatCommand.Logger.LogMessage(String.Format(StringTable.ReadString(2473), FormatCommand.Options.PageSetup.PageMargins.Left & MarginUnit, ex.ToString), True)
                    document.MarginLeft = New C1.C1Preview.Unit(0, C1.C1Preview.UnitTypeEnum.Point)
                End Try

                FormatCommand.Logger.LogMessage(StringTable.ReadString(2570) & FormatCommand.Options.PageSetup.PageMargins.Right & MarginUnit, True)

                Try

                    If MarginUnit = StringTable.ReadString(2214) Then
                        document.MarginRight = New C1.C1Preview.Unit(Convert.ToDouble(FormatCommand.Options.PageSetup.PageMargins.Right), C1.C1Preview.UnitTypeEnum.Inch)
                    Else
                        document.MarginRight = New C1.C1Preview.Unit(Convert.ToDouble(FormatCommand.Options.PageSetup.PageMargins.Right), C1.C1Preview.UnitTypeEnum.Cm)
                    End If
                Catch ex As Exception
                    ' Same fallback as the other margins, except that the zero margin is set
                    ' before the failure is logged.
                    document.MarginRight = New C1.C1Preview.Unit(0, C1.C1Preview.UnitTypeEnum.Point)
                    FormatCommand.Logger.LogMessage(String.Format(StringTable.ReadString(2599), FormatCommand.Options.PageSetup.PageMargins.Right & MarginUnit, ex.ToString), True)
                End Try

                ' Must run before the next line, because it updates IsPrintSupported, which
                ' Reserved is derived from.
                DetectLegacyVersion()

                document.Reserved = Not FormatCommand.IsPrintSupported

                FormatCommand.Logger.AppendLog(StringTable.ReadString(2698))
            End With

        Catch ex As ArithmeticException

        Catch ex As Exception

            ' An ArithmeticException ends the method without any log entry. Any other exception is
            ' logged with sMsg, which is still empty at this point.
            FormatCommand.LogError(ex, sMsg)

        End Try
    End Sub

    ''' <summary>
    ''' Only raises the shared cancel flag; whatever reads FormatCommand.CancelRequested acts on it.
    ''' </summary>
    Private Sub RequestCancel()
        FormatCommand.CancelRequested = True
    End Sub

    ''' <summary>
    ''' While Registration holds the new validator, any event it raises during ValidateKey reaches
    ''' the Handles methods below and fills _licenseState and the other fields. Setting the field
    ''' back to Nothing unhooks those handlers.
    ''' </summary>
    Private Sub SaveSetting(userName As String, serialNumber As String)
        Dim validator = New LicenseValidator
        Registration = New LicenseValidator2
        Registration.ValidateKey(userName, serialNumber)
        Registration = Nothing
    End Sub

    ''' <summary>
    ''' Sets IsPrintSupported from the stored user name, key and upgrade code. An empty key leaves
    ''' the flag unchanged. A Valid result enables printing only when the host version starts with
    ''' one of four prefixes. ValidSection needs a non-empty upgrade code and a successful
    ''' TryMatchSection, and then checks one prefix; a failed match leaves the flag as it was. Any
    ''' other result clears the flag.
    ''' </summary>
    Private Sub DetectLegacyVersion()
        Dim c As ValidationConstants.ResultCode

        Dim sField As String
        Dim sGetInfoDefault As String
        Dim sCategoriaStampante As String

        sField = ""
        sGetInfoDefault = ""

        sField = Trim(FormatCommand.Options.Shading.User)
        sGetInfoDefault = Trim(FormatCommand.Options.Shading.Key)
        sCategoriaStampante = Trim(FormatCommand.Options.Shading.UpgradeCode)

        Dim Errore As ValidationConstants.ResultCode

        If sGetInfoDefault <> "" Then

            c = ValidateLicense(sField, sGetInfoDefault)

            Select Case c
                Case ValidationConstants.ResultCode.Valid
                    If (FormatCommand.Dte.Version.StartsWith(StringTable.ReadString(2737)) Or FormatCommand.Dte.Version.StartsWith(StringTable.ReadString(2740)) Or FormatCommand.Dte.Version.StartsWith(StringTable.ReadString(2745)) Or FormatCommand.Dte.Version.StartsWith(StringTable.ReadString(2750))) Then
                        FormatCommand.IsPrintSupported = True
                    Else
                        FormatCommand.IsPrintSupported = False
                    End If
                Case ValidationConstants.ResultCode.ValidSection
                    If sCategoriaStampante = "" Then
                    Else
                        If TryMatchSection(sField, Trim(sCategoriaStampante), Errore) Then
                            If FormatCommand.Dte.Version.StartsWith(StringTable.ReadString(2755)) Then
                                FormatCommand.IsPrintSupported = True
                            Else
                                FormatCommand.IsPrintSupported = False
                            End If
                        End If

                    End If

                Case Else
                    FormatCommand.IsPrintSupported = False
            End Select

        End If

    End Sub

    ''' <summary>
    ''' The licence check of this class, in the shape of AboutForm.DecodeSerialNumber: the name and
    ''' serial go through LicenseValidator2 (SaveSetting), and its status is returned only when the
    ''' name is not a filtered one and the serial's version part matches this version. Otherwise 0.
    ''' </summary>
    Private Function ValidateLicense(ByVal userName As String, ByVal serialNumber As String) As ValidationConstants.ResultCode
        Dim nameMatches As Boolean = False
        Dim filters() As String = FormatCommand.GetDefaultFilters()
        Dim parts() As String
        Dim major As Integer
        Dim minor As Integer
        ' Reset so the result depends only on what the validator reports during SaveSetting, not
        ' on a previous call.
        _licenseState = 0
        SaveSetting(userName, serialNumber)
        ' Each filter entry is decrypted with the shared key, salt and vector, then compared with
        ' the user name, ignoring case.
        For i As Integer = 0 To filters.Length - 1
            If AesDecryptor.DecryptString(filters(i), FormatCommand.KeyBytes, FormatCommand.CipherSalt, FormatCommand.CipherVector) = userName Then nameMatches = True
        Next
        If nameMatches Then Return 0
        If serialNumber Is Nothing Then Return 0
        parts = serialNumber.Split("-"c)
        ' The serial must split on "-" into exactly five parts, and the third part must be four
        ' characters long.
        If parts.Length <> 5 OrElse parts(2).Length <> 4 Then Return 0
        ' Each pair of characters in the third part is read as hex and divided by 8, and CInt
        ' rounds the result. For example, "1018" gives 16/8 = 2 and 24/8 = 3, so version 2.3.
        ' Non-hex text throws here, and the exception travels up to ApplyPrinterSettings, which
        ' logs it.
        major = CInt(Integer.Parse(parts(2).Substring(0, 2), System.Globalization.NumberStyles.HexNumber) / 8)
        minor = CInt(Integer.Parse(parts(2).Substring(2), System.Globalization.NumberStyles.HexNumber) / 8)
        If major = My.Application.Info.Version.Major And minor = My.Application.Info.Version.Minor Then
            Return _licenseState
        End If
        Return 0
    End Function

    ''' <summary>
    ''' Walks the tree depth-first and adds one to enabledCount for each enabled node whose caption
    ''' is not string 2787. The caller supplies the starting count. If reading a node's Tag fails,
    ''' the error is logged and that node's children are not visited. Each call, including each
    ''' recursive call, starts its own logger action.
    ''' </summary>
    Private Sub CountEnabledNodes(parentNode As TreeNode, ByRef enabledCount As Integer) 'Controllo gestione della TreeView
        Dim c = ""
        Try
            FormatCommand.Logger.BeginAction(StringTable.ReadString(1242), StringTable.ReadString(2760), "")
            Dim nodeInfo As FormatCommand.ControlProperties = CType(parentNode.Tag, FormatCommand.ControlProperties)

            If nodeInfo.Enabled And nodeInfo.Caption <> StringTable.ReadString(2787) Then
                enabledCount += 1
            End If
            For Each childNode As TreeNode In parentNode.Nodes
                CountEnabledNodes(childNode, enabledCount)
            Next

        Catch ex As Exception
            FormatCommand.LogError(ex, c)
        End Try
    End Sub

    ''' <summary>
    ''' Validator callbacks only store what they receive: the user value goes to _lastSolutionName.
    ''' </summary>
    Private Sub SetPrinterName(ByRef value As String) Handles Registration.UserChanged
        _lastSolutionName = value
    End Sub

    ''' <summary>
    ''' This is how ValidateLicense receives the status it returns.
    ''' </summary>
    Private Sub SetPageUnit(ByRef value As ValidationConstants.ResultCode) Handles Registration.ProductCodeChanged
        _licenseState = value
    End Sub

    ''' <summary>
    ''' The key value reported by the validator is kept in _lastProjectName.
    ''' </summary>
    Private Sub SetSettingsKey(ByRef value As String) Handles Registration.KeyChanged
        _lastProjectName = value
    End Sub

    ''' <summary>
    ''' The version value reported by the validator is stored in _scale.
    ''' </summary>
    Private Sub SetScale(ByRef value As System.Int16) Handles Registration.VersionChanged
        _scale = value
    End Sub

    ''' <summary>
    ''' Closes the progress and preview windows this class created; repeat calls do nothing.
    ''' </summary>
    Private Sub ReleaseResources(ByVal disposing As Boolean)
        ' Logger and Preview are released only on an explicit Dispose. They are set to Nothing
        ' afterwards, so later code sees them as absent.
        If Not _isDisposed Then
            If disposing Then
                If Logger IsNot Nothing Then Logger.Dispose()
                Logger = Nothing
                If Preview IsNot Nothing Then Preview.Dispose()
                Preview = Nothing
            End If
        End If
        ' Set on every path, so a second call skips all the releasing.
        _isDisposed = True
    End Sub

    ''' <summary>
    ''' Releases the resources and then calls GC.SuppressFinalize, so the garbage collector does not
    ''' finalize this object again.
    ''' </summary>
    Friend Sub Dispose() Implements IDisposable.Dispose
        ReleaseResources(True)
        GC.SuppressFinalize(Me)
    End Sub
End Class
End Namespace
