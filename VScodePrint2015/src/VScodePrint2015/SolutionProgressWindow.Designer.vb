Namespace VScodePrint2015
Partial Class SolutionProgressWindow
    Inherits MyCustomControls.CustomWindow
    Implements System.Windows.Markup.IComponentConnector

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

    Private _contentLoaded As Boolean

    '''<summary>
    '''InitializeComponent: loads the view SolutionProgressWindow.xaml, whose own generated code is left out of
    '''the build because this file holds the named fields.
    '''</summary>
    <System.Diagnostics.DebuggerNonUserCodeAttribute()>
    Public Sub InitializeComponent() Implements System.Windows.Markup.IComponentConnector.InitializeComponent
        If _contentLoaded Then
            Return
        End If
        _contentLoaded = True
        Dim resourceLocater As System.Uri = New System.Uri("/VScodePrint2015;component/vscodeprint2015/solutionprogresswindow.xaml", System.UriKind.Relative)

        System.Windows.Application.LoadComponent(Me, resourceLocater)
    End Sub

    '''<summary>
    '''Connect: the connection ids follow the order of the named elements in SolutionProgressWindow.xaml.
    '''</summary>
    <System.Diagnostics.DebuggerNonUserCodeAttribute(),
     System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Never)>
    Sub System_Windows_Markup_IComponentConnector_Connect(ByVal connectionId As Integer, ByVal target As Object) Implements System.Windows.Markup.IComponentConnector.Connect
        Select Case connectionId
            Case 1
                Me.winSmartFormatProgress = CType(target, VScodePrint2015.SolutionProgressWindow)
            Case 2
                Me.ucWindowTitle = CType(target, VScodePrint2015.AboutPanel)
            Case 3
                Me.btnAbort = CType(target, System.Windows.Controls.Button)
            Case 4
                Me.sbMain = CType(target, System.Windows.Controls.Primitives.StatusBar)
            Case 5
                Me.txtStatus = CType(target, System.Windows.Controls.TextBlock)
            Case 6
                Me.lblSolution = CType(target, System.Windows.Controls.Label)
            Case 7
                Me.grdSolutioneProgress = CType(target, System.Windows.Controls.Grid)
            Case 8
                Me.cpSolutionProgress = CType(target, BelveNex.Controls.CircularProgress)
            Case 9
                Me.lblProject = CType(target, System.Windows.Controls.Label)
            Case 10
                Me.grdProjectProgress = CType(target, System.Windows.Controls.Grid)
            Case 11
                Me.cpProjectProgress = CType(target, BelveNex.Controls.CircularProgress)
            Case Else
                Me._contentLoaded = True
        End Select
    End Sub
#End Region
End Class
End Namespace
