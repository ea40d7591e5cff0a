' Checks a user's key and, when it reads as one of two licence kinds, reports the user, key,
' version and matching result code to subscribers through events. ValidateKey requires
' CheckLicense to pass, then tries the Code8896 reading before the Code8897 one, so a key accepted
' by both is reported as 8896.
Namespace App
Class LicenseValidator2

    ''' <summary>
    ''' Handlers get their arguments ByRef, so one may reassign user, key or version before later
    ''' events in the same call.
    ''' </summary>
    Friend Delegate Sub VersionHandler(ByRef Version As Int16)
    Friend Event VersionChanged As VersionHandler
    Friend Delegate Sub UserHandler(ByRef User As String)
    Friend Event UserChanged As UserHandler
    Friend Delegate Sub KeyHandler(ByRef Key As String)
    Friend Event KeyChanged As KeyHandler
    Friend Delegate Sub ProductCodeHandler(ByRef ProductCode As ValidationConstants.ResultCode)
    Friend Event ProductCodeChanged As ProductCodeHandler

    Friend Sub ValidateKey(ByVal user As String,
        ByVal key As String)

        Dim expiryDate As DateTime
        Dim validator As New LicenseValidator()
        Dim version As Short


        If Not validator.CheckLicense(key,
            user) Then

            ' A failed check, like a key matching neither kind, raises no events.
            GoTo Print
        End If

        If validator.TryReadLicense(key,
            StringTable.ReadString(71719), user,
            ValidationConstants.ResultCode.Code8896,
            expiryDate, version) Then


            RaiseEvent UserChanged(user)
            RaiseEvent KeyChanged(key)
            RaiseEvent VersionChanged(version)
            RaiseEvent ProductCodeChanged(ValidationConstants.ResultCode.Code8896)

        ElseIf validator.TryReadLicense(key,
            StringTable.ReadString(71905), user,
            ValidationConstants.ResultCode.Code8897, expiryDate,
            version) Then

            RaiseEvent UserChanged(user)
            RaiseEvent KeyChanged(key)
            RaiseEvent VersionChanged(version)
            RaiseEvent ProductCodeChanged(ValidationConstants.ResultCode.Code8897)

        End If
Print:
        validator = Nothing
    End Sub

End Class
End Namespace
