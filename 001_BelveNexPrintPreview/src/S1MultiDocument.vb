''' <summary>
''' Several documents printed or previewed together.
''' </summary>
Public Class S1MultiDocument
  Public ReadOnly Property Documents As New List(Of S1PrintDocument)
End Class
