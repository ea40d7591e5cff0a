Imports System
Imports System.Diagnostics

Namespace MessageComposer
''' <summary>
'''   A class for tracing.
''' </summary>
Friend Class TraceLogger
    Implements IDisposable

#Region "Members"
    ''' <summary>
    '''   Refers to a general BooleanSwitch.
    ''' </summary>
    Private generalSwitch As BooleanSwitch
    ''' <summary>
    '''   The global trace switch for this application.
    ''' </summary>
    Private levelSwitch As TraceSwitch
    ''' <summary>
    '''   The method being traced.
    ''' </summary>
    Private methodName As String
    ''' <summary>
    '''   The thread that the method is being run on.
    ''' </summary>
    Private threadName As String
    ''' <summary>
    '''   The last message.
    ''' </summary>
    Private lastMessage As String

    ''' <summary>
    '''   The listener that writes the log file.
    ''' </summary>
    Private listener As TextWriterTraceListener
#End Region

#Region "Constructor"
    ''' <summary>
    '''   Create the TraceListener and the switches.
    ''' </summary>
    Friend Sub New()
        ' The log goes to the temp folder under the assembly name, for example MyApp.log. Only
        ' this class writes to this listener.
        listener = New TextWriterTraceListener(System.IO.Path.Combine(System.IO.Path.GetTempPath(), MyModule.Application.Info.AssemblyName & ".log"))

        ' The switch starts from any configured BoolSwitch setting, and is off if none is set.
        generalSwitch = New BooleanSwitch("BoolSwitch", "General purpose boolean switch")
        levelSwitch = New TraceSwitch("TraceLevelSwitch", "Trace level switch")
    End Sub

    Friend Sub Log(ByVal method As String, ByVal thread As String, Optional ByVal messageText As String = "")
        ' The method and thread are kept for every later WriteMessage and Message call until Log
        ' is called again.
        Me.methodName = method
        Me.threadName = thread
        Me.lastMessage = messageText

        Me.WriteMessage(messageText)
    End Sub

#End Region

#Region "Properties"
    ''' <summary>
    '''   Sets whether tracing is enabled.
    ''' </summary> 
    Public WriteOnly Property Enabled() As Boolean
        Set(ByVal value As Boolean)
            Me.generalSwitch.Enabled = value
        End Set
    End Property

    ''' <summary>
    '''   Get or sets the value of the last message.
    ''' </summary>
    Public Property Message() As String
        Get
            Return lastMessage
        End Get
        Set(ByVal value As String)
            lastMessage = value
            WriteMessage(Message)
        End Set
    End Property
#End Region

#Region "Methods"
    ''' <summary>
    '''   Log a message.
    ''' </summary>
    ''' <param name="text">The message to write.</param>
    Friend Sub WriteMessage(ByVal text As String)
        ' The text is kept as the last message even while tracing is off.
        Me.lastMessage = text
        If Me.generalSwitch.Enabled Then
            ' Each line reads as "time - method - thread - text".
            Me.listener.WriteLine(Now & " - " & Me.methodName & " - " & Me.threadName & " - " & text)
        End If

    End Sub
#End Region

#Region "Implement the IDisposable interface"
    ''' <summary>
    '''   Dispose the TraceListener. Other classes must call Dispose().
    ''' </summary>
    ''' <param name="disposing">True if disposing; false if not disposing.</param>
    Protected Overridable Sub Dispose(ByVal disposing As Boolean)
        If disposing Then
            ' Clearing the field makes a second Dispose do nothing. Close also flushes any pending
            ' output to the file.
            If listener IsNot Nothing Then
                listener.Close()
                listener.Dispose()
                listener = Nothing
            End If
        End If
    End Sub

    ''' <summary>
    '''   Dispose the TraceListener.
    ''' </summary>
    Public Sub Dispose() Implements IDisposable.Dispose
        Me.Dispose(True)
        GC.SuppressFinalize(Me)
    End Sub
#End Region

End Class
End Namespace
