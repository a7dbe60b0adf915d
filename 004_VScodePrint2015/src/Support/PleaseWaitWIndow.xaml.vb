Namespace Support
Partial Friend Class GenerateProgressWindow

    Friend WithEvents winGenerateProgress As GenerateProgressWindow
    ''' <summary>
    ''' Uses the same AboutPanel title control as the solution progress window.
    ''' </summary>
    Friend WithEvents ucWindowTitle As VScodePrint2015.AboutPanel
    Friend WithEvents btnAbort As System.Windows.Controls.Button
    Friend WithEvents lblNotice As System.Windows.Controls.TextBlock
    Friend WithEvents txtStatus As System.Windows.Controls.TextBlock
End Class
End Namespace
