Imports BelveNex.PrintPreview
Imports C1.C1Preview

Namespace Support

  ''' <summary>
  ''' What a print job takes and how its document looks: the files the options let through, the
  ''' page and the code settings from the layout (PageSetup.Zoom) and the options, and each file's
  ''' lines through its language's parser. It holds no window, so it also runs where windows can't.
  ''' </summary>
  Friend Class PrintJob
    Friend Options As PrintSettings
    Friend Layout As AddInModule.ZoomLevel

    Friend Sub New(options As PrintSettings)
      Me.Options = options
      Layout = options.PageSetup.Zoom
    End Sub

    ''' <summary>
    ''' The Preview layout shows the document in the preview window instead of printing it.
    ''' </summary>
    Friend Function ToPreview() As Boolean
      Return Layout = AddInModule.ZoomLevel.Preview
    End Function

    ''' <summary>
    ''' A file is left out when it is designer-generated code (unless asked for) or when its name
    ''' or one of its folders matches an exclude pattern.
    ''' </summary>
    Friend Function Includes(fileName As String) As Boolean
      If Not Options.SourceOptions.OutputDesignerCode AndAlso fileName.IndexOf(".Designer.", StringComparison.OrdinalIgnoreCase) >= 0 Then Return False
      Return Not IsExcluded(fileName, Options.ExcludeFilesAndFolders)
    End Function

    ''' <summary>
    ''' The patterns are separated by ";" and may hold the wildcards of Like; case is ignored.
    ''' </summary>
    Friend Shared Function IsExcluded(fileName As String, patterns As String) As Boolean
      If String.IsNullOrEmpty(patterns) Then Return False
      Dim parts As String() = fileName.ToLowerInvariant().Split("\"c, "/"c)
      For Each pattern As String In patterns.ToLowerInvariant().Split(";"c)
        Dim p As String = pattern.Trim()
        If p <> "" AndAlso parts.Any(Function(part) part Like p) Then Return True
      Next
      Return False
    End Function

    Friend Shared Function KindOf(fileName As String) As AddInModule.LanguageKind
      If AddInModule.ExtensionsHelper Is Nothing Then Return AddInModule.LanguageKind.Unknown
      Return AddInModule.ExtensionsHelper.GetKind(IO.Path.GetExtension(fileName))
    End Function

    ''' <summary>
    ''' The parser of a language; Nothing prints the lines as plain code.
    ''' </summary>
    Friend Shared Function ParserFor(kind As AddInModule.LanguageKind, extension As String) As LineParser
      Select Case kind
        Case AddInModule.LanguageKind.Basic, AddInModule.LanguageKind.VisualBasic, AddInModule.LanguageKind.VBScript
          Return New BasicParser()
        Case AddInModule.LanguageKind.CSharp
          Return New SharpParser()
        Case AddInModule.LanguageKind.Cpp
          Return New CppParser()
        Case AddInModule.LanguageKind.JScript, AddInModule.LanguageKind.TypeScript
          Return New JScriptParser()
      End Select
      If String.Equals(extension, ".css", StringComparison.OrdinalIgnoreCase) Then Return New CssParser()
      Return Nothing
    End Function

    ''' <summary>
    ''' The parser of the options window's preview language.
    ''' </summary>
    Friend Shared Function ParserFor(language As ParseContext.ContextStyle) As LineParser
      Select Case language
        Case ParseContext.ContextStyle.VbNet, ParseContext.ContextStyle.VisualBasic, ParseContext.ContextStyle.VBScript
          Return New BasicParser()
        Case ParseContext.ContextStyle.CSharp
          Return New SharpParser()
        Case ParseContext.ContextStyle.CPlusPlus
          Return New CppParser()
        Case ParseContext.ContextStyle.JavaScript, ParseContext.ContextStyle.TypeScript
          Return New JScriptParser()
      End Select
      Return Nothing
    End Function

    ''' <summary>
    ''' Adds to files the physical files below a solution, project, project item or code element,
    ''' each with its project item.
    ''' </summary>
    Friend Shared Sub AddFiles(item As Object, files As IDictionary(Of String, EnvDTE.ProjectItem))
      If TypeOf item Is EnvDTE.Solution Then
        For Each project As EnvDTE.Project In CType(item, EnvDTE.Solution).Projects
          AddFiles(project, files)
        Next
      ElseIf TypeOf item Is EnvDTE.Project AndAlso CType(item, EnvDTE.Project).ProjectItems IsNot Nothing Then
        For Each child As EnvDTE.ProjectItem In CType(item, EnvDTE.Project).ProjectItems
          AddFiles(child, files)
        Next
      ElseIf TypeOf item Is EnvDTE.ProjectItem Then
        Dim projectItem As EnvDTE.ProjectItem = CType(item, EnvDTE.ProjectItem)
        If projectItem.Kind = EnvDTE.Constants.vsProjectItemKindPhysicalFile Then files(projectItem.FileNames(1)) = projectItem
        If projectItem.SubProject IsNot Nothing Then AddFiles(projectItem.SubProject, files)
        If projectItem.ProjectItems IsNot Nothing Then
          For Each child As EnvDTE.ProjectItem In projectItem.ProjectItems
            AddFiles(child, files)
          Next
        End If
      ElseIf TypeOf item Is EnvDTE.CodeElement Then
        AddFiles(CType(item, EnvDTE.CodeElement).ProjectItem, files)
      End If
    End Sub

    ''' <summary>
    ''' Leaves out the files that have no parser: a walk of the solution prints code files only.
    ''' </summary>
    Friend Shared Sub KeepCodeFiles(files As IDictionary(Of String, EnvDTE.ProjectItem))
      For Each fileName As String In files.Keys.ToArray()
        If ParserFor(KindOf(fileName), IO.Path.GetExtension(fileName)) Is Nothing Then files.Remove(fileName)
      Next
    End Sub

    ''' <summary>
    ''' A file's lines: its text in the editor when it is open there, else on disk; both split as
    ''' File.ReadAllLines splits, so a last line break gives no further line.
    ''' </summary>
    Friend Shared Function LinesOf(fileName As String, item As EnvDTE.ProjectItem) As String()
      If Not AddInModule.fnProjectItemIsAnOpenDoc(item) OrElse item.Document Is Nothing Then Return IO.File.ReadAllLines(fileName)
      Dim text As EnvDTE.TextDocument = CType(item.Document.Object("TextDocument"), EnvDTE.TextDocument)
      Dim lines As New List(Of String)
      Using reader As New IO.StringReader(text.StartPoint.CreateEditPoint().GetText(text.EndPoint))
        Dim line As String = reader.ReadLine()
        Do While line IsNot Nothing
          lines.Add(line)
          line = reader.ReadLine()
        Loop
      End Using
      Return lines.ToArray()
    End Function

    ''' <summary>
    ''' A document with the paper, orientation and margins of the options, of which a layout
    ''' overrides only its own part (Landscape the orientation, Borderless and Draft the margins),
    ''' duplex and fit-to-page, and the header and footer texts of the options. Without a paper in
    ''' the options (Custom) the new document keeps its own.
    ''' </summary>
    Friend Function NewDocument() As S1PrintDocument
      Dim doc As New S1PrintDocument()
      With Options.PageSetup
        Dim paper As System.Drawing.Printing.PaperKind = If(.PaperKind = System.Drawing.Printing.PaperKind.Custom, doc.PageLayout.PageSettings.PaperKind, .PaperKind)
        doc.SetPage(Layout = AddInModule.ZoomLevel.Landscape OrElse .Orientation = AddInModule.Orientation.Landscape, paper,
                    Margin(.Margins.Left), Margin(.Margins.Top), Margin(.Margins.Right), Margin(.Margins.Bottom))
      End With
      doc.Duplex = Layout = AddInModule.ZoomLevel.Duplex
      doc.FitToPage = Layout = AddInModule.ZoomLevel.FitToPage
      With Options.HeaderFooterOptions
        doc.SetPageHeader(If(.oHeaderStringsIn.oLeft.sText, ""), If(.oHeaderStringsIn.oCenter.sText, ""), If(.oHeaderStringsIn.oRight.sText, ""))
        doc.SetPageFooter(If(.oFooterStringsIn.oLeft.sText, ""), If(.oFooterStringsIn.oCenter.sText, ""), If(.oFooterStringsIn.oRight.sText, ""))
      End With
      Return doc
    End Function

    ''' <summary>
    ''' A margin of the options in their unit (centimetres or inches); none when borderless, narrow
    ''' for a draft.
    ''' </summary>
    Private Function Margin(value As Decimal) As Unit
      If Layout = AddInModule.ZoomLevel.Borderless Then Return "0mm"
      If Layout = AddInModule.ZoomLevel.Draft Then Return "10mm"
      Return New Unit(value, If(Options.PageSetup.Margins.Unit = ResourceLoader.kr(29552), UnitTypeEnum.Cm, UnitTypeEnum.Inch))
    End Function

    ''' <summary>
    ''' Colour in the Color layout, grey in the Grayscale layout, else as the options' colour choice
    ''' says; line numbers, collapsed outlines, the procedure divider, alternative line colours and
    ''' the font items of the colour mode (each span kind under its display item) from the options.
    ''' </summary>
    Friend Sub Configure(code As S1RenderSourceCode)
      code.OutputInColor = Layout = AddInModule.ZoomLevel.Color OrElse (Layout <> AddInModule.ZoomLevel.Grayscale AndAlso Options.FontOptions.OutputInColor)
      code.Grayscale = Layout = AddInModule.ZoomLevel.Grayscale
      code.OutputLineNumbers = Options.LineNumberOptions.OutputLineNumbers
      code.LineNumberInterval = Math.Max(1, CInt(Options.LineNumberOptions.Interval))
      code.OutputCodeInClosedOutlines = Options.SourceOptions.OutputCollapsedOutlines
      With Options.DividerDisplay(AddInModule.DocumentKind.Procedure)
        code.Divider = CType(.Kind, enDividerKind)
        code.DividerThickness = .LineItem.LineThickness
        code.DividerColor = .LineItem.LineColor
      End With
      code.UseAlternativeColors = Options.AlternativeLineOptions.UseAlternativeColors
      code.AlternativeBackColor = Options.AlternativeLineOptions.BackColor
      For Each kind As enSpanKind In [Enum].GetValues(GetType(enSpanKind))
        Dim item As clsFontItem = Options.FontOptions.CurrentFontItems.Font(PrintSettings.EditorItems(kind))
        If item IsNot Nothing Then code.KindFonts(kind) = item
      Next
    End Sub

    ''' <summary>
    ''' Renders one file's lines into code: the functions and properties among the outline items
    ''' are its procedures, numbering starts again as the reset scope says, outlines are its
    ''' collapsed regions, and comments are left out unless the options print them.
    ''' </summary>
    Friend Sub RenderFile(code As S1RenderSourceCode, parser As LineParser, lines As IEnumerable(Of String), items As SortedList, outlines As SortedList)
      Dim starts As New List(Of Integer)
      If items IsNot Nothing Then
        For Each item As AddInModule.OutlineItem In items.Values
          If item.StartLine > 0 AndAlso (item.Kind = EnvDTE.vsCMElement.vsCMElementFunction OrElse item.Kind = EnvDTE.vsCMElement.vsCMElementProperty) Then starts.Add(item.StartLine)
        Next
      End If
      Dim resets As New List(Of Integer)
      If Options.LineNumberOptions.ResetScope <> AddInModule.LineNumberResetScope.Never Then resets.Add(1)
      If Options.LineNumberOptions.ResetScope = AddInModule.LineNumberResetScope.StartOfProcedure Then resets.AddRange(starts)
      code.ProcedureStartLines = starts
      code.LineNumberResets = resets
      code.OutlinesByStartLineNumber = outlines
      code.RenderLines(lines.Select(Function(line) ParseLine(parser, line)).ToList())
    End Sub

    Private Function ParseLine(parser As LineParser, line As String) As clsCodeSpan()
      If parser Is Nothing Then Return {New clsCodeSpan(line, enSpanKind.Code)}
      Dim spans As clsCodeSpan() = parser.ParseLine(line)
      If Options.SourceOptions.OutputComments Then Return spans
      Return spans.Where(Function(span) span.Kind <> enSpanKind.Comment).ToArray()
    End Function

    ''' <summary>
    ''' The document of the files the options let through, all in code. render renders a file (with
    ''' its members and outlines); without it each file is read from disk and parsed by its
    ''' extension's language.
    ''' </summary>
    Friend Function Build(fileNames As IEnumerable(Of String), code As S1RenderSourceCode, render As Action(Of String)) As S1PrintDocument
      Dim doc As S1PrintDocument = NewDocument()
      Configure(code)
      For Each fileName As String In fileNames.Where(AddressOf Includes)
        If render Is Nothing Then
          RenderFile(code, ParserFor(KindOf(fileName), IO.Path.GetExtension(fileName)), IO.File.ReadAllLines(fileName), Nothing, Nothing)
        Else
          render(fileName)
        End If
      Next
      doc.Body.Children.Add(code)
      Return doc
    End Function

    ''' <summary>
    ''' The options window's sample: the lines in the preview language, the items its procedures.
    ''' </summary>
    Friend Function Sample(language As ParseContext.ContextStyle, items As SortedList, lines As IEnumerable(Of String)) As S1PrintDocument
      Dim code As New S1RenderSourceCode()
      Dim doc As S1PrintDocument = Build({}, code, Nothing)
      RenderFile(code, ParserFor(language), lines, items, Nothing)
      Return doc
    End Function
  End Class

End Namespace
