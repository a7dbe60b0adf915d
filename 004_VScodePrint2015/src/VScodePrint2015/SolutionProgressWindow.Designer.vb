Namespace VScodePrint2015
Partial Class SolutionProgressWindow
    Inherits MyCustomControls.CustomWindow

#Region "XAML Window"

    Friend WithEvents winSmartFormatProgress As SolutionProgressWindow
    Friend WithEvents ucWindowTitle As AboutPanel
    Friend WithEvents btnAbort As System.Windows.Controls.Button
    Friend WithEvents sbMain As System.Windows.Controls.Primitives.StatusBar
    Friend WithEvents txtStatus As System.Windows.Controls.TextBlock
    Friend WithEvents lblSolution As System.Windows.Controls.Label
    Friend WithEvents grdSolutioneProgress As System.Windows.Controls.Grid
    Friend WithEvents cpSolutionProgress As BelveNex.Controls.CircularProgress
    Friend WithEvents lblProject As System.Windows.Controls.Label
    Friend WithEvents grdProjectProgress As System.Windows.Controls.Grid
    Friend WithEvents cpProjectProgress As BelveNex.Controls.CircularProgress
#End Region
End Class
End Namespace
