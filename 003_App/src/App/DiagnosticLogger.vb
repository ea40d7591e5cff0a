Imports System
Imports System.Diagnostics
Imports System.IO


Namespace App
''' <summary>
''' класс осуществляет трассировку по ходу выполнения любого записываемого
''' модуля - обычно нужно при отладке записываемого скрипта,для записи на диск
''' ничего не требуется - там другая "трассируемость"
''' </summary>
Friend Class DiagnosticLogger
    ''' <summary>
    ''' These fields are Shared, so all instances share one switch, one module context and one log
    ''' path; constructing a second logger replaces them for every caller.
    ''' </summary>
    Private Shared bSwitch As BooleanSwitch
    Private Shared ts As TraceSwitch

    Private Shared sModuleName As String
    Private Shared sProcedureName As String
    Private Shared sLastString As String
    Private Shared fs As FileStream

    Friend Sub New()
        bSwitch = New BooleanSwitch(StringTable.ReadString(38648), StringTable.ReadString(38669))
        ts = New TraceSwitch(StringTable.ReadString(38754), StringTable.ReadString(38779))
        ' The per-run file name includes the current tick count, so each construction starts a new
        ' file in the temporary folder instead of appending to an earlier run's file.
        FormatCommand.TraceFilePath = Path.Combine(Path.GetTempPath(), My.Application.Info.AssemblyName &
            String.Format(StringTable.ReadString(39099), Now.Ticks))
    End Sub

    Friend Sub WriteEntry(ByVal NModuleName As String, ByVal NProcedureName As String, ByVal NLastString As String)
        '---This subroutine used to write out trace information to a logfile
        WriteToFile(String.Format(StringTable.ReadString(39026), Now.ToString, NModuleName, NProcedureName,
                  NLastString))
    End Sub

    ''' <summary>
    ''' основной метод записи строки в файл
    ''' </summary>
    ''' <param name="NLine">строка записи</param>
    Friend Sub WriteToFile(ByVal NLine As String)
        '---This subroutine used to write out trace information to a logfile
        Dim sw As StreamWriter = Nothing

        ' A failure to open or write is caught here, so tracing never interrupts the caller; that
        ' line is simply lost.
        Try
            ' FileMode.Append creates the file if it is missing, and the file is reopened for
            ' every line, so no handle stays open between calls.
            fs = New FileStream(FormatCommand.TraceFilePath, FileMode.Append, FileAccess.Write)
            sw = New StreamWriter(fs)
            sw.BaseStream.Seek(0, SeekOrigin.End)       'встаем в конец потока
            sw.WriteLine(NLine)
            sw.Flush()
            sw.Close()

        Catch ex As Exception           'пока для проверки

        Finally
            If sw IsNot Nothing Then
                sw.Close()
            End If
        End Try
    End Sub

    Friend Property Enabled() As Boolean
        Get
            Return bSwitch.Enabled
        End Get
        Set(ByVal value As Boolean)
            bSwitch.Enabled = value
        End Set
    End Property

    ''' <summary>
    ''' ставим начало трассируемого блока - производится запись полных имен + главная строка
    ''' </summary>
    ''' <param name="NModuleNameShort">Имя элемента</param>
    ''' <param name="NModuleNameLong">Название файла</param>
    ''' <param name="NLastString">текст основного сообщения</param>
    Friend Sub BeginAction(ByVal NModuleNameShort As String, ByVal NModuleNameLong As String,
                     Optional ByVal NLastString As String = "")
        ' This context prefixes every later LogStep, LogEnd and AppendLog line until Reset or the
        ' next BeginAction.
        sModuleName = NModuleNameShort
        sProcedureName = NModuleNameLong
        sLastString = NLastString

        'если в параметре пустая строка, то останется пустая строка
        AppendLog(NLastString)
    End Sub

    Friend Sub Reset()
        sModuleName = ""
        sProcedureName = ""
        sLastString = ""
    End Sub

    ''' <summary>
    ''' Closes a traced block: the names become the context and the text is written as its end line.
    ''' </summary>
    Friend Sub Leave(ByVal NModuleNameShort As String, ByVal NModuleNameLong As String, ByVal NLastString As String)
        sModuleName = NModuleNameShort
        sProcedureName = NModuleNameLong
        LogEnd(NLastString)
    End Sub

    ''' <summary>
    ''' The procedure named by the last BeginAction, for error reports.
    ''' </summary>
    Friend ReadOnly Property ProcedureName() As String
        Get
            Return sProcedureName
        End Get
    End Property

    ''' <summary>
    ''' пишем в файл отстуцп + строка
    ''' </summary>
    ''' <param name="NLastString">Строка записи</param>
    Friend Sub LogStep(ByVal NLastString As String)
        ' This writes only while the switch is on; LogStep and LogEnd differ only in the separator
        ' placed between the two names.
        If bSwitch.Enabled Then
            AppendLog(sModuleName & StringTable.ReadString(39059) & sProcedureName & StringTable.ReadString(465) & NLastString)
        End If
    End Sub

    ''' <summary>
    ''' пишем в файл отступ + строка
    ''' </summary>
    ''' <param name="NLastString">Строка записи</param>
    Friend Sub LogEnd(ByVal NLastString As String)
        If bSwitch.Enabled Then
            AppendLog(sModuleName & StringTable.ReadString(39074) & sProcedureName & StringTable.ReadString(465) & NLastString)
        End If
    End Sub

    ''' <summary>
    ''' просто пишем строку
    ''' </summary>
    Friend Sub LogMessage(ByVal NLastString As String, ByVal AloneAppend As Boolean)
        ' The message goes to two files: the fixed-name log through AppendLog, only when enabled,
        ' and the per-run file through WriteEntry, which ignores the switch.
        AppendLog(NLastString)
        WriteEntry(sModuleName, sProcedureName, NLastString)
    End Sub

    ''' <summary>
    ''' просто пишем строку
    ''' </summary>
    Friend Sub AppendLog(ByVal NLastString As String)
        '---Used for ad hoc errors - not part of an outer Try/Catch block
        sLastString = NLastString
        Dim sw As StreamWriter = Nothing

        ' sLastString is updated even when logging is off, so LastMessage returns the latest text
        ' regardless of the switch.
        If bSwitch.Enabled Then
            Try
                ' This file name has no tick count, so every run appends to the same file.
                sw = File.AppendText(Path.Combine(Path.GetTempPath(), My.Application.Info.AssemblyName & StringTable.ReadString(28528)))
                sw.WriteLine(Now & StringTable.ReadString(465) & sModuleName & StringTable.ReadString(39089) & sProcedureName & StringTable.ReadString(39094) & NLastString)
                sw.Flush()

            Catch ex As Exception
                ' With logging enabled, a failed write shows a message box with the exception
                ' text, which interrupts the user.
                MsgBox(StringTable.ReadString(38235) & ex.Message, MsgBoxStyle.AbortRetryIgnore Or MsgBoxStyle.MsgBoxSetForeground)
            Finally
                If sw IsNot Nothing Then
                    sw.Close()
                End If
            End Try
        End If
    End Sub
    ''' <summary>
    ''' пишем в файл строку - предназначена для вставки XmlString
    ''' </summary>
    Friend Sub WriteRawLine(ByVal NLastString As String)
        '---Used for ad hoc errors - not part of an outer Try/Catch block

        Dim sw As StreamWriter = Nothing

        Try

            ' This is written regardless of the switch, to a third fixed-name file, and errors are
            ' dropped.
            sw = File.AppendText(Path.Combine(Path.GetTempPath(), My.Application.Info.AssemblyName & StringTable.ReadString(17528)))
            sw.WriteLine(NLastString)
            sw.Flush()

        Catch ex As Exception

        Finally
            If sw IsNot Nothing Then
                sw.Close()
            End If
        End Try

    End Sub

    Friend WriteOnly Property LoggingEnabled() As Boolean
        Set(ByVal value As Boolean)
            bSwitch.Enabled = value
        End Set
    End Property

    Friend Property LastMessage() As String
        Get
            Return sLastString
        End Get
        Set(ByVal value As String)
            ' Setting LastMessage also appends it to the log when logging is enabled.
            sLastString = value
            AppendLog(value)
        End Set
    End Property

End Class

End Namespace
