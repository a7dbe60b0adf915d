Namespace Support
    Friend Class TraceLogger
        Private Shared m_TraceSwitch As BooleanSwitch
        Private Shared mo_TraceSwitch As TraceSwitch
        Private objWatchClass As System.Diagnostics.Stopwatch = New System.Diagnostics.Stopwatch
        ''' <summary>
        ''' Each instance creates a listener on a file in the temporary folder, named from the
        ''' assembly name plus a suffix.
        ''' </summary>
        Private mtraceListner As System.Diagnostics.TextWriterTraceListener = New System.Diagnostics.TextWriterTraceListener(System.IO.Path.Combine(System.IO.Path.GetTempPath(), My.Application.Info.AssemblyName & ResourceLoader.Load_String_From_Text_File(25429)))

        Friend Sub New()

            ' AutoFlush is process-wide and affects every Trace listener, so each line reaches the
            ' file without an explicit Flush.
            System.Diagnostics.Trace.AutoFlush = True

            m_TraceSwitch = New BooleanSwitch(ResourceLoader.Load_String_From_Text_File(35041), ResourceLoader.Load_String_From_Text_File(35062))
            mo_TraceSwitch = New TraceSwitch(ResourceLoader.Load_String_From_Text_File(35147), ResourceLoader.Load_String_From_Text_File(35172))

        End Sub


    End Class

End Namespace
