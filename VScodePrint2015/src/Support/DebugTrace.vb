' Sets up a boolean trace switch and a leveled trace switch from resource strings, names a trace
' file in the temp folder, and opens a log file for appending when LogFile is assigned. The fields
' are Shared, so each new instance replaces the switches, and every instance uses the same log
' stream.
Namespace Support
    Partial Friend Class DebugTrace

        Private Shared m_TraceSwitch As BooleanSwitch
        Private Shared mo_TraceSwitch As TraceSwitch
        Private Shared traceSource As String
        Private Shared strFileDirectoryName As String
        Private Shared strFileName As String

        Private Shared logStream As System.IO.FileStream

        Friend Sub New()
            m_TraceSwitch = New BooleanSwitch(ResourceLoader.Load_String_From_Text_File(35041), ResourceLoader.Load_String_From_Text_File(35062))
            mo_TraceSwitch = New TraceSwitch(ResourceLoader.Load_String_From_Text_File(35147), ResourceLoader.Load_String_From_Text_File(35172))
            ' The file name ends in the current tick count, formatted through a resource string,
            ' so constructions at different ticks get different names.
            AddInModule.DebugTraceFile = System.IO.Path.Combine(System.IO.Path.GetTempPath(), My.Application.Info.AssemblyName & String.Format(ResourceLoader.Load_String_From_Text_File(35496), Now.Ticks))
        End Sub

        Friend Property TraceEnabled As Boolean
            Get
                Return m_TraceSwitch.Enabled
            End Get
            Set(value As Boolean)
                m_TraceSwitch.Enabled = value
            End Set
        End Property

        Friend WriteOnly Property EnableTrace As Boolean
            Set(value As Boolean)
                m_TraceSwitch.Enabled = value
            End Set
        End Property

        Friend Property LogFile As String
            Get
                Return strFileName
            End Get
            Set(value As String)
                strFileName = value
                ' The new name is opened at once, and OpenLogFile closes the stream of the
                ' previous name first.
                OpenLogFile(LogFile)
            End Set
        End Property

        ''' <summary>
        ''' Closes the file opened before and opens fileName for appending.
        ''' </summary>
        Private Sub OpenLogFile(ByVal fileName As String)
            If logStream IsNot Nothing Then logStream.Close()
            strFileDirectoryName = System.IO.Path.GetDirectoryName(fileName)
            ' Append creates the file if it is missing, and FileShare.Read lets other readers open
            ' it while this stream holds it.
            logStream = New System.IO.FileStream(fileName, System.IO.FileMode.Append, System.IO.FileAccess.Write, System.IO.FileShare.Read)
        End Sub

    End Class
End Namespace
