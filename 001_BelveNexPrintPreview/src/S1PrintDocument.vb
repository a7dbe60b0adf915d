Imports C1.C1Preview

''' <summary>
''' The document that the S1 render objects are added to; its root style is the parent of their styles.
''' </summary>
Public Class S1PrintDocument
  Inherits C1PrintDocument
End Class
