' Stand-in of the ComponentOne preview library, written from the project's calls.
' The WinForms preview: a control holding a pane that shows, prints and saves the generated pages.
Imports System.Windows.Forms
Imports C1.C1Preview

Namespace C1.Win.C1Preview

    ''' <summary>0 = Custom (ZoomFactor), 3 = WholePage; other values fit the page width.</summary>
    Public Enum ZoomModeEnum
        Custom = 0
        WholePage = 3
    End Enum

    <Flags>
    Public Enum C1PreviewActionFlags
        ''' <summary>
        ''' In this stub the enum has only None and nothing reads AvailablePreviewActions, so
        ''' setting it changes nothing; the library's enum has a flag for each preview action, and
        ''' the control offers only the actions whose flags are set.
        ''' </summary>
        None = 0
    End Enum

    Public Class C1PreviewPane
        Inherits ScrollableControl
        Private _doc As Object, _zoom As Double = 1, _mode As ZoomModeEnum
        Private Const Margin As Integer = 10

        Public Sub New()
            AutoScroll = True : DoubleBuffered = True : BackColor = Color.Gray
        End Sub

        ''' <summary>True while the document is being generated.</summary>
        Public ReadOnly Property Busy As Boolean
        Public Property ZoomMode As ZoomModeEnum
            Get
                Return _mode
            End Get
            Set(value As ZoomModeEnum)
                _mode = value : Invalidate()
            End Set
        End Property
        ''' <summary>1 = actual size.</summary>
        Public Property ZoomFactor As Double
            Get
                Return _zoom
            End Get
            Set(value As Double)
                _zoom = If(value > 0, value, 1) : Invalidate()
            End Set
        End Property

        ''' <summary>A C1PrintDocument or C1MultiDocument; generated here if it has no pages yet.</summary>
        Friend Property Document As Object
            Get
                Return _doc
            End Get
            Set(value As Object)
                _doc = value
                If Pages.Count = 0 AndAlso _doc IsNot Nothing Then
                    _Busy = True
                    Try
                        If TypeOf _doc Is C1MultiDocument Then CType(_doc, C1MultiDocument).Generate() Else CType(_doc, C1PrintDocument).Generate()
                    Finally
                        _Busy = False
                    End Try
                End If
                Invalidate()
            End Set
        End Property

        Friend ReadOnly Property Pages As IList(Of PreviewPage)
            Get
                If TypeOf _doc Is C1MultiDocument Then Return CType(_doc, C1MultiDocument).Pages.L
                If TypeOf _doc Is C1PrintDocument Then Return CType(_doc, C1PrintDocument).Pages.L
                Return New List(Of PreviewPage)
            End Get
        End Property

        ''' <summary>Pixels per twip on screen.</summary>
        Private Function Scale(g As Graphics) As Single
            Dim ps = Pages
            If ps.Count = 0 Then Return 0
            Dim w = CSng(ClientSize.Width - 2 * Margin - SystemInformation.VerticalScrollBarWidth), h = CSng(ClientSize.Height - 2 * Margin)
            Select Case CInt(_mode)
                Case 0 : Return CSng(_zoom * g.DpiX / 1440)
                Case 3 : Return CSng(Math.Max(0.001, Math.Min(w / ps(0).Width, h / ps(0).Height)))
            End Select
            Return CSng(Math.Max(0.001, w / ps(0).Width))
        End Function

        Protected Overrides Sub OnResize(e As EventArgs)
            MyBase.OnResize(e) : Invalidate()
        End Sub

        Protected Overrides Sub OnPaint(e As PaintEventArgs)
            MyBase.OnPaint(e)
            Dim g = e.Graphics, k = Scale(g), y As Single = Margin, maxW As Single = 0
            For Each p In Pages
                Dim r As New RectangleF(Margin + AutoScrollPosition.X, y + AutoScrollPosition.Y, CSng(p.Width * k), CSng(p.Height * k))
                If r.IntersectsWith(e.ClipRectangle) Then
                    Dim st = g.Save()
                    g.TranslateTransform(r.X, r.Y) : g.ScaleTransform(k, k)
                    p.Draw(g)
                    g.Restore(st)
                End If
                y += r.Height + Margin : maxW = Math.Max(maxW, r.Width)
            Next
            Dim sz As New Size(CInt(maxW + 2 * Margin), CInt(y))
            If AutoScrollMinSize <> sz Then AutoScrollMinSize = sz
        End Sub

        ''' <summary>Prints the pages through System.Drawing.Printing (on the default printer unless named).</summary>
        Public Sub Print(Optional printerName As String = Nothing)
            Dim ps = Pages, i = 0
            If ps.Count = 0 Then Return
            Using pd As New Printing.PrintDocument
                If Not String.IsNullOrEmpty(printerName) Then pd.PrinterSettings.PrinterName = printerName
                pd.DefaultPageSettings.Landscape = ps(0).Width > ps(0).Height
                AddHandler pd.PrintPage,
                    Sub(s, e)
                        e.Graphics.PageUnit = GraphicsUnit.Point
                        e.Graphics.TranslateTransform(-e.PageSettings.HardMarginX * 0.72F, -e.PageSettings.HardMarginY * 0.72F)
                        e.Graphics.ScaleTransform(0.05F, 0.05F)
                        ps(i).Draw(e.Graphics)
                        i += 1 : e.HasMorePages = i < ps.Count
                    End Sub
                pd.Print()
            End Using
        End Sub

        ''' <summary>Saves the pages as PNG images at 96 dpi: name.png, name_2.png, ...</summary>
        Public Sub Save(fileName As String)
            Dim stem = If(fileName.EndsWith(".png", StringComparison.OrdinalIgnoreCase), fileName.Substring(0, fileName.Length - 4), fileName)
            For i = 0 To Pages.Count - 1
                Dim p = Pages(i)
                Using b As New Bitmap(Math.Max(1, CInt(p.Width / 15)), Math.Max(1, CInt(p.Height / 15)))
                    Using g = Graphics.FromImage(b)
                        g.ScaleTransform(1 / 15.0F, 1 / 15.0F)
                        p.Draw(g)
                    End Using
                    b.Save(stem & If(i = 0, "", "_" & (i + 1)) & ".png", Drawing.Imaging.ImageFormat.Png)
                End Using
            Next
        End Sub
    End Class

    Public Class C1PrintPreviewControl
        Inherits UserControl

        Public ReadOnly Property PreviewPane As New C1PreviewPane With {.Dock = DockStyle.Fill}
        Public Property AvailablePreviewActions As C1PreviewActionFlags

        Public Sub New()
            ' The control here holds only the pane, docked to fill it; the library's
            ' C1PrintPreviewControl also shows toolbars, a navigation panel with page thumbnails
            ' and an outline, and a status bar around its preview pane.
            Controls.Add(PreviewPane)
        End Sub

        ''' <summary>The C1PrintDocument or C1MultiDocument shown (generated on assignment if it has no pages).</summary>
        Public Property Document As Object
            Get
                Return PreviewPane.Document
            End Get
            Set(value As Object)
                PreviewPane.Document = value
            End Set
        End Property
    End Class

End Namespace
