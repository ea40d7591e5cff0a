' Saves every format currently on the Windows clipboard into a per-instance dictionary, then puts
' them back later as one new data object, logging each phase through FormatCommand.Logger.
' BackupClipboard must run first on the same instance, or RestoreClipboard places an empty data
' object on the clipboard.
Imports System
Imports System.Windows.Forms
Imports System.Collections.Generic

Namespace App
Friend Class ClipboardSnapshot
    ''' <summary>
    ''' Keyed by clipboard format name; filled only by BackupClipboard and read by RestoreClipboard.
    ''' </summary>
    Private oClipboardData As New Dictionary(Of String, Object)
    Private Const FormName As String = "ClipboardBackupRestore"

    Friend Function BackupClipboard() As Boolean
        FormatCommand.Logger.BeginAction(StringTable.ReadString(39132), StringTable.ReadString(39177), "")
        FormatCommand.Logger.LogStep(StringTable.ReadString(39177))
        Dim bRes As Boolean = True
        FormatCommand.Logger.AppendLog(StringTable.ReadString(39190))
        ' Clearing first keeps formats from an earlier backup out of this snapshot.
        oClipboardData.Clear()
        Try
            FormatCommand.Logger.AppendLog(StringTable.ReadString(39223))
            Dim dataObj As IDataObject = System.Windows.Forms.Clipboard.GetDataObject
            Dim strFrmt As String
            Dim CBFrmts() As String
            FormatCommand.Logger.AppendLog(StringTable.ReadString(39274))
            CBFrmts = dataObj.GetFormats
            For Each strFrmt In CBFrmts
                Try
                    FormatCommand.Logger.AppendLog(StringTable.ReadString(39303))
                    ' If reading a format fails, or Add rejects a duplicate name, the result
                    ' becomes False but the loop goes on with the other formats.
                    oClipboardData.Add(strFrmt, dataObj.GetData(strFrmt))
                Catch ex As Exception
                    bRes = False
                End Try
            Next
        Catch ex As Exception
            bRes = False
        End Try
        FormatCommand.Logger.LogEnd(StringTable.ReadString(39177))

        Return bRes
    End Function

    Friend Function RestoreClipboard() As Boolean

        FormatCommand.Logger.BeginAction(StringTable.ReadString(39132), StringTable.ReadString(37053), "")
        Dim bRes As Boolean = True
        Dim dataObj As New DataObject()
        Try

            For Each o As String In oClipboardData.Keys
                dataObj.SetData(o, oClipboardData(o))
            Next
            ' If any SetData call throws, this line is skipped and the clipboard is left
            ' unchanged.
            System.Windows.Forms.Clipboard.SetDataObject(dataObj)
        Catch ex As Exception
            bRes = False
        End Try
        FormatCommand.Logger.LogEnd(StringTable.ReadString(37053))

        Return bRes

    End Function

End Class
End Namespace
