Imports C1.C1Preview

''' <summary>
''' An area of a S1PrintDocument that knows the document it belongs to.
''' </summary>
Public Class S1RenderArea
  Inherits RenderArea

  Private ReadOnly mDocument As S1PrintDocument

  Sub New(Document As S1PrintDocument)
    mDocument = Document
  End Sub

  ReadOnly Property S1PrintDocument As S1PrintDocument
    Get
      Return mDocument
    End Get
  End Property
End Class
