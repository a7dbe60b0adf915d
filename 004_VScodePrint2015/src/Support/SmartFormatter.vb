Imports VScodePrint2015

Namespace Support

    Friend Class SmartFormatter
        Private Const TAG_FILE_EXT As String = "clsSmartFormat"

        ''' <summary>
        ''' Both lists and the builder start empty, and m_ln and m_nextLevel start at zero.
        ''' </summary>
        Private m_sl As List(Of String) = New List(Of String)()

        Private m_SQLCode As Text.StringBuilder = New Text.StringBuilder()

        Private m_ln As Integer = 0

        Private m_ProgressWindow As SolutionProgressWindow

        Private m_nextLevel As Integer = 0

        Private m_tokens As List(Of String) = New List(Of String)()

        ''' <summary>
        ''' Reads the file names of the solution's projects into m_sl, project after project, while
        ''' the progress window shows the solution's and the current project's progress; Abort
        ''' there stops after the item in hand. m_ln counts the projects, m_nextLevel the items.
        ''' </summary>
        Friend Sub InitPrjSettings()
            Dim aborted As Boolean = False
            Dim solution As EnvDTE.Solution = AddInModule.HostApplication.Solution
            m_sl.Clear()
            m_ProgressWindow = New SolutionProgressWindow()
            AddHandler m_ProgressWindow.Cancelled, Sub(showOutput) aborted = True
            m_ProgressWindow.SolutionProgressVisibility = System.Windows.Visibility.Visible
            m_ProgressWindow.Show()
            Try
                For m_ln = 1 To solution.Projects.Count
                    Dim project As EnvDTE.Project = solution.Projects.Item(m_ln)
                    m_ProgressWindow.UpdateSolutionProgress(solution.FullName, m_ln, solution.Projects.Count)
                    If project.ProjectItems Is Nothing Then Continue For
                    For m_nextLevel = 1 To project.ProjectItems.Count
                        Dim item As EnvDTE.ProjectItem = project.ProjectItems.Item(m_nextLevel)
                        If item.FileCount > 0 Then m_sl.Add(item.FileNames(1))
                        m_ProgressWindow.UpdateProjectProgress(project.Name, m_nextLevel, project.ProjectItems.Count)
                        If aborted Then Return
                    Next
                Next
            Finally
                m_ProgressWindow.Close()
            End Try
        End Sub
    End Class 'SmartFormatter

End Namespace
