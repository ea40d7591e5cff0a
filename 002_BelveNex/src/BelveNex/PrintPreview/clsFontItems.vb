Imports C1.Win.C1Report
Imports C1.C1Report


Namespace BelveNex.PrintPreview
''' <summary>
''' A collection of clsFontItem objects
''' </summary>
Public Class clsFontItems
    Inherits Collections.DictionaryBase
    

    ''' <summary>
    ''' Used only as a label for this class; nothing in the shown class reads it.
    ''' </summary>
    Private COMPONENT_NAME As String = "clsFontItems"

    ''' <summary>
    ''' Adds a new clsFontItem to the collection
    ''' </summary>
    Public Sub Add(ByVal Font As clsFontItem)
        ' Keys are FontFor upper-cased with a fixed culture, so a FontFor of Title is stored as
        ' TITLE and any casing finds it. A second item with the same FontFor throws
        ' ArgumentException, and a Nothing FontFor throws before anything is stored.
        MyBase.Dictionary.Add(Font.FontFor.ToUpper(BasPrintPreviewMain.EnglishCulture), Font)
    End Sub

    ''' <summary>
    ''' Allows creation of a new clsFontItem by passing the individual properties
    ''' then adding it to the collection
    ''' </summary>
    ''' <param name="AllowColorMaintenance">Defines if the color used for the bands that don't support
    ''' different back and foreground will be changed in program or report design</param>
    ''' <param name="ShowDisabled">Tells the application if the font should still be visible if font
    ''' usage/format is disabled in report design</param>
    Public Sub Add(ByVal FontFor As String, ByVal ID As Integer, ByVal DisplayName As String, ByVal FontName As String, ByVal FontSize As Integer, ByVal FontForeground As String, ByVal FontBackground As String, ByVal FontBold As Boolean, ByVal FontItalic As Boolean, ByVal FontUnderlined As Boolean, ByVal isCodeFont As Boolean, ByVal AllowColorMaintenance As Boolean, ByVal ShowDisabled As Boolean)
        MyBase.Dictionary.Add(FontFor.ToUpper(BasPrintPreviewMain.EnglishCulture), New clsFontItem(FontFor, ID, DisplayName, FontName, FontSize, FontForeground, FontBackground, FontBold, FontItalic, FontUnderlined, isCodeFont, AllowColorMaintenance, ShowDisabled))
    End Sub

    ''' <summary>
    ''' Removes the specified clsFontItem from the collection based on the FontFor
    ''' </summary>
    Public Sub Remove(ByVal FontFor As String)
        ' Removing a key that is not present does nothing.
        MyBase.Dictionary.Remove(FontFor.ToUpper(BasPrintPreviewMain.EnglishCulture))
    End Sub

    ''' <summary>
    ''' Removes the specified clsFontItem from the collection
    ''' </summary>
    Public Sub Remove(ByVal Font As clsFontItem)
        MyBase.Dictionary.Remove(Font.FontFor.ToUpper(BasPrintPreviewMain.EnglishCulture))
    End Sub

    ''' <summary>
    ''' If the clsFontItem is found in the collection it is removed, then
    ''' the replacement is added to the collection
    ''' </summary>
    Public Sub Replace(ByVal Font As clsFontItem)
        ' Removing first lets Add succeed whether or not the item was already present.
        MyBase.Dictionary.Remove(Font.FontFor.ToUpper(BasPrintPreviewMain.EnglishCulture))
        Add(Font)
    End Sub

    ''' <summary>
    ''' Tests to see if the passed in item is already in the Dictionary
    ''' </summary>
    Public Function Contains(ByVal Font As clsFontItem) As Boolean
        Return MyBase.Dictionary.Contains(Font.FontFor.ToUpper(BasPrintPreviewMain.EnglishCulture))
    End Function
    Public Function Contains(ByVal FontFor As String) As Boolean
        Return MyBase.Dictionary.Contains(FontFor.ToUpper(BasPrintPreviewMain.EnglishCulture))
    End Function

    Public Function Font(ByVal FontFor As String) As clsFontItem
        ' The check makes a missing name return Nothing rather than throw.
        If Contains(FontFor) Then
            Return CType(MyBase.Dictionary(FontFor.ToUpper(BasPrintPreviewMain.EnglishCulture)), clsFontItem)
        Else
            Return Nothing
        End If
    End Function
    Public Function Font(ByVal fnt As enFonts) As clsFontItem
        ' The key is the enum member's name upper-cased, so only items whose FontFor matches that
        ' name are found. A missing one returns Nothing.
        Return CType(MyBase.Dictionary([Enum].GetName(GetType(enFonts), fnt).ToUpper(BasPrintPreviewMain.EnglishCulture)), clsFontItem)
    End Function

    ''' <summary>
    ''' Clears the items from the dictionary
    ''' </summary>
    Public Sub RemoveAll()
        MyBase.Dictionary.Clear()
    End Sub

    ''' <summary>
    ''' Returns the the Keys collection
    ''' </summary>
    Public Function Keys() As ICollection
        ' These are the upper-cased keys, not the FontFor values as they were passed in.
        Return MyBase.Dictionary.Keys
    End Function

    ''' <summary>
    '''  Returns an individual clsFontItem based on its FontFor value
    ''' </summary>
    Default Public Property Item(ByVal FontFor As String) As clsFontItem
        Get
            Return CType(MyBase.Dictionary(FontFor.ToUpper(BasPrintPreviewMain.EnglishCulture)), clsFontItem)
        End Get
        Set(ByVal Value As clsFontItem)
            ' Unlike Add, this overwrites an existing key without throwing.
            MyBase.Dictionary(FontFor.ToUpper(BasPrintPreviewMain.EnglishCulture)) = Value
        End Set
    End Property

End Class
End Namespace
