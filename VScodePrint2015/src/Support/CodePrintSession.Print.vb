Imports BelveNex.PrintPreview

Namespace Support
    Partial Friend Class CodePrintSession

        ''' <summary>
        ''' The files of the print job in hand and their project items (Nothing for a file outside
        ''' the solution).
        ''' </summary>
        Private m_jobItems As New Dictionary(Of String, EnvDTE.ProjectItem)(StringComparer.OrdinalIgnoreCase)
        Private m_job As PrintJob

        ''' <summary>
        ''' The print commands: Normal prints the active document, High every code file of the
        ''' solution, Low the code files of the items selected in Solution Explorer (the solution's
        ''' node stands for the whole solution).
        ''' </summary>
        Friend Sub PrintCodeToPrinter(ByVal quality As AddInModule.PrintQuality, ByVal window As SolutionExplorerWindow)
            m_jobItems.Clear()
            Select Case quality
                Case AddInModule.PrintQuality.Normal
                    Dim doc As EnvDTE.Document = AddInModule.HostApplication.ActiveDocument
                    If doc IsNot Nothing Then m_jobItems(doc.FullName) = doc.ProjectItem
                Case AddInModule.PrintQuality.High
                    PrintJob.AddFiles(AddInModule.HostApplication.Solution, m_jobItems)
                Case AddInModule.PrintQuality.Low
                    For Each selected As EnvDTE.SelectedItem In AddInModule.HostApplication.SelectedItems
                        PrintJob.AddFiles(If(selected.ProjectItem, If(CObj(selected.Project), AddInModule.HostApplication.Solution)), m_jobItems)
                    Next
            End Select
            PrintFiles(m_jobItems, quality <> AddInModule.PrintQuality.Normal, window)
        End Sub

        ''' <summary>
        ''' Prints the files, only those that have a parser when codeOnly; the Range commands hand
        ''' in the files of SmartFormatter's walk of the solution. The Preview layout shows the
        ''' document in the preview window; the other layouts print it.
        ''' </summary>
        Friend Sub PrintFiles(ByVal files As Dictionary(Of String, EnvDTE.ProjectItem), ByVal codeOnly As Boolean, ByVal window As SolutionExplorerWindow)
            m_jobItems = files
            If codeOnly Then PrintJob.KeepCodeFiles(files)
            Dim document As S1PrintDocument = BuildDocument(window, AddInModule.PrintSettings.PageSetup.Zoom)
            If m_job.ToPreview() Then
                ShowPreview(document)
            Else
                document.Print()
            End If
        End Sub

        ''' <summary>
        ''' The solution-tree window's Preview, Print and Export of the files of the checked nodes,
        ''' in the layout the window chose (PrintSettings.Current.Zoom).
        ''' </summary>
        Friend Sub Execute(ByVal quality As AddInModule.PrintQuality, ByVal window As SolutionExplorerWindow)
            m_jobItems.Clear()
            For Each item As Object In window.CheckedItems()
                PrintJob.AddFiles(item, m_jobItems)
            Next
            Dim document As S1PrintDocument = BuildDocument(window, AddInModule.PrintSettings.Current.Zoom)
            Select Case quality
                Case AddInModule.PrintQuality.Preview
                    ShowPreview(document)
                Case AddInModule.PrintQuality.Print
                    document.Print()
                Case AddInModule.PrintQuality.Export
                    Using dialog As New System.Windows.Forms.SaveFileDialog()
                        dialog.FileName = SolutionName
                        If dialog.ShowDialog() = System.Windows.Forms.DialogResult.OK Then document.Save(dialog.FileName)
                    End Using
            End Select
        End Sub

        ''' <summary>
        ''' The options window's sample document of the given lines in the preview language.
        ''' </summary>
        Friend Function SampleDocument(ByVal language As ParseContext.ContextStyle, ByVal items As SortedList, ByVal lines As Microsoft.VisualBasic.Collection) As S1PrintDocument
            Return New PrintJob(AddInModule.PrintSettings).Sample(language, items, lines.Cast(Of Object).Select(Function(line) CStr(line)))
        End Function

        ''' <summary>
        ''' The document of the job's files in the layout, each rendered by the renderer of its
        ''' language, while the progress window shows the file in hand; Abort there leaves the
        ''' remaining files out.
        ''' </summary>
        Private Function BuildDocument(ByVal window As SolutionExplorerWindow, ByVal layout As AddInModule.ZoomLevel) As S1PrintDocument
            m_job = New PrintJob(AddInModule.PrintSettings) With {.Layout = layout}
            m_sourceRender = New S1RenderSourceCode()
            m_renderBasic = New RenderBasic(window, m_sourceRender, New SortedList(), m_indexCache, New SortedList())
            m_renderCpp = New RenderCpp(window, m_sourceRender, New SortedList(), m_indexCache, New SortedList())
            m_renderCss = New RenderCss(window, m_sourceRender, New SortedList(), m_indexCache, New SortedList())
            m_basicPageRenderer = New BasicPageRenderer(window, m_sourceRender, m_sortedPages, m_indexCache, New SortedList())
            m_basicTableRenderer = New BasicTableRenderer(window, m_sourceRender, m_sortedPages, m_indexCache, New SortedList())
            m_textPageRenderer = New TextPageRenderer(window, m_sourceRender, m_sortedPages, m_indexCache, New SortedList())
            m_fontMappedRenderer = New FontMappedRenderer(window, m_sourceRender, m_sortedPages, m_indexCache, New SortedList())
            m_progressWindow = New GenerateProgressWindow()
            m_progressWindow.Show()
            Try
                m_docBody = m_job.Build(m_jobItems.Keys.ToArray(), m_sourceRender, Sub(fileName) RenderNext(fileName, window))
            Finally
                m_progressWindow.Close()
            End Try
            Return m_docBody
        End Function

        ''' <summary>
        ''' Shows the file in the progress window and lets the window handle its input, Abort
        ''' included, before the file is rendered.
        ''' </summary>
        Private Sub RenderNext(ByVal fileName As String, ByVal window As SolutionExplorerWindow)
            m_progressWindow.txtStatus.Text = fileName
            AddInModule.DoEvents()
            If Not m_progressWindow.IsAborted Then RenderItem(fileName, window)
        End Sub

        ''' <summary>
        ''' Renders one file: its text from the editor when it is open, else from disk; its members
        ''' from the code model and its collapsed regions when it is open.
        ''' </summary>
        Private Sub RenderItem(ByVal fileName As String, ByVal window As SolutionExplorerWindow)
            Dim item As EnvDTE.ProjectItem = m_jobItems(fileName)
            Dim members As SortedList = Nothing
            Dim outlines As SortedList = Nothing
            If AddInModule.fnProjectItemIsAnOpenDoc(item) AndAlso item.Document IsNot Nothing Then
                outlines = New BelveNex.Outlines.Outlines().GetCollapsedRegions(fileName, AddInModule.HostApplication)
                If CodeItems IsNot Nothing AndAlso item.FileCodeModel IsNot Nothing Then
                    AddInModule.ActiveProjectItem = item
                    CodeItems.ScanProjectItem(item, window)
                    members = CodeItems.Items
                End If
            End If
            RendererFor(PrintJob.KindOf(fileName), IO.Path.GetExtension(fileName)).Render(m_job, PrintJob.LinesOf(fileName, item), members, outlines)
        End Sub

        ''' <summary>
        ''' The renderer of a language, as PrintJob.ParserFor picks its parser; plain lines go
        ''' through the font-mapped renderer.
        ''' </summary>
        Private Function RendererFor(ByVal kind As AddInModule.LanguageKind, ByVal extension As String) As RenderBase
            Select Case kind
                Case AddInModule.LanguageKind.Basic, AddInModule.LanguageKind.VisualBasic
                    Return m_renderBasic
                Case AddInModule.LanguageKind.VBScript
                    Return m_textPageRenderer
                Case AddInModule.LanguageKind.CSharp
                    Return m_basicTableRenderer
                Case AddInModule.LanguageKind.Cpp
                    Return m_renderCpp
                Case AddInModule.LanguageKind.JScript, AddInModule.LanguageKind.TypeScript
                    Return m_basicPageRenderer
            End Select
            If String.Equals(extension, ".css", StringComparison.OrdinalIgnoreCase) Then Return m_renderCss
            Return m_fontMappedRenderer
        End Function

        ''' <summary>
        ''' Shows the document in the preview window, in the layout's orientation and colour, the
        ''' whole page for FitToPage. The window's last bounds, zoom and tab width are stored when it
        ''' has closed, so that the next preview opens as this one closed.
        ''' </summary>
        Private Sub ShowPreview(ByVal document As S1PrintDocument)
            m_frmPreview = New VScodePrint2015.winPrintPreview()
            With m_frmPreview.PrintPreviewControl.S1PrintPreviewControl
                .Landscape = document.PageLayout.PageSettings.Landscape
                .ColorMode = m_job.Layout = AddInModule.ZoomLevel.Color
                If document.FitToPage Then .ZoomMode = C1.Win.C1Preview.ZoomModeEnum.WholePage
            End With
            VScodePrint2015.VScodePrintCommands.SetOwnerWindow(m_frmPreview)
            m_frmPreview.ShowDialog()
            Dim store As New XmlAttributeStore
            store.Serialize(AddInModule.PrintSettings.SettingsFile, New Dictionary(Of String, Object) From {{"Settings", AddInModule.PrintSettings.Settings}})
        End Sub

        ''' <summary>
        ''' The preview window attaches to its preview control when its content is rendered; the
        ''' document is shown from then on, so that the control's PreviewReady reaches the window.
        ''' </summary>
        Private Sub m_frmPreview_ContentRendered(ByVal sender As Object, ByVal e As EventArgs) Handles m_frmPreview.ContentRendered
            m_frmPreview.PrintPreviewControl.S1PrintPreviewControl.Document = m_docBody
        End Sub

    End Class
End Namespace
