' Declares frmC1Controls, whose single member frmPreview_Load has an empty body.
Imports BelveNex.PrintPreview

Namespace VScodePrint
Public Class frmC1Controls

    Private Sub frmPreview_Load(sender As Object, e As EventArgs)

    End Sub
End Class
End Namespace
