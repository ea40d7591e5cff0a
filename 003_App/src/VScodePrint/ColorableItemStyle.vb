' Builds CSS declarations for an editor colorable item from its foreground, background and bold
' settings. The EnvDTE overloads convert the OLE colors through RgbColor. Every overload ends in
' the four-argument Create, which writes the text once through the inherited Append methods. It
' also keeps the raw values in properties so that a later child style can compare against them.
Namespace VScodePrint
Public Class ColorableItemStyle
    Inherits HtmlStyle

    Private _foregroundColor As String
    Private _backgroundColor As String
    Private _bold As Boolean

    ''' <summary>
    ''' With no parent, every color appears in the output because nothing is inherited.
    ''' </summary>
    Public Shared Function Create(colorItem As EnvDTE.ColorableItems) As ColorableItemStyle
        Return ColorableItemStyle.Create(App.RgbColor.FromOleColor(colorItem.Foreground).ToString(),
            App.RgbColor.FromOleColor(colorItem.Background).ToString(), colorItem.Bold, Nothing)
    End Function

    Public Shared Function Create(colorItem As EnvDTE.ColorableItems, parentStyle As ColorableItemStyle) As ColorableItemStyle
        Return ColorableItemStyle.Create(App.RgbColor.FromOleColor(colorItem.Foreground).ToString(),
            App.RgbColor.FromOleColor(colorItem.Background).ToString(), colorItem.Bold, parentStyle)
    End Function

    Public Shared Function Create(foregroundColor As String, backgroundColor As String, bold As Boolean) As ColorableItemStyle
        Return ColorableItemStyle.Create(foregroundColor, backgroundColor, bold, Nothing)
    End Function

    ''' <summary>
    ''' With a parent, only the settings that differ are written, because the nested element
    ''' inherits the rest. For example, a parent of Blue on White in bold with a child of Blue on
    ''' White not bold gives just "font-weight:normal;".
    ''' </summary>
    Public Shared Function Create(foregroundColor As String, backgroundColor As String, bold As Boolean, parentStyle As ColorableItemStyle) As ColorableItemStyle
        Dim style As ColorableItemStyle

        style = New ColorableItemStyle
        style._foregroundColor = foregroundColor
        style._backgroundColor = backgroundColor
        style._bold = bold

        ' OrElse keeps Equals from running when there is no parent; with a parent, a foreground of
        ' Nothing would throw here, and likewise the background below.
        If parentStyle Is Nothing OrElse Not foregroundColor.Equals(parentStyle.ForegroundColor) Then
            style.AppendFormat("color:{0};", foregroundColor)
        End If

        If parentStyle Is Nothing OrElse Not backgroundColor.Equals(parentStyle.BackgroundColor) Then
            style.AppendFormat("background:{0};", backgroundColor)
        End If

        ' Without a parent, a not-bold style writes nothing and relies on the default weight,
        ' while a parent forces an explicit normal or bold whenever the flags differ.
        If parentStyle Is Nothing AndAlso bold Then
            style.Append("font-weight:bold;")
        ElseIf Not parentStyle Is Nothing AndAlso bold <> parentStyle.Bold Then
            If bold Then
                style.Append("font-weight:bold;")
            Else
                style.Append("font-weight:normal;")
            End If
        End If

        Return style
    End Function

    ''' <summary>
    ''' Setting these properties changes only what child styles compare against; the CSS text built
    ''' in Create is not rewritten.
    ''' </summary>
    Public Property ForegroundColor As String
        Get
            Return _foregroundColor
        End Get
        Set(value As String)
            _foregroundColor = value
        End Set
    End Property

    Public Property BackgroundColor As String
        Get
            Return _backgroundColor
        End Get
        Set(value As String)
            _backgroundColor = value
        End Set
    End Property

    Public Property Bold As Boolean
        Get
            Return _bold
        End Get
        Set(value As Boolean)
            _bold = value
        End Set
    End Property
End Class
End Namespace
