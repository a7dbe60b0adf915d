Imports C1.C1Preview
Imports Xunit

Public Class S1RenderSourceCodeTests

  Friend Shared Function Lines(ParamArray texts As String()) As List(Of clsCodeSpan())
    Return texts.Select(Function(t) {New clsCodeSpan(t, enSpanKind.Code)}).ToList()
  End Function

  ''' <summary>
  ''' The printed lines of every block, as text.
  ''' </summary>
  Friend Shared Function Printed(code As S1RenderSourceCode) As String()
    Return code.Children.Cast(Of RenderArea).SelectMany(Function(b) b.Children.Cast(Of RenderParagraph)) _
      .Select(Function(p) String.Concat(p.Content.Cast(Of ParagraphText).Select(Function(t) t.Text))).ToArray()
  End Function

  <Fact>
  Public Sub LineNumbersAtTheIntervalStartAgainAtResetPoints()
    Dim code As New S1RenderSourceCode With {.OutputLineNumbers = True, .LineNumberInterval = 2, .LineNumberResets = {4}}
    code.RenderLines(Lines("a", "b", "c", "d", "e", "f"))
    Assert.Equal({"      a", "    2 b", "      c", "      d", "    2 e", "      f"}, Printed(code))

    ' Never reset: the next file goes on counting; reset per file: it starts at its line 1.
    Dim never As New S1RenderSourceCode With {.OutputLineNumbers = True, .LineNumber = 3}
    never.RenderLines(Lines("g"))
    Dim perFile As New S1RenderSourceCode With {.OutputLineNumbers = True, .LineNumber = 3, .LineNumberResets = {1}}
    perFile.RenderLines(Lines("g"))
    Assert.Equal({"    4 g", "    1 g"}, {Printed(never)(0), Printed(perFile)(0)})
  End Sub

  <Fact>
  Public Sub ColoursOnlyInColourModeElseBlackOrGrey()
    Dim item As New clsFontItem With {.Foreground = "#FF0000", .Background = "#FFFF00", .Bold = True, .Size = 10, .Name = "Courier New"}
    Dim colours As New List(Of Integer)
    For Each mode In {0, 1, 2}
      Dim code As New S1RenderSourceCode With {.OutputInColor = (mode = 0), .Grayscale = (mode = 2)}
      code.KindFonts(enSpanKind.Keyword) = item
      code.RenderLines({New clsCodeSpan() {New clsCodeSpan("Dim", enSpanKind.Keyword)}})
      Dim style = DirectCast(DirectCast(code.Children(0), RenderArea).Children(0), RenderParagraph).Content(0).Style
      colours.Add(style.TextColor.ToArgb())
      colours.Add(style.BackColor.ToArgb())
      Assert.True(style.Font.Bold)
    Next
    Assert.Equal({Color.Red.ToArgb(), Color.Yellow.ToArgb(), Color.Black.ToArgb(), 0, Color.FromArgb(76, 76, 76).ToArgb(), 0}, colours)
  End Sub

  <Fact>
  Public Sub CollapsedOutlinesAreLeftOutUnlessAsked()
    Dim outlines As New SortedList From {{2, New BelveNex.Outlines.Outline With {.StartLine = 2, .EndLine = 4, .IsExpanded = False}},
                                         {5, New BelveNex.Outlines.Outline With {.StartLine = 5, .EndLine = 6, .IsExpanded = True}}}
    Dim code As New S1RenderSourceCode With {.OutlinesByStartLineNumber = outlines, .OutputLineNumbers = True}
    code.RenderLines(Lines("a", "b", "c", "d", "e", "f"))
    Assert.Equal({"    1 a", "    2 b", "    5 e", "    6 f"}, Printed(code))
    code = New S1RenderSourceCode With {.OutlinesByStartLineNumber = outlines, .OutputCodeInClosedOutlines = True}
    code.RenderLines(Lines("a", "b", "c", "d", "e", "f"))
    Assert.Equal(6, Printed(code).Length)
  End Sub

  <Fact>
  Public Sub EachProcedureIsAKeptTogetherBlockAfterItsDivider()
    Dim code As New S1RenderSourceCode With {.ProcedureStartLines = {2, 4}, .Divider = enDividerKind.Line, .DividerThickness = 2, .DividerColor = Color.Blue,
                                             .UseAlternativeColors = True, .AlternativeBackColor = Color.Gainsboro}
    code.RenderLines(Lines("a", "b", "c", "d"))
    Dim blocks = code.Children.Cast(Of RenderArea).ToArray()
    Assert.Equal({1, 2, 1}, blocks.Select(Function(b) b.Children.Count))
    Assert.Equal({SplitBehaviorEnum.SplitIfNeeded, SplitBehaviorEnum.SplitIfLarge, SplitBehaviorEnum.SplitIfLarge}, blocks.Select(Function(b) b.SplitVertBehavior).ToArray())
    Assert.Null(blocks(0).Style.Borders.Top)
    Assert.Equal({"2pt", "2pt"}, {blocks(1).Style.Borders.Top.Width.ToString(), blocks(2).Style.Borders.Top.Width.ToString()})
    Assert.Equal(Color.Blue, blocks(2).Style.Borders.Top.Color)
    Assert.Equal({Color.Gainsboro, Color.Empty}, {blocks(1).Children(0).Style.BackColor, blocks(1).Children(1).Style.BackColor})

    code = New S1RenderSourceCode With {.ProcedureStartLines = {2}, .Divider = enDividerKind.PageBreak}
    code.RenderLines(Lines("a", "b"))
    Assert.Equal({BreakEnum.None, BreakEnum.Page}, code.Children.Select(Function(b) b.BreakBefore).ToArray())
  End Sub

  <Fact>
  Public Sub HeaderFooterTextsAndPageSettings()
    Dim doc As New S1PrintDocument()
    doc.SetPageHeader("left", "centre", "right")
    doc.SetPageFooter("", "#1", "")
    doc.SetPage(True, System.Drawing.Printing.PaperKind.Letter, "10mm", "12mm", "14mm", "16mm")
    Dim header = DirectCast(doc.PageLayout.PageHeader, RenderTable)
    Assert.Equal({"left", "centre", "right"}, Enumerable.Range(0, 3).Select(Function(c) DirectCast(header.Cells(0, c).RenderObject, RenderText).Text))
    Assert.Equal(AlignHorzEnum.Right, header.Cells(0, 2).Style.TextAlignHorz)
    Assert.Equal("#1", DirectCast(DirectCast(doc.PageLayout.PageFooter, RenderTable).Cells(0, 1).RenderObject, RenderText).Text)
    With doc.PageLayout.PageSettings
      Assert.True(.Landscape)
      Assert.Equal(System.Drawing.Printing.PaperKind.Letter, .PaperKind)
      Assert.Equal({"10mm", "12mm", "14mm", "16mm"}, { .LeftMargin.ToString(), .TopMargin.ToString(), .RightMargin.ToString(), .BottomMargin.ToString()})
    End With
  End Sub
End Class
