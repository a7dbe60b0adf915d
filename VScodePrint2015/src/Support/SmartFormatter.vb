Imports VScodePrint2015

Namespace Support

    Friend Class SmartFormatter
        Private Const TAG_FILE_EXT As String = "clsSmartFormat"

        ''' <summary>
        ''' Both lists and the builder start empty, and m_ln and m_nextLevel start at zero.
        ''' </summary>
        Private m_sl As New Dictionary(Of String, EnvDTE.ProjectItem)(StringComparer.OrdinalIgnoreCase)

        Private m_SQLCode As Text.StringBuilder = New Text.StringBuilder()

        Private m_ln As Integer = 0

        Private m_ProgressWindow As SolutionProgressWindow

        Private m_nextLevel As Integer = 0

        Private m_tokens As List(Of String) = New List(Of String)()

        ''' <summary>
        ''' Reads the files of the solution's projects, with their project items, into m_sl, project
        ''' after project and item after item (with the folders and projects below it), while the
        ''' progress window shows the solution's and the current project's progress; Abort there
        ''' stops after the item in hand. m_ln counts the projects, m_nextLevel the items. Returns
        ''' m_sl, the files a Range command prints.
        ''' </summary>
        Friend Function InitPrjSettings() As Dictionary(Of String, EnvDTE.ProjectItem)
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
                        PrintJob.AddFiles(project.ProjectItems.Item(m_nextLevel), m_sl)
                        m_ProgressWindow.UpdateProjectProgress(project.Name, m_nextLevel, project.ProjectItems.Count)
                        If aborted Then Return m_sl
                    Next
                Next
            Finally
                m_ProgressWindow.Close()
            End Try
            Return m_sl
        End Function
    End Class 'SmartFormatter

End Namespace
