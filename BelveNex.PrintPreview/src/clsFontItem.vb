''' <summary>
''' How one kind of printed text looks. Colours are HTML colour strings such as "#FF8000".
''' </summary>
Public Class clsFontItem
  ''' <summary>
  ''' Sort key of the item in the options list.
  ''' </summary>
  Public Property ID As String = ""

  Public Property Name As String = ""

  Public Property DisplayName As String = ""

  ''' <summary>
  ''' The kind of text the item is for; clsFontItems looks items up by it.
  ''' </summary>
  Public Property FontFor As String = ""

  Public Property Size As Integer

  Public Property Bold As Boolean

  Public Property Foreground As String = ""

  Public Property Background As String = ""

  Public Property ShowDisabled As Boolean

  Public Property AllowColorMaintenance As Boolean

  ''' <summary>
  ''' Code fonts share one name and size when changed together in the options window.
  ''' </summary>
  Public Property isCodeFont As Boolean
End Class
