Namespace Support
<Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>
Partial Friend Class SolutionExplorerWindow
    Inherits MyCustomControls.CustomWindow
    Implements System.ComponentModel.INotifyPropertyChanged
    Implements System.Windows.Markup.IComponentConnector
    
    '''<summary>
    '''winSolutionExplorer Name Field
    '''</summary>
    Friend WithEvents winSolutionExplorer As SolutionExplorerWindow
    
    '''<summary>
    '''tcMain Name Field
    '''</summary>
    Friend WithEvents tcMain As System.Windows.Controls.TabControl
    
    '''<summary>
    '''tiExplorer Name Field
    '''</summary>
    Friend WithEvents tiExplorer As System.Windows.Controls.TabItem
    
    '''<summary>
    '''dpBrowse Name Field
    '''</summary>
    Friend WithEvents dpBrowse As System.Windows.Controls.DockPanel
    
    '''<summary>
    '''sbBrowse Name Field
    '''</summary>
    Friend WithEvents sbBrowse As System.Windows.Controls.Primitives.StatusBar
    
    '''<summary>
    '''txtSolutionExplorerStatus Name Field
    '''</summary>
    Friend WithEvents txtSolutionExplorerStatus As System.Windows.Controls.TextBlock
    
    '''<summary>
    '''grdBrowseClientArea Name Field
    '''</summary>
    Friend WithEvents grdBrowseClientArea As System.Windows.Controls.Grid
    
    '''<summary>
    '''ucWindowTitle Name Field
    '''</summary>
    Friend WithEvents ucWindowTitle As VScodePrint2015.AboutPanel
    
    '''<summary>
    '''tbpTopButtons Name Field
    '''</summary>
    Friend WithEvents tbpTopButtons As System.Windows.Controls.Primitives.ToolBarPanel
    
    '''<summary>
    '''tbPreview Name Field
    '''</summary>
    Friend WithEvents tbPreview As System.Windows.Controls.Button
    
    '''<summary>
    '''imgPreview Name Field
    '''</summary>
    Friend WithEvents imgPreview As System.Windows.Controls.Image
    
    '''<summary>
    '''lblPreview Name Field
    '''</summary>
    Friend WithEvents lblPreview As System.Windows.Controls.Label
    
    '''<summary>
    '''tbPrint Name Field
    '''</summary>
    Friend WithEvents tbPrint As System.Windows.Controls.Button
    
    '''<summary>
    '''imgPrint Name Field
    '''</summary>
    Friend WithEvents imgPrint As System.Windows.Controls.Image
    
    '''<summary>
    '''lblPrint Name Field
    '''</summary>
    Friend WithEvents lblPrint As System.Windows.Controls.Label
    
    '''<summary>
    '''tbExport Name Field
    '''</summary>
    Friend WithEvents tbExport As System.Windows.Controls.Button
    
    '''<summary>
    '''imgExport Name Field
    '''</summary>
    Friend WithEvents imgExport As System.Windows.Controls.Image
    
    '''<summary>
    '''lblExport Name Field
    '''</summary>
    Friend WithEvents lblExport As System.Windows.Controls.Label
    
    '''<summary>
    '''trwSolution Name Field
    '''</summary>
    Friend WithEvents trwSolution As BelveNex.Controls.wpfTreeview
    
    '''<summary>
    '''lblWait Name Field
    '''</summary>
    Friend WithEvents lblWait As System.Windows.Controls.TextBlock
    
    '''<summary>
    '''tbpBrowseButtons Name Field
    '''</summary>
    Friend WithEvents tbpBrowseButtons As System.Windows.Controls.Primitives.ToolBarPanel
    
    '''<summary>
    '''tbRefresh Name Field
    '''</summary>
    Friend WithEvents tbRefresh As System.Windows.Controls.Button
    
    '''<summary>
    '''imgRefresh Name Field
    '''</summary>
    Friend WithEvents imgRefresh As System.Windows.Controls.Image
    
    '''<summary>
    '''lblRefresh Name Field
    '''</summary>
    Friend WithEvents lblRefresh As System.Windows.Controls.Label
    
    '''<summary>
    '''tbSave Name Field
    '''</summary>
    Friend WithEvents tbSave As System.Windows.Controls.Button
    
    '''<summary>
    '''imgSave Name Field
    '''</summary>
    Friend WithEvents imgSave As System.Windows.Controls.Image
    
    '''<summary>
    '''lblSave Name Field
    '''</summary>
    Friend WithEvents lblSave As System.Windows.Controls.Label
    
    '''<summary>
    '''tbRestore Name Field
    '''</summary>
    Friend WithEvents tbRestore As System.Windows.Controls.Button
    
    '''<summary>
    '''imgRestore Name Field
    '''</summary>
    Friend WithEvents imgRestore As System.Windows.Controls.Image
    
    '''<summary>
    '''lblRestore Name Field
    '''</summary>
    Friend WithEvents lblRestore As System.Windows.Controls.Label
    
    '''<summary>
    '''tiRendering Name Field
    '''</summary>
    Friend WithEvents tiRendering As System.Windows.Controls.TabItem
    
    '''<summary>
    '''dpRender Name Field
    '''</summary>
    Friend WithEvents dpRender As System.Windows.Controls.DockPanel
    
    '''<summary>
    '''ucRenderingWindowTitle Name Field
    '''</summary>
    Friend WithEvents ucRenderingWindowTitle As VScodePrint2015.AboutPanel
    
    '''<summary>
    '''btnAbort Name Field
    '''</summary>
    Friend WithEvents btnAbort As System.Windows.Controls.Button
    
    '''<summary>
    '''sbRender Name Field
    '''</summary>
    Friend WithEvents sbRender As System.Windows.Controls.Primitives.StatusBar
    
    '''<summary>
    '''txtRenderingStatus Name Field
    '''</summary>
    Friend WithEvents txtRenderingStatus As System.Windows.Controls.TextBlock
    
    '''<summary>
    '''lblSolution Name Field
    '''</summary>
    Friend WithEvents lblSolution As System.Windows.Controls.Label
    
    '''<summary>
    '''grdSolutioneProgress Name Field
    '''</summary>
    Friend WithEvents grdSolutioneProgress As System.Windows.Controls.Grid
    
    '''<summary>
    '''cpSolutionProgress Name Field
    '''</summary>
    Friend WithEvents cpSolutionProgress As BelveNex.Controls.CircularProgress
    
    '''<summary>
    '''lblProject Name Field
    '''</summary>
    Friend WithEvents lblProject As System.Windows.Controls.Label
    
    '''<summary>
    '''grdProjectProgress Name Field
    '''</summary>
    Friend WithEvents grdProjectProgress As System.Windows.Controls.Grid
    
    '''<summary>
    '''cpProjectProgress Name Field
    '''</summary>
    Friend WithEvents cpProjectProgress As BelveNex.Controls.CircularProgress
    
    '''<summary>
    '''lblProjectItem Name Field
    '''</summary>
    Friend WithEvents lblProjectItem As System.Windows.Controls.Label
    
    '''<summary>
    '''grdProjectItemProgress Name Field
    '''</summary>
    Friend WithEvents grdProjectItemProgress As System.Windows.Controls.Grid
    
    '''<summary>
    '''ProjectItemProgress Name Field
    '''</summary>
    Friend WithEvents ProjectItemProgress As BelveNex.Controls.CircularProgress
    
    '''<summary>
    '''lblMember Name Field
    '''</summary>
    Friend WithEvents lblMember As System.Windows.Controls.Label
    
    '''<summary>
    '''lblOutputLinesCount Name Field
    '''</summary>
    Friend WithEvents lblOutputLinesCount As System.Windows.Controls.Label
    
    '''<summary>
    '''trwProgress Name Field
    '''</summary>
    Friend WithEvents trwProgress As BelveNex.Controls.wpfTreeview
    
    Private _contentLoaded As Boolean
    
    '''<summary>
    '''InitializeComponent
    '''</summary>
    <System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
     System.CodeDom.Compiler.GeneratedCodeAttribute("PresentationBuildTasks", "4.0.0.0")>  _
    Public Sub InitializeComponent() Implements System.Windows.Markup.IComponentConnector.InitializeComponent
        If _contentLoaded Then
            Return
        End If
        _contentLoaded = true
        Dim resourceLocater As System.Uri = New System.Uri("/VScodePrint2015;component/mainwindowuser.xaml", System.UriKind.Relative)
        
        System.Windows.Application.LoadComponent(Me, resourceLocater)
    End Sub
End Class
End Namespace
