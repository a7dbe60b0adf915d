Imports VScodePrint2015

Namespace Support

    Friend Class SmartFormatter
        Private Const CLASS_NAME As String = "clsSmartFormat"

        ''' <summary>
        ''' Both lists and the builder start empty, and m_ProjectIndex and m_ItemIndex start at zero.
        ''' </summary>
        Private m_Files As New Dictionary(Of String, EnvDTE.ProjectItem)(StringComparer.OrdinalIgnoreCase)

        Private m_SQLCode As Text.StringBuilder = New Text.StringBuilder()

        Private m_ProjectIndex As Integer = 0

        Private m_ProgressWindow As SolutionProgressWindow

        Private m_ItemIndex As Integer = 0

        Private m_tokens As List(Of String) = New List(Of String)()

        ''' <summary>
        ''' Reads the files of the solution's projects, with their project items, into m_Files, project
        ''' after project and item after item (with the folders and projects below it), while the
        ''' progress window shows the solution's and the current project's progress; Abort there
        ''' stops after the item in hand. m_ProjectIndex counts the projects, m_ItemIndex the items. Returns
        ''' m_Files, the files a Range command prints.
        ''' </summary>
        Friend Function InitPrjSettings() As Dictionary(Of String, EnvDTE.ProjectItem)
            Dim aborted As Boolean = False
            Dim solution As EnvDTE.Solution = AddInModule.HostApplication.Solution
            m_Files.Clear()
            m_ProgressWindow = New SolutionProgressWindow()
            AddHandler m_ProgressWindow.Cancelled, Sub(showOutput) aborted = True
            m_ProgressWindow.SolutionProgressVisibility = System.Windows.Visibility.Visible
            m_ProgressWindow.Show()
            Try
                For m_ProjectIndex = 1 To solution.Projects.Count
                    Dim project As EnvDTE.Project = solution.Projects.Item(m_ProjectIndex)
                    m_ProgressWindow.UpdateSolutionProgress(solution.FullName, m_ProjectIndex, solution.Projects.Count)
                    If project.ProjectItems Is Nothing Then Continue For
                    For m_ItemIndex = 1 To project.ProjectItems.Count
                        PrintJob.AddFiles(project.ProjectItems.Item(m_ItemIndex), m_Files)
                        m_ProgressWindow.UpdateProjectProgress(project.Name, m_ItemIndex, project.ProjectItems.Count)
                        If aborted Then Return m_Files
                    Next
                Next
            Finally
                m_ProgressWindow.Close()
            End Try
            Return m_Files
        End Function
    End Class 'SmartFormatter

End Namespace
