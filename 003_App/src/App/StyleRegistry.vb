' Collects CSS styles under class names and writes them out as one stylesheet. Named styles are
' stored under the caller's name. FindOrRegisterStyle reuses any generated class whose text is
' equal and otherwise makes a new one. BuildStylesheet must run after all registration so that
' every style is included.
Namespace App
Friend Class StyleRegistry
    Private _styles As SortedList
    Private _classes As SortedList

    Friend Sub New()
        _styles = New SortedList()
        _classes = New SortedList()
    End Sub

    Friend Function RegisterNamedStyle(styleName As String, style As VScodePrint.HtmlStyle) As String
        _styles(styleName) = style
        Return styleName
    End Function

    Friend Function FindOrRegisterStyle(baseStyleName As String, style As VScodePrint.HtmlStyle) As String
        Dim i As Integer = 0
        Dim styleName As String

        i = 1
        ' Linear search comparing style text; i ends as the class count plus one, so with two
        ' unmatched classes and base kw the new name is pp_kw_3.
        For Each sn As String In _classes.Keys()
            If DirectCast(_classes(sn), VScodePrint.HtmlStyle).Equals(style) Then
                Return sn
            End If

            i += 1
        Next

        styleName = String.Format("pp_{0}_{1}", baseStyleName, i)
        _classes(styleName) = style
        Return styleName
    End Function

    Friend Function BuildStylesheet(singleLine As Boolean) As String
        Dim buffer As System.Text.StringBuilder

        buffer = New System.Text.StringBuilder()

        buffer.Append(".pp_default_text{font:8pt Calibri;}")

        If Not singleLine Then buffer.Append(vbCrLf)

        For Each s As String In _styles.Keys
            ' Doubled braces are literal, so a style reading color:Blue; becomes
            ' div.x{color:Blue;display:inline!important}.
            buffer.AppendFormat("div.{0}{{{1}display:inline!important}}", s, DirectCast(_styles(s), VScodePrint.HtmlStyle).ToString)

            If Not singleLine Then buffer.Append(vbCrLf)
        Next

        For Each s As String In _classes.Keys
            buffer.AppendFormat("div.{0}{{{1}display:inline!important}}", s, DirectCast(_classes(s), VScodePrint.HtmlStyle).ToString)

            If Not singleLine Then buffer.Append(vbCrLf)
        Next

        buffer.Append("span.pp_selection_control{display:inline-block;width:0px;height:0px}")

        If Not singleLine Then buffer.Append(vbCrLf)

        Return buffer.ToString()
    End Function
End Class
End Namespace
