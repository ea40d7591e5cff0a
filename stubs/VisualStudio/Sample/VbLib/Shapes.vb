' Multiplies a size's width by its height to give its area.
Namespace Shapes
    Public Structure Size
        Public Width As Integer
        Public Height As Integer
    End Structure

    Public Module Area
        Public Function Compute(s As Size) As Integer
            Return s.Width * s.Height
        End Function
    End Module
End Namespace
