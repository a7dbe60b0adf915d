''' <summary>
''' Several documents printed or previewed together.
''' </summary>
Public Class S1MultiDocument
End Class
