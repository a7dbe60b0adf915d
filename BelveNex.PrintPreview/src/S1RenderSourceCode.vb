Imports C1.C1Preview

''' <summary>
''' The area that printed source code is rendered into.
''' </summary>
Public Class S1RenderSourceCode
  Inherits RenderArea

  ''' <summary>
  ''' Room for a line number and the space after it.
  ''' </summary>
  Private Const cNumberWidth As Integer = 5

  ''' <summary>
  ''' Outlines of the code, keyed by their start line.
  ''' </summary>
  Public Property OutlinesByStartLineNumber As SortedList

  ''' <summary>
  ''' Whether the code inside closed (collapsed) outlines is printed.
  ''' </summary>
  Public Property OutputCodeInClosedOutlines As Boolean

  ''' <summary>
  ''' Font and colours of each kind of text; a kind without an item keeps the area's style.
  ''' </summary>
  Public Property KindFonts As New Dictionary(Of enSpanKind, clsFontItem)

  ''' <summary>
  ''' Colours are printed only in colour; otherwise text is black, or grey with Grayscale.
  ''' </summary>
  Public Property OutputInColor As Boolean

  Public Property Grayscale As Boolean

  Public Property OutputLineNumbers As Boolean

  ''' <summary>
  ''' A line number is printed on every line whose number is a multiple of the interval.
  ''' </summary>
  Public Property LineNumberInterval As Integer = 1

  ''' <summary>
  ''' The lines whose number starts again at 1 (a procedure's or the file's first line); numbering
  ''' goes on across RenderLines calls otherwise.
  ''' </summary>
  Public Property LineNumberResets As ICollection(Of Integer) = New List(Of Integer)

  ''' <summary>
  ''' The number of the last line rendered.
  ''' </summary>
  Public Property LineNumber As Integer

  ''' <summary>
  ''' The first line of each procedure: a divider goes before it and its lines are kept together
  ''' when they fit a page.
  ''' </summary>
  Public Property ProcedureStartLines As ICollection(Of Integer) = New List(Of Integer)

  Public Property Divider As enDividerKind

  ''' <summary>
  ''' The divider line's thickness in points.
  ''' </summary>
  Public Property DividerThickness As Integer

  Public Property DividerColor As Color

  ''' <summary>
  ''' Every second printed line gets AlternativeBackColor.
  ''' </summary>
  Public Property UseAlternativeColors As Boolean

  Public Property AlternativeBackColor As Color

  ''' <summary>
  ''' Adds the lines (the first is line 1), each a paragraph of its spans, in blocks: one before
  ''' the first procedure and one per procedure.
  ''' </summary>
  Public Sub RenderLines(lines As IList(Of clsCodeSpan()))
    Dim styles As New Dictionary(Of enSpanKind, Style)
    Dim block As RenderArea = Nothing
    Dim skipTo As Integer = 0
    Dim printed As Integer = 0
    For i As Integer = 0 To lines.Count - 1
      Dim lineNo As Integer = i + 1
      If LineNumberResets.Contains(lineNo) Then LineNumber = 1 Else LineNumber += 1
      If lineNo <= skipTo Then Continue For
      If Not OutputCodeInClosedOutlines AndAlso OutlinesByStartLineNumber IsNot Nothing AndAlso OutlinesByStartLineNumber.ContainsKey(lineNo) Then
        Dim outline = TryCast(OutlinesByStartLineNumber(lineNo), BelveNex.Outlines.Outline)
        If outline IsNot Nothing AndAlso outline.IsCollapsed Then skipTo = outline.EndLine
      End If
      If block Is Nothing OrElse ProcedureStartLines.Contains(lineNo) Then
        block = NewBlock(ProcedureStartLines.Contains(lineNo))
        Children.Add(block)
      End If
      Dim paragraph As New RenderParagraph()
      If OutputLineNumbers Then
        Dim shown As String = If(LineNumber Mod Math.Max(LineNumberInterval, 1) = 0, CStr(LineNumber), "")
        paragraph.Content.Add(New ParagraphText(shown.PadLeft(cNumberWidth) & " ", KindStyle(enSpanKind.LineNumber, styles)))
      End If
      For Each span As clsCodeSpan In lines(i)
        paragraph.Content.Add(New ParagraphText(span.Text, KindStyle(span.Kind, styles)))
      Next
      printed += 1
      If UseAlternativeColors AndAlso printed Mod 2 = 0 Then paragraph.Style.BackColor = AlternativeBackColor
      block.Children.Add(paragraph)
    Next
  End Sub

  Private Function NewBlock(isProcedure As Boolean) As RenderArea
    Dim block As New RenderArea()
    If isProcedure Then
      block.SplitVertBehavior = SplitBehaviorEnum.SplitIfLarge
      If Divider = enDividerKind.PageBreak Then block.BreakBefore = BreakEnum.Page
      If Divider = enDividerKind.Line Then block.Style.Borders.Top = New LineDef(DividerThickness & "pt", DividerColor)
    End If
    Return block
  End Function

  ''' <summary>
  ''' The style of a kind of text, made once per RenderLines call as a child of the area's style.
  ''' </summary>
  Private Function KindStyle(kind As enSpanKind, styles As Dictionary(Of enSpanKind, Style)) As Style
    Dim s As Style = Nothing
    If styles.TryGetValue(kind, s) Then Return s
    s = Style.Children.Add()
    Dim item As clsFontItem = Nothing
    If KindFonts.TryGetValue(kind, item) Then
      If item.Name <> "" AndAlso item.Size > 0 Then s.Font = New Font(item.Name, item.Size, If(item.Bold, FontStyle.Bold, FontStyle.Regular))
      If OutputInColor Then
        If item.Foreground <> "" Then s.TextColor = ColorTranslator.FromHtml(item.Foreground)
        If item.Background <> "" Then s.BackColor = ColorTranslator.FromHtml(item.Background)
      ElseIf Grayscale AndAlso item.Foreground <> "" Then
        Dim c As Color = ColorTranslator.FromHtml(item.Foreground)
        Dim grey As Integer = (c.R * 30 + c.G * 59 + c.B * 11) \ 100
        s.TextColor = Color.FromArgb(grey, grey, grey)
      End If
    End If
    If Not OutputInColor AndAlso Not Grayscale Then s.TextColor = Color.Black
    styles.Add(kind, s)
    Return s
  End Function
End Class
