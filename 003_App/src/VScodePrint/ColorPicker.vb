Namespace VScodePrint

    ''' <summary>
    ''' Data of a ColorChanged event: the colour now chosen.
    ''' </summary>
    Public Class ColorEventArgs
        Inherits EventArgs

        Public ReadOnly color As System.Drawing.Color

        Public Sub New(ByVal value As System.Drawing.Color)
            color = value
        End Sub
    End Class

    ''' <summary>
    ''' A swatch of the chosen colour. A click opens the colour dialog; a new colour, chosen there or
    ''' set in code, raises ColorChanged.
    ''' </summary>
    Public Class ColorPicker
        Inherits Button

        Public Event ColorChanged As colorEventHandler

        Public Property Color() As System.Drawing.Color
            Get
                Return BackColor
            End Get
            Set(ByVal value As System.Drawing.Color)
                If value = BackColor Then Return
                BackColor = value
                RaiseEvent ColorChanged(Me, New ColorEventArgs(value))
            End Set
        End Property

        Protected Overrides Sub OnClick(ByVal e As EventArgs)
            MyBase.OnClick(e)
            Using dialog As New ColorDialog()
                dialog.Color = Color
                If dialog.ShowDialog(Me) = DialogResult.OK Then Color = dialog.Color
            End Using
        End Sub

    End Class

End Namespace
