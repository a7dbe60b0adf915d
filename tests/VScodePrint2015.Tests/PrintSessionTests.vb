Imports Xunit

''' <summary>
''' The print jobs' rules (which files go in, what the layout sets) and the jobs that run here: a
''' file list exported and the options window's sample.
''' </summary>
<Collection("AddInModule.ExtensionsHelper")>
Public Class PrintSessionTests

  <Fact>
  Public Sub ExcludePatternsMatchTheFileNameOrAFolderIgnoringCase()
    Assert.True(PrintJob.IsExcluded("C:\src\App\obj\Debug\a.vb", "*.Designer.vb; obj"))
    Assert.True(PrintJob.IsExcluded("C:\src\App\Form1.designer.VB", "*.Designer.vb;obj"))
    Assert.False(PrintJob.IsExcluded("C:\src\objects\Form1.vb", "*.Designer.vb;obj"))
    Assert.False(PrintJob.IsExcluded("C:\src\a.vb", ""))
    Dim job As New PrintJob(New PrintSettings())
    Assert.False(job.Includes("C:\src\Form1.Designer.vb"))
    job.Options.SourceOptions.OutputDesignerCode = True
    Assert.True(job.Includes("C:\src\Form1.Designer.vb"))
  End Sub

  <Fact>
  Public Sub TheOptionsSetPaperOrientationMarginsAndColourAndALayoutOverridesOnlyItsOwnPart()
    Dim options As New PrintSettings()
    Dim unset = New PrintJob(options).NewDocument().PageLayout.PageSettings
    Assert.Equal(New S1PrintDocument().PageLayout.PageSettings.PaperKind, unset.PaperKind)
    Assert.Equal(12.7, unset.LeftMargin.ConvertUnit(UnitTypeEnum.Mm), 6)
    options.PageSetup.PaperKind = Printing.PaperKind.Letter
    options.PageSetup.Margins.Unit = ResourceLoader.kr(29552)
    options.PageSetup.Margins.Left = 2
    For Each chosen In {False, True}
      options.PageSetup.Orientation = If(chosen, AddInModule.Orientation.Landscape, AddInModule.Orientation.Portrait)
      options.FontOptions.OutputInColor = chosen
      For Each layout As AddInModule.ZoomLevel In [Enum].GetValues(GetType(AddInModule.ZoomLevel))
        options.PageSetup.Zoom = layout
        Dim job As New PrintJob(options)
        Dim code As New S1RenderSourceCode()
        Dim doc = job.Build({}, code, Nothing)
        Assert.Equal(layout = AddInModule.ZoomLevel.Color OrElse (chosen AndAlso layout <> AddInModule.ZoomLevel.Grayscale), code.OutputInColor)
        Assert.Equal(layout = AddInModule.ZoomLevel.Grayscale, code.Grayscale)
        Assert.Equal(chosen OrElse layout = AddInModule.ZoomLevel.Landscape, doc.PageLayout.PageSettings.Landscape)
        Assert.Equal(Printing.PaperKind.Letter, doc.PageLayout.PageSettings.PaperKind)
        Assert.Equal(layout = AddInModule.ZoomLevel.Duplex, doc.Duplex)
        Assert.Equal(layout = AddInModule.ZoomLevel.FitToPage, doc.FitToPage)
        Assert.Equal(layout = AddInModule.ZoomLevel.Preview, job.ToPreview())
        Dim margin As Double = If(layout = AddInModule.ZoomLevel.Borderless, 0, If(layout = AddInModule.ZoomLevel.Draft, 10, 20))
        Assert.Equal(margin, doc.PageLayout.PageSettings.LeftMargin.ConvertUnit(UnitTypeEnum.Mm), 6)
      Next
    Next
  End Sub

  <Fact>
  Public Sub AFileListIsExportedWithoutExcludedFilesOrCommentsNumberedPerFile()
    Dim folder As String = IO.Path.Combine(IO.Path.GetTempPath(), IO.Path.GetRandomFileName())
    IO.Directory.CreateDirectory(folder)
    Dim files = {"a.vb", "b.cs", "a.Designer.vb", "notes.txt"}.Select(Function(name) IO.Path.Combine(folder, name)).ToArray()
    IO.File.WriteAllLines(files(0), {"Module M ' note", "End Module"})
    IO.File.WriteAllLines(files(1), {"// head", "class C { }", "/* x */ int y;"})
    IO.File.WriteAllLines(files(2), {"Partial Class F"})
    IO.File.WriteAllLines(files(3), {"notes"})
    Dim options As New PrintSettings()
    options.LineNumberOptions.OutputLineNumbers = True
    options.LineNumberOptions.Interval = 1
    options.LineNumberOptions.ResetScope = AddInModule.LineNumberResetScope.StartOfProjectItem
    options.ExcludeFilesAndFolders = "*.txt"
    Dim export As String = IO.Path.Combine(folder, "export.txt")
    PrintJobTests.WithVbAndCs(Sub() Call New PrintJob(options).Build(files, New S1RenderSourceCode(), Nothing).Save(export))
    Assert.Equal({"    1 Module M ", "    2 End Module", "    1 ", "    2 class C { }", "    3  int y;"}, IO.File.ReadAllLines(export))
    IO.Directory.Delete(folder, True)
  End Sub

  <Fact>
  Public Sub TheSampleHasTheHeaderTextsAndADividerAndNewNumbersPerProcedure()
    Dim options As New PrintSettings()
    options.LineNumberOptions.OutputLineNumbers = True
    options.LineNumberOptions.ResetScope = AddInModule.LineNumberResetScope.StartOfProcedure
    options.SourceOptions.OutputComments = True
    options.DividerDisplay(AddInModule.DocumentKind.Procedure).Kind = AddInModule.DividerKind.DrawLine
    options.HeaderFooterOptions.oHeaderStringsIn.oRight.sText = "#1"
    Dim items As New SortedList From {{3, New AddInModule.OutlineItem With {.StartLine = 3, .EndLine = 4, .Kind = EnvDTE.vsCMElement.vsCMElementFunction}}}
    Dim doc = New PrintJob(options).Sample(ParseContext.ContextStyle.CSharp, items, {"class C {", "  // one", "  void F() {", "  }", "}"})
    Dim code = DirectCast(doc.Body.Children.Single(), S1RenderSourceCode)
    Assert.Equal({False, True}, code.Children.Select(Function(block) block.Style.Borders.Top IsNot Nothing).ToArray())
    Assert.Equal("#1", DirectCast(DirectCast(doc.PageLayout.PageHeader, RenderTable).Cells(0, 2).RenderObject, RenderText).Text)
    Dim file As String = IO.Path.GetTempFileName()
    doc.Save(file)
    Assert.Equal({"    1 class C {", "    2   // one", "    1   void F() {", "    2   }", "    3 }"}, IO.File.ReadAllLines(file))
    IO.File.Delete(file)
  End Sub

  <Fact>
  Public Sub TheColorLayoutPrintsTheEditorItemsColoursAndTheStandardLayoutBlack()
    Dim options As New PrintSettings()
    options.SourceOptions.OutputComments = True
    For Each layout In {AddInModule.ZoomLevel.Color, AddInModule.ZoomLevel.Standard}
      For Each custom In {False, True}
        If custom Then options.ResetCustomColors() Else options.ResetEditorFonts()
        ' The colour choice off: only the Color layout prints in colour.
        options.FontOptions.OutputInColor = False
        options.PageSetup.Zoom = layout
        Dim code = DirectCast(New PrintJob(options).Sample(ParseContext.ContextStyle.CSharp, Nothing, {"return ""s""; // c"}).Body.Children.Single(), S1RenderSourceCode)
        Dim texts = DirectCast(code.Children.Single(), RenderArea).Children.Cast(Of RenderParagraph).Single().Content.Cast(Of ParagraphText)
        Dim colourOf = Function(text As String) texts.First(Function(t) t.Text = text).Style.TextColor.ToArgb()
        Dim inColour As Boolean = layout = AddInModule.ZoomLevel.Color
        Assert.Equal({If(inColour, Color.Blue, Color.Black).ToArgb(), If(inColour, Color.Green, Color.Black).ToArgb(), If(inColour, Color.DarkRed, Color.Black).ToArgb()},
                     {colourOf("return"), colourOf("// c"), colourOf("""s""")})
      Next
    Next
  End Sub
End Class
