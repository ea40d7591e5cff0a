Namespace App
Friend Class LabeledText

    ''' <summary>
    ''' Neither argument is checked, so Nothing is stored as given.
    ''' </summary>
    Public Sub New(name As String, value As String)
        _name = name
        _value = value
    End Sub

    ''' <summary>
    ''' Returns the hidden value; the list shows the name only through ToString.
    ''' </summary>
    Friend ReadOnly Property Text() As String
        Get
            Return _value
        End Get
    End Property

    'this will be our string value
    Private _value As String

    'this is the string name, this is what will show in list boxes
    Private _name As String

    'This will be the text that shows in the populated list
    Public Overrides Function ToString() As String
        Return _name
    End Function
End Class
End Namespace
