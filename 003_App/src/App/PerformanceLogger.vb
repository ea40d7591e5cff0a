' Times a piece of work with a per-instance Stopwatch and, when the TimerSwitchBool switch is
' enabled, appends the elapsed time and three caller labels as one line to a log file in the temp
' folder. StartTiming must come before StopAndLog, which resets the stopwatch so the instance can
' be reused. The switches are Shared, so each new instance replaces them for all instances.
Namespace App
Friend Class PerformanceLogger
    Private sw As New Stopwatch
#Region "TraceSwitcher"
    '開始・停止
    '  0 コンソールに書く
    '  1 コンソールに書かない
    Shared boolSw As BooleanSwitch
    Shared traceSw As TraceSwitch
    Private tlEx As New TextWriterTraceListener(IO.Path.Combine(
    IO.Path.GetTempPath, My.Application.Info.AssemblyName & ".TimerSwitch.external.log"))

    Friend Sub New()
        Trace.AutoFlush = True
        ' BooleanSwitch reads its setting by name from the application configuration and stays
        ' disabled when none is given, so nothing is logged by default.
        boolSw = New BooleanSwitch("TimerSwitchBool", "TraceSwitch switch")
        traceSw = New TraceSwitch("TimerSwitchTrace", "TraceSwitch switch")
    End Sub

    Private Sub TimerSwitch(str As String)
        'BooleanSwitchが有効な場合は、stream開く
        Dim stream As IO.StreamWriter = Nothing
        ' The file is reopened in append mode for each entry and closed in Finally; a write
        ' failure shows a message box instead of propagating to the caller.
        If boolSw.Enabled Then
            Try
                stream = IO.File.AppendText(IO.Path.Combine(
                IO.Path.GetTempPath, My.Application.Info.AssemblyName & ".TimerSwitch.external.log"))
                stream.WriteLine(Now() & "," & str)
                stream.Flush()
            Catch ex As Exception
                MsgBox("e.name=" & ex.Message, MsgBoxStyle.MsgBoxSetForeground)
            Finally
                If Not stream Is Nothing Then
                    'stream閉じる
                    stream.Close()
                End If
            End Try

        End If
    End Sub

    Sub StartTiming()
        'スタート
        sw.Start()
    End Sub
    Sub StopAndLog(Act As String, Mtd As String, Level As String)
        'ストップ
        sw.Stop()
        'エレブタイムをフォーマットしてログに出力
        Dim log As String = String.Format("経過時間:{0:00}:{1:00}:{2:00}.{3:00}" & vbCrLf &
                                          "     言語：{4}" & vbCrLf &
                                          "     手法：{5}" & vbCrLf &
                                          "     元号：{6}",
                                          sw.Elapsed.Hours,
                                          sw.Elapsed.Minutes,
                                          sw.Elapsed.Seconds,
                                          sw.Elapsed.Milliseconds \ 10,
                                          Act,
                                          Mtd,
                                          Level)
        TimerSwitch(log)
        sw.Reset()
    End Sub
#End Region 'タイマートレース
End Class
End Namespace
