Namespace App

    ''' <summary>
    ''' The forms' images. The picture files are not part of this tree, so each is a blank
    ''' placeholder of the same role.
    ''' </summary>
    Friend Module ImageResources

        Friend ReadOnly Property Form_Title_Canvas() As System.Drawing.Image
            Get
                Return New System.Drawing.Bitmap(1, 1)
            End Get
        End Property

        Friend ReadOnly Property FormTitle() As System.Drawing.Image
            Get
                Return New System.Drawing.Bitmap(1, 1)
            End Get
        End Property

        Friend ReadOnly Property Cart() As System.Drawing.Image
            Get
                Return New System.Drawing.Bitmap(16, 16)
            End Get
        End Property

    End Module

End Namespace
