Imports Xunit

''' <summary>
''' Documents built from a sample's lines through its language's parser, and the print jobs' files
''' from a solution of the host stand-in.
''' </summary>
<Collection("AddInModule.ExtensionsHelper")>
Public Class PrintJobTests

  Private Shared Function Build(parser As LineParser, code As S1RenderSourceCode, ParamArray source As String()) As S1PrintDocument
    Dim doc As New S1PrintDocument()
    code.RenderLines(source.Select(Function(l) parser.ParseLine(l)).ToList())
    doc.Body.Children.Add(code)
    Return doc
  End Function

  Private Shared Function SavedLines(doc As S1PrintDocument) As String()
    Dim file As String = System.IO.Path.GetTempFileName()
    doc.Save(file)
    Dim lines As String() = System.IO.File.ReadAllLines(file)
    System.IO.File.Delete(file)
    Return lines
  End Function

  <Fact>
  Public Sub VisualBasicSampleHasLineNumbersPerProcedureAndADividerBeforeEach()
    Dim code As New S1RenderSourceCode With {.OutputLineNumbers = True, .LineNumberInterval = 2, .LineNumberResets = {3, 6},
                                             .ProcedureStartLines = {3, 6}, .Divider = enDividerKind.Line, .DividerThickness = 1}
    Dim doc = Build(New BasicParser(), code, "Imports System", "Public Module M", "  Sub A()", "    Dim x = ""a"" ' one", "  End Sub", "  Sub B()", "    REM two", "  End Sub", "End Module")
    Assert.Equal({"      Imports System", "    2 Public Module M", "        Sub A()", "    2     Dim x = ""a"" ' one", "        End Sub",
                  "        Sub B()", "    2     REM two", "        End Sub", "    4 End Module"}, SavedLines(doc))
    Assert.Equal({False, True, True}, code.Children.Select(Function(b) b.Style.Borders.Top IsNot Nothing).ToArray())
  End Sub

  <Fact>
  Public Sub CSharpSampleIsColouredOnlyInColourAndLeavesOutTheCollapsedRegion()
    Dim source = {"using System;", "class C", "{", "    #region Helpers", "    void H() { }", "    #endregion", "    /* note */ string S() => @""x"";", "}"}
    Dim collapsed As New SortedList From {{4, New BelveNex.Outlines.Outline With {.StartLine = 4, .EndLine = 6}}}
    Dim keyword As New clsFontItem With {.Foreground = "#0000FF"}
    For Each inColour In {True, False}
      Dim code As New S1RenderSourceCode With {.OutputInColor = inColour, .OutlinesByStartLineNumber = collapsed}
      code.KindFonts(enSpanKind.Keyword) = keyword
      Dim saved = SavedLines(Build(New SharpParser(), code, source))
      Assert.Equal({"using System;", "class C", "{", "    #region Helpers", "    /* note */ string S() => @""x"";", "}"}, saved)
      Dim usingText = DirectCast(DirectCast(DirectCast(code.Children(0), RenderArea).Children(0), RenderParagraph).Content(0), ParagraphText)
      Assert.Equal("using", usingText.Text)
      Assert.Equal(If(inColour, Color.Blue, Color.Black).ToArgb(), usingText.Style.TextColor.ToArgb())
    Next
  End Sub

  <Fact>
  Public Sub CppSampleHasHeaderFooterTextsAndAPageBreakBeforeTheProcedure()
    Dim code As New S1RenderSourceCode With {.ProcedureStartLines = {4}, .Divider = enDividerKind.PageBreak}
    Dim doc = Build(New CppParser(), code, "#include <cstdio>", "/* two", "   lines */", "int main()", "{", "  return 0;", "}")
    doc.SetPageHeader("main.cpp", "", "#1")
    doc.SetPageFooter("", "#2", "")
    Dim header = DirectCast(doc.PageLayout.PageHeader, RenderTable)
    Assert.Equal({"main.cpp", "#1"}, {DirectCast(header.Cells(0, 0).RenderObject, RenderText).Text, DirectCast(header.Cells(0, 2).RenderObject, RenderText).Text})
    Assert.Equal("#2", DirectCast(DirectCast(doc.PageLayout.PageFooter, RenderTable).Cells(0, 1).RenderObject, RenderText).Text)
    Assert.Equal({BreakEnum.None, BreakEnum.Page}, code.Children.Select(Function(b) b.BreakBefore).ToArray())
    ' The comment's second line is one piece in the comment's style.
    Dim first = DirectCast(code.Children(0), RenderArea).Children.Cast(Of RenderParagraph).ToArray()
    Assert.Equal("   lines */", DirectCast(first(2).Content.Single(), ParagraphText).Text)
    Assert.Same(first(1).Content.Single().Style, first(2).Content.Single().Style)
    Assert.Equal(7, SavedLines(doc).Length)
  End Sub

  ''' <summary>
  ''' A folder of files (each name followed by its text) that the host stand-in takes as a solution.
  ''' </summary>
  Private Shared Function NewSolution(ParamArray files As String()) As String
    Dim folder As String = IO.Path.Combine(IO.Path.GetTempPath(), IO.Path.GetRandomFileName())
    For i As Integer = 0 To files.Length - 1 Step 2
      Dim path As String = IO.Path.Combine(folder, files(i))
      IO.Directory.CreateDirectory(IO.Path.GetDirectoryName(path))
      IO.File.WriteAllText(path, files(i + 1))
    Next
    Return folder
  End Function

  ''' <summary>
  ''' Runs test with the .VB and .CS files known as Visual Basic and C#.
  ''' </summary>
  Friend Shared Sub WithVbAndCs(test As Action)
    AddInModule.ExtensionsHelper = New VScodePrint2015.clsFileExtensions()
    Try
      AddInModule.ExtensionsHelper.AddEntry(".VB", AddInModule.LanguageKind.VisualBasic)
      AddInModule.ExtensionsHelper.AddEntry(".CS", AddInModule.LanguageKind.CSharp)
      test()
    Finally
      AddInModule.ExtensionsHelper = Nothing
    End Try
  End Sub

  <Fact>
  Public Sub TheSolutionWalkCollectsTheNestedCodeFilesAndPrintsThem()
    Dim folder = NewSolution("App/App.vbproj", "", "App/Module1.vb", "Module M" & vbLf, "App/readme.txt", "read me", "App/Forms/Form1.vb", "Class F" & vbLf,
                             "App/Lib/Lib.csproj", "", "App/Lib/C.cs", "class C { }")
    Dim files As New Dictionary(Of String, EnvDTE.ProjectItem)
    PrintJob.AddFiles(New VisualStudio.Host.HostServiceProvider(folder).Dte.Solution, files)
    WithVbAndCs(Sub()
                  PrintJob.KeepCodeFiles(files)
                  Assert.Equal({"Module1.vb", "Form1.vb", "C.cs"}, files.Keys.Select(AddressOf IO.Path.GetFileName))
                  Assert.Equal({"Module M", "Class F", "class C { }"}, SavedLines(New PrintJob(New PrintSettings()).Build(files.Keys, New S1RenderSourceCode(), Nothing)))
                End Sub)
    IO.Directory.Delete(folder, True)
  End Sub

  <Fact>
  Public Sub AFileOpenInTheEditorGivesTheLinesOfTheSavedFile()
    Dim folder = NewSolution("App.vbproj", "", "Module1.vb", "Module M" & vbCrLf & "End Module" & vbCrLf)
    Dim file As String = IO.Path.Combine(folder, "Module1.vb")
    Dim item As EnvDTE.ProjectItem = New VisualStudio.Host.HostServiceProvider(folder, file).Dte.ActiveDocument.ProjectItem
    Assert.True(AddInModule.fnProjectItemIsAnOpenDoc(item))
    Assert.Equal(IO.File.ReadAllLines(file), PrintJob.LinesOf(file, item))
    IO.Directory.Delete(folder, True)
  End Sub

  <Fact>
  Public Sub DuplexAndFitToPageReachWhatIsPrinted()
    Dim options As New PrintSettings()
    For Each layout In {AddInModule.ZoomLevel.Duplex, AddInModule.ZoomLevel.FitToPage, AddInModule.ZoomLevel.Standard}
      options.PageSetup.Zoom = layout
      Dim doc = New PrintJob(options).Build({}, New S1RenderSourceCode(), Nothing)
      doc.Print()
      Assert.Equal(layout = AddInModule.ZoomLevel.Duplex, doc.LastPrint.PrinterSettings.Duplex = Printing.Duplex.Vertical)
      Assert.Equal(layout = AddInModule.ZoomLevel.FitToPage, doc.LastPrint.PrintOptions.PageScaling = PageScalingEnum.FitToPrintableArea)
    Next
  End Sub
End Class
