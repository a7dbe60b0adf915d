Namespace Support
    Friend Class TraceLogger
        Private Shared m_TraceSwitch As BooleanSwitch
        Private Shared mo_TraceSwitch As TraceSwitch
        Private m_Stopwatch As System.Diagnostics.Stopwatch = New System.Diagnostics.Stopwatch
        ''' <summary>
        ''' Each instance creates a listener on a file in the temporary folder, named from the
        ''' assembly name plus a suffix.
        ''' </summary>
        Private m_TraceListener As System.Diagnostics.TextWriterTraceListener = New System.Diagnostics.TextWriterTraceListener(System.IO.Path.Combine(System.IO.Path.GetTempPath(), My.Application.Info.AssemblyName & ResourceLoader.Load_String_From_Text_File(25429)))

        Friend Sub New()

            ' AutoFlush is process-wide and affects every Trace listener, so each line reaches the
            ' file without an explicit Flush.
            System.Diagnostics.Trace.AutoFlush = True

            m_TraceSwitch = New BooleanSwitch(ResourceLoader.Load_String_From_Text_File(35041), ResourceLoader.Load_String_From_Text_File(35062))
            mo_TraceSwitch = New TraceSwitch(ResourceLoader.Load_String_From_Text_File(35147), ResourceLoader.Load_String_From_Text_File(35172))

        End Sub

        ''' <summary>
        ''' Turns on the entries of EnterFunction and Write, which otherwise need a verbose trace
        ''' switch.
        ''' </summary>
        Friend DetailedLogging As Boolean

        ''' <summary>
        ''' Lines reach the file only while the trace switch or DetailedLogging is on.
        ''' </summary>
        Friend Sub WriteLog(text As String)
            If m_TraceSwitch.Enabled OrElse DetailedLogging Then m_TraceListener.WriteLine(String.Format(AddInModule.InvariantCultureInfo, "{0:o} {1}", Now, text))
        End Sub

        Friend Sub WriteSection(text As String)
            WriteLog("")
            WriteLog(text)
        End Sub

        Friend Sub EnterFunction(className As String, funcName As String, info As String)
            If DetailedLogging OrElse mo_TraceSwitch.TraceVerbose Then WriteLog(String.Format(AddInModule.InvariantCultureInfo, "{0}.{1} {2}", className, funcName, info))
        End Sub

        Friend Sub Write(className As String, funcName As String, info As String)
            EnterFunction(className, funcName, info)
        End Sub

        ''' <summary>
        ''' Logs info with the milliseconds since the stopwatch last restarted.
        ''' </summary>
        Friend Sub WriteStatus(className As String, funcName As String, info As String)
            WriteLog(String.Format(AddInModule.InvariantCultureInfo, "{0}.{1}: {2} ({3} ms)", className, funcName, info, m_Stopwatch.ElapsedMilliseconds))
        End Sub

        ''' <summary>
        ''' Logs text with the elapsed milliseconds; restart starts the stopwatch again from 0.
        ''' </summary>
        Friend Sub WriteStatus(text As String, restart As Boolean)
            WriteLog(String.Format(AddInModule.InvariantCultureInfo, "{0} ({1} ms)", text, m_Stopwatch.ElapsedMilliseconds))
            If restart Then m_Stopwatch.Restart()
        End Sub

        Friend Sub WriteStatus()
            m_TraceListener.Flush()
        End Sub

        Friend Sub LogStatus(className As String, funcName As String, info As String)
            WriteStatus(className, funcName, info)
        End Sub

        Friend Sub WriteEntry(className As String, funcName As String, info As String)
            EnterFunction(className, funcName, info)
        End Sub

        ''' <summary>
        ''' Logs the step like WriteStatus and puts info on the host's status bar.
        ''' </summary>
        Friend Sub SetStatusText(className As String, funcName As String, info As String)
            WriteStatus(className, funcName, info)
            AddInModule.ProgressItem.MsgBarStat(info)
        End Sub

        Friend Sub ShowStatusText(className As String, funcName As String, info As String)
            SetStatusText(className, funcName, info)
        End Sub

        Friend Sub Log(className As String, funcName As String, info As String)
            Write(className, funcName, info)
        End Sub

    End Class

End Namespace
