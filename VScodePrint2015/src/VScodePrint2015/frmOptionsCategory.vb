Namespace VScodePrint2015

  ''' <summary>
  ''' A category of the options window; the window only keeps the current one.
  ''' </summary>
  Friend Class frmOptionsCategory
  End Class

End Namespace
