Namespace VScodePrint

    ''' <summary>
    ''' A borderless form that Connect keeps open only to receive SystemColorsChanged.
    ''' </summary>
    Public Class ColorWatcherForm
        Inherits Form
    End Class

End Namespace
