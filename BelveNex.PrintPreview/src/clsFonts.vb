''' <summary>
''' The font settings for printing: the editor's font items, the user's custom ones, and which of
''' them is used.
''' </summary>
Public Class clsFonts
  Public Property ColorUsing As enColorUsing

  Public Property OutputInColor As Boolean

  Public Property CustomFontItems As New clsFontItems

  Public Property EditorFontItems As New clsFontItems

  ''' <summary>
  ''' The custom items for CustomColors, otherwise the editor items (NoColor prints them without
  ''' colour).
  ''' </summary>
  Public ReadOnly Property CurrentFontItems As clsFontItems
    Get
      If ColorUsing = enColorUsing.CustomColors Then Return CustomFontItems
      Return EditorFontItems
    End Get
  End Property
End Class
