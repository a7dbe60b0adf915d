Imports C1.C1Preview

''' <summary>
''' The area that printed source code is rendered into.
''' </summary>
Public Class S1RenderSourceCode
  Inherits RenderArea

  ''' <summary>
  ''' Outlines of the code, keyed by their start line.
  ''' </summary>
  Public Property OutlinesByStartLineNumber As SortedList

  ''' <summary>
  ''' Whether the code inside closed (collapsed) outlines is printed.
  ''' </summary>
  Public Property OutputCodeInClosedOutlines As Boolean
End Class
