' Maps integer keys to RgbColor values in a Hashtable; SetColor adds or replaces, and GetColor
' returns Nothing for an absent key, so callers check Contains first.
Namespace App
Friend Class ColorTable
    Private _table As Hashtable

    Public Sub New()
        _table = New Hashtable()
    End Sub

    Friend Sub SetColor(key As Integer, color As RgbColor)
        _table(key) = color
    End Sub

    Friend Function Contains(key As Integer) As Boolean
        Return _table.ContainsKey(key)
    End Function

    Friend Function GetColor(key As Integer) As RgbColor
        Return DirectCast(_table(key), RgbColor)
    End Function

    Friend Function GetKeys() As ICollection
        Return _table.Keys
    End Function
End Class
End Namespace
