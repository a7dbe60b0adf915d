''' <summary>
''' A piece of a line of code and the kind of text it is.
''' </summary>
Public Class clsCodeSpan
  Sub New(text As String, kind As enSpanKind)
    Me.Text = text
    Me.Kind = kind
  End Sub

  Public Property Text As String

  Public Property Kind As enSpanKind
End Class
