''' <summary>
''' Font items keyed by their FontFor string. Enumerating gives DictionaryEntry values whose Value
''' is the clsFontItem.
''' </summary>
Public Class clsFontItems
  Inherits DictionaryBase

  Default Public ReadOnly Property Item(key As String) As clsFontItem
    Get
      Return CType(Dictionary(key), clsFontItem)
    End Get
  End Property

  ''' <summary>
  ''' Nothing when no item has the key.
  ''' </summary>
  Public Function Font(key As String) As clsFontItem
    Return CType(Dictionary(key), clsFontItem)
  End Function

  ''' <summary>
  ''' Throws if an item with the same FontFor is already there.
  ''' </summary>
  Public Sub Add(item As clsFontItem)
    Dictionary.Add(item.FontFor, item)
  End Sub
End Class
