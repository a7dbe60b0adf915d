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
    
    '''<summary>
    '''Connect: the markup compiler's own code for mainwindowuser.xaml is left out of the build (this file
    '''holds the generated part), so the connection ids follow the order of the named elements and event
    '''handlers in that view.
    '''</summary>
    <System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
     System.CodeDom.Compiler.GeneratedCodeAttribute("PresentationBuildTasks", "4.0.0.0"),  _
     System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Never)>  _
    Sub System_Windows_Markup_IComponentConnector_Connect(ByVal connectionId As Integer, ByVal target As Object) Implements System.Windows.Markup.IComponentConnector.Connect
        Select Case connectionId
            Case 1
                Me.winSolutionExplorer = CType(target,Support.SolutionExplorerWindow)
            Case 2
                Me.tcMain = CType(target,System.Windows.Controls.TabControl)
            Case 3
                Me.tiExplorer = CType(target,System.Windows.Controls.TabItem)
            Case 4
                Me.dpBrowse = CType(target,System.Windows.Controls.DockPanel)
            Case 5
                Me.sbBrowse = CType(target,System.Windows.Controls.Primitives.StatusBar)
            Case 6
                Me.txtSolutionExplorerStatus = CType(target,System.Windows.Controls.TextBlock)
            Case 7
                Me.grdBrowseClientArea = CType(target,System.Windows.Controls.Grid)
            Case 8
                Me.ucWindowTitle = CType(target,VScodePrint2015.AboutPanel)
            Case 9
                Me.tbpTopButtons = CType(target,System.Windows.Controls.Primitives.ToolBarPanel)
            Case 10
                Me.tbPreview = CType(target,System.Windows.Controls.Button)
            Case 11
                Me.imgPreview = CType(target,System.Windows.Controls.Image)
            Case 12
                Me.lblPreview = CType(target,System.Windows.Controls.Label)
            Case 13
                Me.tbPrint = CType(target,System.Windows.Controls.Button)
            Case 14
                Me.imgPrint = CType(target,System.Windows.Controls.Image)
            Case 15
                Me.lblPrint = CType(target,System.Windows.Controls.Label)
            Case 16
                Me.tbExport = CType(target,System.Windows.Controls.Button)
            Case 17
                Me.imgExport = CType(target,System.Windows.Controls.Image)
            Case 18
                Me.lblExport = CType(target,System.Windows.Controls.Label)
            Case 19
                Me.trwSolution = CType(target,BelveNex.Controls.wpfTreeview)
            Case 20
                Me.lblWait = CType(target,System.Windows.Controls.TextBlock)
            Case 21
                Me.tbpBrowseButtons = CType(target,System.Windows.Controls.Primitives.ToolBarPanel)
            Case 22
                Me.tbRefresh = CType(target,System.Windows.Controls.Button)
            Case 23
                Me.imgRefresh = CType(target,System.Windows.Controls.Image)
            Case 24
                Me.lblRefresh = CType(target,System.Windows.Controls.Label)
            Case 25
                Me.tbSave = CType(target,System.Windows.Controls.Button)
            Case 26
                Me.imgSave = CType(target,System.Windows.Controls.Image)
            Case 27
                Me.lblSave = CType(target,System.Windows.Controls.Label)
            Case 28
                Me.tbRestore = CType(target,System.Windows.Controls.Button)
            Case 29
                Me.imgRestore = CType(target,System.Windows.Controls.Image)
            Case 30
                Me.lblRestore = CType(target,System.Windows.Controls.Label)
            Case 31
                AddHandler CType(target,System.Windows.Controls.Button).Click, New System.Windows.RoutedEventHandler(AddressOf Me.btnClose_Click)
            Case 32
                Me.tiRendering = CType(target,System.Windows.Controls.TabItem)
            Case 33
                Me.dpRender = CType(target,System.Windows.Controls.DockPanel)
            Case 34
                Me.ucRenderingWindowTitle = CType(target,VScodePrint2015.AboutPanel)
            Case 35
                Me.btnAbort = CType(target,System.Windows.Controls.Button)
            Case 36
                Me.sbRender = CType(target,System.Windows.Controls.Primitives.StatusBar)
            Case 37
                Me.txtRenderingStatus = CType(target,System.Windows.Controls.TextBlock)
            Case 38
                Me.lblSolution = CType(target,System.Windows.Controls.Label)
            Case 39
                Me.grdSolutioneProgress = CType(target,System.Windows.Controls.Grid)
            Case 40
                Me.cpSolutionProgress = CType(target,BelveNex.Controls.CircularProgress)
            Case 41
                Me.lblProject = CType(target,System.Windows.Controls.Label)
            Case 42
                Me.grdProjectProgress = CType(target,System.Windows.Controls.Grid)
            Case 43
                Me.cpProjectProgress = CType(target,BelveNex.Controls.CircularProgress)
            Case 44
                Me.lblProjectItem = CType(target,System.Windows.Controls.Label)
            Case 45
                Me.grdProjectItemProgress = CType(target,System.Windows.Controls.Grid)
            Case 46
                Me.ProjectItemProgress = CType(target,BelveNex.Controls.CircularProgress)
            Case 47
                Me.lblMember = CType(target,System.Windows.Controls.Label)
            Case 48
                Me.lblOutputLinesCount = CType(target,System.Windows.Controls.Label)
            Case 49
                AddHandler CType(target,System.Windows.Controls.ScrollViewer).PreviewMouseWheel, New System.Windows.Input.MouseWheelEventHandler(AddressOf Me.ScrollViewer_PreviewMouseWheel)
            Case 50
                Me.trwProgress = CType(target,BelveNex.Controls.wpfTreeview)
            Case Else
                Me._contentLoaded = True
        End Select
    End Sub
End Class
End Namespace
