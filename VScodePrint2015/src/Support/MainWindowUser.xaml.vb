Imports System.ComponentModel
Imports System.IO
Imports System.Reflection
Imports System.Runtime.InteropServices
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Input
Imports System.Windows.Interop
Imports EnvDTE
Imports EnvDTE80
Imports BelveNex.Controls
Imports BelveNex.SolutionEnumerator
Imports MyCustomControls
Namespace Support
Partial Friend Class SolutionExplorerWindow

#Region "Variables"

    Private Const WindowName As String = "winSolutionExplorer"
    Private Const SW_SHOWMINIMIZED As Integer = 2
    Private Const SW_SHOWNORMAL As Integer = 1
    Private Const SW_SHOWMAXIMIZED As Integer = 3
    Private Const WPF_RESTORETOMAXIMIZED As Integer = 2

    Private m_SolutionNodes As SortableObservableCollection
    Private csProjectName As String = ""                    'Holder for current project name.
    Private WithEvents m_CodeModelEvents As EnvDTE80.CodeModelEvents  'link events so that we can later disconnect
    Private m_ImageListPath As String
    Private miErrors As Integer = 0
    Private mbSignToolFinished As Boolean = False
    Private mbTreeBuilt As Boolean = False
    Private mhtTriplets As New Hashtable
    Private moCodeProcessor As CodePrintSession
    Private mdePIBuildInit As Integer
    Private m_ProjItem As EnvDTE.ProjectItem
    Private WithEvents m_ProjectItemsEvents As EnvDTE.ProjectItemsEvents
    Private WithEvents m_ProjectsEvents As EnvDTE.ProjectsEvents
    Private WithEvents m_SolutionEvents As EnvDTE.SolutionEvents
    Private WithEvents m_SolutionHierarchy As EnumerateSolution
    Private m_sortDescriptionsSolutionExplorer As System.ComponentModel.SortDescriptionCollection
    Private m_LoaderWindow As SolutionLoaderProgressWindow
#End Region 'Variables

    Public Sub New()
        InitializeComponent()
        ' InitializeComponent must run first, because trwSolution and its image list are used
        ' below.
        Dim sAssemblyFolder As String = Path.GetDirectoryName(Assembly.GetExecutingAssembly().CodeBase)
        m_ImageListPath = Path.Combine(sAssemblyFolder, ResourceLoader.GetString(65600)).Replace(ResourceLoader.GetString(65655), "")
        ' The image list is filled before EnumerateSolution receives trwSolution.NodesImageList.
        InitializeImageList()
        m_SolutionHierarchy = New EnumerateSolution(AddInModule.HostApplication, trwSolution.NodesImageList, m_ImageListPath, False)
        ConnectSolutionEvents()
        AddHandler m_SolutionHierarchy.Changed, AddressOf m_SolutionHierarchy_Changed
    End Sub

#Region "Window Move"
    ''' <summary>
    ''' Field order matches the native POINT and is needed for WINDOWPLACEMENT to marshal correctly.
    ''' </summary>
    <Serializable>
    <StructLayout(LayoutKind.Sequential)>
    Public Structure POINT
        Public X As Integer
        Public Y As Integer

        Public Sub New(ByVal newX As Integer, ByVal newY As Integer)
            Me.X = newX
            Me.Y = newY
        End Sub
    End Structure

    ''' <summary>
    ''' Field order matches the native RECT and is needed for WINDOWPLACEMENT to marshal correctly.
    ''' </summary>
    <Serializable>
    <StructLayout(LayoutKind.Sequential)>
    Public Structure RECT
        Public Left As Integer
        Public Top As Integer
        Public Right As Integer
        Public Bottom As Integer

        Public Sub New(ByVal newLeft As Integer, ByVal newTop As Integer, ByVal newRight As Integer, ByVal newBottom As Integer)
            Me.Left = newLeft
            Me.Top = newTop
            Me.Right = newRight
            Me.Bottom = newBottom
        End Sub
    End Structure

    ''' <summary>
    ''' Sequential layout keeps the fields in the native WINDOWPLACEMENT order, so no field may be
    ''' reordered, added or removed. The type is Serializable so it can be kept in the settings
    ''' store.
    ''' </summary>
    <Serializable>
    <StructLayout(LayoutKind.Sequential)>
    Public Structure WINDOWPLACEMENT
        Public length As Integer
        Public flags As Integer
        Public showCmd As Integer
        Public minPosition As POINT
        Public maxPosition As POINT
        Public normalPosition As RECT
    End Structure

    <DllImport("user32.dll", EntryPoint:="GetWindowPlacement")>
    Private Shared Function GetWindowPlacement(ByVal hWnd As IntPtr, ByRef lpwndpl As WINDOWPLACEMENT) As Boolean
    End Function

    <DllImport("user32.dll", EntryPoint:="SetWindowPlacement")>
    Private Shared Function SetWindowPlacement(ByVal hWnd As IntPtr, ByRef lpwndpl As WINDOWPLACEMENT) As Boolean
    End Function

    <DllImport("user32.dll", EntryPoint:="ReleaseCapture")>
    Public Shared Function ReleaseCapture() As Boolean
    End Function

    <DllImport("user32.dll", EntryPoint:="SendMessage")>
    Public Shared Function SendMessage(ByVal hWnd As IntPtr, ByVal wMsg As Integer, ByVal wParam As Integer, ByVal lParam As Integer) As Integer
    End Function
    Private Const WM_NCLBUTTONDOWN As Integer = &HA1
    Private Const HTCAPTION As Integer = 2


    ''' <summary>
    ''' Handing a left-button press to Windows as a caption click lets the window be dragged by any
    ''' part of its surface. ReleaseCapture has to run first, because WPF holds mouse capture during
    ''' the press and the system drag loop would not start while it does.
    ''' </summary>
    Private Sub Window_MouseDown(ByVal sender As Object, ByVal e As MouseButtonEventArgs) Handles Me.MouseDown
        If e.LeftButton = MouseButtonState.Pressed Then
            ReleaseCapture()
            Dim hwndSource As HwndSource = CType(PresentationSource.FromVisual(Me), HwndSource)
            Dim handle As IntPtr = hwndSource.Handle
            SendMessage(handle, WM_NCLBUTTONDOWN, HTCAPTION, 0)
        End If
    End Sub

    Friend WriteOnly Property CodeProcessor() As CodePrintSession
        Set(value As CodePrintSession)
            moCodeProcessor = value
        End Set
    End Property
#End Region 'Window Move
#Region "Event Handlers"
    Private Sub btnClose_Click(sender As Object, e As System.Windows.RoutedEventArgs)
        Close()
    End Sub

    Private Sub tbExport_Click(sender As Object, e As System.EventArgs) Handles tbExport.Click
        Dim sInfo As String = ""
        Try
            AddInModule.Logger.Write(ResourceLoader.GetString(24886), ResourceLoader.GetString(62954), "")
            txtSolutionExplorerStatus.Text = ""
            Dim quality As AddInModule.PrintQuality = AddInModule.PrintQuality.Export
            ' Each output command sets the shared zoom to fit width before rendering, and the
            ' setting persists in PrintSettings.Current.
            AddInModule.PrintSettings.Current.Zoom = AddInModule.ZoomLevel.FitWidth
            ' Export goes ahead only when the add-in is collated and the tree has nodes. Otherwise
            ' the user only sees the message.
            If quality = AddInModule.PrintQuality.Export And Not AddInModule.IsCollated Then
                Dim result As MsgBoxResult = AddInModule.ShowMessage(String.Format(AddInModule.MessageCatalog.GetMessage(AddInModule.CommandId.Export, ResourceLoader.GetString(37294)), ResourceLoader.GetString(36057)), "", MsgBoxStyle.Information Or MsgBoxStyle.MsgBoxSetForeground)
            ElseIf Not (trwSolution.Nodes.Count < 1) Then
                moCodeProcessor.Execute(quality, Me)
            End If
        Catch ex As Exception
            AddInModule.HandleError(ex, sInfo)
        End Try
    End Sub

    Private Sub tbPreview_Click(sender As Object, e As System.EventArgs) Handles tbPreview.Click
        Dim sInfo As String = ""
        Try
            AddInModule.Logger.Write(ResourceLoader.GetString(24886), ResourceLoader.GetString(62983), "")
            txtSolutionExplorerStatus.Text = ""
            Dim quality As AddInModule.PrintQuality = AddInModule.PrintQuality.Preview
            AddInModule.PrintSettings.Current.Zoom = AddInModule.ZoomLevel.FitWidth
            ' An empty tree renders nothing and shows no message.
            If Not (trwSolution.Nodes.Count < 1) Then
                moCodeProcessor.Execute(quality, Me)
            End If
        Catch ex As Exception
            AddInModule.HandleError(ex, sInfo)
        Finally
        End Try
    End Sub

    Private Sub tbPrint_Click(sender As Object, e As System.EventArgs) Handles tbPrint.Click
        Dim sInfo As String = ""
        Try
            AddInModule.Logger.Write(ResourceLoader.GetString(24886), ResourceLoader.GetString(63014), "")
            txtSolutionExplorerStatus.Text = ""
            Dim quality As AddInModule.PrintQuality = AddInModule.PrintQuality.Print
            AddInModule.PrintSettings.Current.Zoom = AddInModule.ZoomLevel.FitWidth
            If Not (trwSolution.Nodes.Count < 1) Then
                moCodeProcessor.Execute(quality, Me)
            End If
        Catch ex As Exception
            AddInModule.HandleError(ex, sInfo)
        Finally
        End Try
    End Sub

    Private Sub tbRefresh_Click(sender As Object, e As System.EventArgs) Handles tbRefresh.Click
        Dim sInfo As String = ""
        Try
            AddInModule.Logger.Write(ResourceLoader.GetString(24886), ResourceLoader.GetString(63041), "")
            ' Set before the rebuild so BuildSolutionExplorerTree sees the forced refresh.
            AddInModule.ForceRefresh = True
            BuildSolutionExplorerTree()
        Catch ex As Exception
            AddInModule.HandleError(ex, sInfo)
        End Try
    End Sub

    Private Sub tbRestore_Click(sender As Object, e As System.EventArgs) Handles tbRestore.Click
        Dim sInfo As String = ""
        Try
            AddInModule.Logger.Write(ResourceLoader.GetString(24886), ResourceLoader.GetString(63072), "")
            RestoreTreeState()
        Catch ex As Exception
            AddInModule.HandleError(ex, sInfo)
        End Try
    End Sub

    Private Sub tbSave_Click(sender As Object, e As System.EventArgs) Handles tbSave.Click
        Dim sInfo As String = ""
        Try
            AddInModule.Logger.Write(ResourceLoader.GetString(24886), ResourceLoader.GetString(63041), "")
            SaveTreeState()
        Catch ex As Exception
            AddInModule.HandleError(ex, sInfo)
        End Try
    End Sub

    Private Sub ScrollViewer_PreviewMouseWheel(sender As Object, e As MouseWheelEventArgs)
        Dim scv As ScrollViewer = CType(sender, ScrollViewer)
        ' Each wheel notch moves exactly one line whatever the size of Delta. Marking the event
        ' handled stops the default wheel scrolling from also running.
        If e.Delta > 0 Then
            scv.LineUp()
        Else
            scv.LineDown()
        End If
        e.Handled = True
    End Sub

    ''' <summary>
    ''' Fires when a TreeView node is collapsed.
    ''' </summary>
    ''' <param name="tnThisNode"></param>
    ''' <param name="e"></param>
    ''' <remarks></remarks>
    Private Sub trwSolution_Collapsed(tnThisNode As TreeNode,
                                      e As RoutedEventArgs) Handles trwSolution.Collapsed
    End Sub

    Private Sub trwSolution_Expanded(tnNode As TreeNode,
                                     e As RoutedEventArgs) Handles trwSolution.Expanded
        ' Children are loaded on the first expand only. Population comes before sorting so the
        ' newly added children are included in the sort, and each node is sorted once.
        If tnNode.hasChildren Then
            If Not tnNode.isPopulated Then
                Dim NodeTag As AddInModule.NodeTag = tnNode.Tag
                PopulateChildren(tnNode, NodeTag.Item)
            End If
            If Not tnNode.IsSorted Then
                tnNode.SortChildrenByFolderThenByName()
            End If
        End If
    End Sub

    Private Sub trwSolution_Selected(tvItem As TreeNode,
                                     e As RoutedEventArgs) Handles trwSolution.Selected
        Dim NodeTag As AddInModule.NodeTag = tvItem.Tag
        If AddInModule.IsDeveloper Then
            Me.txtSolutionExplorerStatus.Text = String.Format(ResourceLoader.GetString(64857), tvItem.Level, tvItem.Text, tvItem.SortSequence, System.IO.Path.GetFileName(tvItem.ImageFilename), NodeTag.Anchor IsNot Nothing)
        End If
    End Sub

    Protected Overrides Sub OnClosing(e As CancelEventArgs)
        ' The base call raises Closing, so winSolutionExplorer_Closing has already run and may
        ' have cancelled the close to hide the window instead. The placement is stored on every
        ' close attempt, including one that only hides.
        MyBase.OnClosing(e)

        'Store size and position 
        Dim Wp As New WINDOWPLACEMENT
        ' GetWindowPlacement requires length to hold the structure size before the call, or it
        ' fails.
        Wp.length = Marshal.SizeOf(GetType(WINDOWPLACEMENT))

        Dim Success = GetWindowPlacement(New WindowInteropHelper(Me).Handle, Wp)
        If Success Then
            SettingsAccess.Settings.SolutionExplorerWindowPlacement = Wp
        End If
        ' Settings are saved even when reading the placement failed, leaving the last stored
        ' placement in place.
        SettingsAccess.Settings.Save()
    End Sub

    Protected Overrides Sub OnSourceInitialized(e As EventArgs)
        MyBase.OnSourceInitialized(e)
        'Restore size and position 
        Try
            Dim Wp As WINDOWPLACEMENT = SettingsAccess.Settings.SolutionExplorerWindowPlacement

            'Skip the restore when the stored rectangle has no width or no height
            If (Wp.normalPosition.Right = 0) And (Wp.normalPosition.Left = 0) Or (Wp.normalPosition.Top = 0) And (Wp.normalPosition.Bottom = 0) Then

            Else
                ' The stored length and flags are not relied on and are set again before the call.
                Wp.length = Marshal.SizeOf(GetType(WINDOWPLACEMENT))
                Wp.flags = 0
                ' A window saved while minimized comes back in its normal state, so it never
                ' reopens as only a taskbar entry.
                Wp.showCmd = IIf(Wp.showCmd = SW_SHOWMINIMIZED, SW_SHOWNORMAL, Wp.showCmd)
                SetWindowPlacement(New WindowInteropHelper(Me).Handle, Wp)
            End If
        Catch ex As Exception

        End Try
    End Sub
    ''' <summary>
    ''' This method causes the progress window to make isVisible invisible and not close. 
    ''' We want to be able to look at the details after initial processing is complete.
    ''' </summary>
    Private Sub winSolutionExplorer_Closing(sender As Object, e As System.ComponentModel.CancelEventArgs) Handles Me.Closing
        ' A visible window is hidden and the close is cancelled, so it stays alive for later
        ' reuse. Only a close that arrives while the window is already hidden goes ahead.
        If Visibility = System.Windows.Visibility.Visible Then
            Visibility = System.Windows.Visibility.Hidden
            e.Cancel = True
        End If
    End Sub

    Private Sub winSolutionExplorer_Initialized(sender As Object, e As System.EventArgs) Handles Me.Initialized
        ' For non-developers every tab header is collapsed, so they cannot switch tabs, and the
        ' developer status text in the Selected handlers is skipped.
        If Not AddInModule.IsDeveloper Then
            Dim hiddenTabStyle As New Style
            hiddenTabStyle.Setters.Add(New Setter(VisibilityProperty, System.Windows.Visibility.Collapsed))
            tcMain.ItemContainerStyle = hiddenTabStyle
        End If
    End Sub


    Private Sub winSolutionExplorer_Loaded(sender As Object,
                                             e As System.Windows.RoutedEventArgs) Handles Me.Loaded

        LoadLogo()
        AddInModule.ControlBinder.PrepareLabels(Me, btnAbort, lblMember, lblSolution, lblProject, lblProjectItem)

        ' The output line counter starts from zero each time the window loads.
        Me.OutputLineCount = 0
        Me.ucRenderingWindowTitle.Version = AddInModule.VersionText

        ' Print and export are available only when the add-in is collated. Preview stays enabled.
        tbPrint.IsEnabled = AddInModule.IsCollated

        tbExport.IsEnabled = AddInModule.IsCollated
        BuildSolutionExplorerTree()
    End Sub

#End Region 'Event Handlers
#Region "Methods"
#Region "Friend Methods"
#Region "Friend Event"
    Friend Delegate Sub AbortRequestHandler(ShowOutput As Boolean)
    Friend Event AbortRequested As AbortRequestHandler
#End Region 'Friend Event

    ''' <summary>
    ''' Makes the window ready for the print commands, shown or not: the solution tree is built the
    ''' first time (and again once the solution changed or a refresh is asked for).
    ''' </summary>
    Friend Sub EnsureInitialized()
        BuildSolutionExplorerTree()
    End Sub

    ''' <summary>
    ''' Puts the window in its browse state before it is shown: the solution tab, no status text, and
    ''' print and export available only when the add-in is collated.
    ''' </summary>
    Friend Sub Init_Settings()
        tcMain.SelectedItem = tiExplorer
        txtSolutionExplorerStatus.Text = ""
        tbPrint.IsEnabled = AddInModule.IsCollated
        tbExport.IsEnabled = AddInModule.IsCollated
    End Sub

    ''' <summary>
    ''' Shows the window, also after a close only hid it, and brings it to the front.
    ''' </summary>
    Friend Sub ShowManager()
        Show()
        If WindowState = System.Windows.WindowState.Minimized Then
            WindowState = System.Windows.WindowState.Normal
        End If
        Activate()
    End Sub

    ''' <summary>
    ''' Writes one line to this add-in's pane of the host's Output window, made on first use. Without a
    ''' host nothing is written.
    ''' </summary>
    Friend Sub OutputWindowWriteLine(text As String)
        If AddInModule.HostApplication Is Nothing Then Return
        Dim paneName As String = My.Application.Info.AssemblyName
        Dim panes As EnvDTE.OutputWindowPanes = AddInModule.HostApplication.ToolWindows.OutputWindow.OutputWindowPanes
        Dim pane As EnvDTE.OutputWindowPane = Nothing
        For Each candidate As EnvDTE.OutputWindowPane In panes
            If candidate.Name = paneName Then
                pane = candidate
                Exit For
            End If
        Next
        If pane Is Nothing Then
            pane = panes.Add(paneName)
        End If
        pane.OutputString(text & Environment.NewLine)
    End Sub
#End Region 'Friend Methods
#Region "Private Methods"
#Region "Event Handlers"
    Private mbAbortClicked As Boolean = False

    Private Sub btnAbort_Click(sender As Object,
                               e As System.Windows.RoutedEventArgs) Handles btnAbort.Click
        ' The flag is set before the event is raised, so handlers that read it already see the
        ' abort.
        mbAbortClicked = True
        RaiseEvent AbortRequested(True)
    End Sub

    Private Sub trwProgress_Collapsed(tnThisNode As TreeNode,
                                      e As RoutedEventArgs) Handles trwSolution.Collapsed
    End Sub

    Private Sub trwProgress_Expanded(tnNode As TreeNode,
                                     e As RoutedEventArgs) Handles trwProgress.Expanded
        If tnNode.hasChildren Then
            If Not tnNode.isPopulated Then
                Dim NodeTag As AddInModule.NodeTag = tnNode.Tag
                PopulateChildren(tnNode, NodeTag.Item)
            End If
            If Not tnNode.IsSorted Then
                tnNode.SortChildrenByFolderThenByName()
            End If
        End If
    End Sub

    Private Sub trwProgress_Selected(tvItem As TreeNode,
                                     e As RoutedEventArgs) Handles trwProgress.Selected
        Dim NodeTag As AddInModule.NodeTag = tvItem.Tag
        Dim tvi As TreeViewItem = TryCast(e.OriginalSource, TreeViewItem)
        ' Scrolling to the left end keeps the start of deeply indented node text in view. If the
        ' template has no part named ScrollViewer, nothing moves.
        If tvi IsNot Nothing Then
            With Me.trwProgress.Tree
                Dim scv As ScrollViewer = TryCast(.Template.FindName("ScrollViewer", Me.trwProgress.Tree), ScrollViewer)
                If scv IsNot Nothing Then
                    scv.ScrollToLeftEnd()
                End If
            End With
        End If
        If AddInModule.IsDeveloper Then
            Me.txtRenderingStatus.Text = String.Format(ResourceLoader.GetString(65236), tvItem.Level, tvItem.Text, tvItem.isPopulated, tvItem.IsRendered, NodeTag.Anchor IsNot Nothing, tvItem.SortSequence, System.IO.Path.GetFileName(tvItem.ImageFilename))
        End If
    End Sub

    ''' <summary>
    ''' Any change of the solution, its projects or their items makes the next build of the tree
    ''' read the solution again.
    ''' </summary>
    Private Sub SolutionContents_Changed() Handles m_SolutionEvents.Opened, m_SolutionEvents.AfterClosing,
        m_ProjectsEvents.ItemAdded, m_ProjectsEvents.ItemRemoved, m_ProjectsEvents.ItemRenamed,
        m_ProjectItemsEvents.ItemAdded, m_ProjectItemsEvents.ItemRemoved, m_ProjectItemsEvents.ItemRenamed
        AddInModule.SolutionChanged = True
    End Sub

    ''' <summary>
    ''' The handler of EnumerateSolution.Changed, called for each item of the solution as it is read:
    ''' makes the item's node and adds it below its parent node, or as a root node of the solution
    ''' tree. The enumerator reads all children of an item, so every node it makes is populated. An
    ''' empty ImageFilename lets the enumerator fill in the item's image from the image list. After
    ''' Abort in the loader window no more nodes are made.
    ''' </summary>
    Private Sub m_SolutionHierarchy_Changed(ParentNode As TreeNode, ByRef Node As TreeNode, Item As Object, Name As String)
        If m_LoaderWindow IsNot Nothing AndAlso m_LoaderWindow.AbortRequested Then
            Node = Nothing
            Return
        End If
        Node = New TreeNode
        Node.Text = Name
        Node.Tag = New AddInModule.NodeTag With {.Item = Item}
        Node.ImageFilename = ""
        Node.isPopulated = True
        If ParentNode Is Nothing Then
            trwSolution.Nodes.Add(Node)
        Else
            ParentNode.Nodes.Add(Node)
            ParentNode.hasChildren = True
        End If
        If m_LoaderWindow IsNot Nothing Then
            m_LoaderWindow.txtStatus.Text = Name
            AddInModule.DoEvents()
        End If
    End Sub
#End Region 'Event Handlers

#Region "Solution Tree"
    ''' <summary>
    ''' Reads the solution into the solution tree when it has not been read yet, when the solution
    ''' changed since, or when a refresh is asked for; otherwise the tree stays as it is. The loader
    ''' window shows the progress meanwhile, and the checked nodes stay checked.
    ''' </summary>
    Private Sub BuildSolutionExplorerTree()
        If AddInModule.HostApplication Is Nothing Then Return
        If mbTreeBuilt AndAlso Not AddInModule.ForceRefresh AndAlso Not AddInModule.SolutionChanged Then Return

        trwSolution.Tree.ItemTemplate = CType(FindResource("SolutionNodeTemplate"), DataTemplate)
        Dim checkedNames As New HashSet(Of String)(CheckedNodeNames())
        lblWait.Visibility = System.Windows.Visibility.Visible
        m_LoaderWindow = New SolutionLoaderProgressWindow
        m_LoaderWindow.Show()
        Try
            trwSolution.Nodes.Clear()
            m_SolutionHierarchy.LoadSolution(False, True)
            mbTreeBuilt = True
            AddInModule.ForceRefresh = False
            AddInModule.SolutionChanged = False
        Finally
            m_LoaderWindow.Close()
            m_LoaderWindow = Nothing
            lblWait.Visibility = System.Windows.Visibility.Collapsed
        End Try
        CheckNodes(checkedNames)
    End Sub

    ''' <summary>
    ''' Adds the nodes of the item's children (projects of a solution, items of a project or folder,
    ''' the project of a project item, members of a code element) below a node that has none yet,
    ''' down to the last level: the tree can only expand a node that already has children.
    ''' </summary>
    Private Sub PopulateChildren(node As TreeNode, item As Object)
        Dim children As IEnumerable = ChildItems(item)
        If children IsNot Nothing AndAlso node.Nodes.Count = 0 Then
            For Each child As Object In children
                Dim childNode As TreeNode = Nothing
                m_SolutionHierarchy_Changed(node, childNode, child, CStr(child.Name))
                If childNode IsNot Nothing Then
                    PopulateChildren(childNode, child)
                End If
            Next
        End If
        node.isPopulated = True
    End Sub

    Private Shared Function ChildItems(item As Object) As IEnumerable
        If TypeOf item Is EnvDTE.Solution Then Return CType(item, EnvDTE.Solution).Projects
        If TypeOf item Is EnvDTE.Project Then Return CType(item, EnvDTE.Project).ProjectItems
        If TypeOf item Is EnvDTE.ProjectItem Then
            Dim projectItem As EnvDTE.ProjectItem = CType(item, EnvDTE.ProjectItem)
            If projectItem.SubProject IsNot Nothing Then Return New Object() {projectItem.SubProject}
            Return projectItem.ProjectItems
        End If
        If TypeOf item Is EnvDTE.CodeElement Then Return CType(item, EnvDTE.CodeElement).Children
        Return Nothing
    End Function

    ''' <summary>
    ''' The checked nodes of the solution tree are kept as their full names, one a line, in
    ''' SolutionTree.txt in the folder of the user's options file.
    ''' </summary>
    Private Shared Function TreeStateFile() As String
        Dim name As String = My.Application.Info.AssemblyName
        Return Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.ApplicationData), name, "SolutionTree.txt")
    End Function

    Private Sub SaveTreeState()
        Dim fileName As String = TreeStateFile()
        Directory.CreateDirectory(Path.GetDirectoryName(fileName))
        File.WriteAllLines(fileName, CheckedNodeNames())
    End Sub

    ''' <summary>
    ''' Checks the nodes saved by SaveTreeState and unchecks all others; nothing changes when nothing
    ''' was saved.
    ''' </summary>
    Private Sub RestoreTreeState()
        Dim fileName As String = TreeStateFile()
        If Not File.Exists(fileName) Then Return
        CheckNodes(New HashSet(Of String)(File.ReadAllLines(fileName)))
    End Sub

    ''' <summary>
    ''' The full name of a node is the path of node texts from its root node, joined by "\".
    ''' </summary>
    Private Shared Function FullName(node As TreeNode) As String
        If node.Parent Is Nothing Then Return node.Text
        Return FullName(node.Parent) & "\" & node.Text
    End Function

    Private Shared Iterator Function AllNodes(nodes As IEnumerable(Of TreeNode)) As IEnumerable(Of TreeNode)
        For Each node As TreeNode In nodes
            Yield node
            For Each child As TreeNode In AllNodes(node.Nodes)
                Yield child
            Next
        Next
    End Function

    Private Function CheckedNodeNames() As String()
        Return AllNodes(trwSolution.Nodes).Where(Function(node) node.IsChecked).Select(Function(node) FullName(node)).ToArray()
    End Function

    ''' <summary>
    ''' The items (solution, projects, project items, code elements) of the checked nodes.
    ''' </summary>
    Friend Function CheckedItems() As Object()
        Return AllNodes(trwSolution.Nodes).Where(Function(node) node.IsChecked).Select(Function(node) CType(node.Tag, AddInModule.NodeTag).Item).ToArray()
    End Function

    ''' <summary>
    ''' Checks exactly the nodes whose full names are given; the tree is drawn again to show it.
    ''' </summary>
    Private Sub CheckNodes(fullNames As HashSet(Of String))
        For Each node As TreeNode In AllNodes(trwSolution.Nodes)
            node.IsChecked = fullNames.Contains(FullName(node))
        Next
        trwSolution.Tree.Items.Refresh()
    End Sub

    ''' <summary>
    ''' Fills the tree's image list with the node images kept in m_ImageListPath (named by extension
    ''' and state, as EnumerateSolution names them), so that the enumerator finds them by key.
    ''' </summary>
    Private Sub InitializeImageList()
        If Not Directory.Exists(m_ImageListPath) Then Return
        For Each fileName As String In Directory.GetFiles(m_ImageListPath, "*.gif")
            Dim key As String = Path.GetFileNameWithoutExtension(fileName)
            If Not trwSolution.NodesImageList.ContainsKey(key) Then
                trwSolution.NodesImageList.Add(key, fileName)
            End If
        Next
    End Sub

    ''' <summary>
    ''' Connects the host's solution, project and project item events, so that a change marks the
    ''' solution tree for reading again.
    ''' </summary>
    Private Sub ConnectSolutionEvents()
        If AddInModule.HostApplication Is Nothing Then Return
        m_SolutionEvents = AddInModule.HostApplication.Events.SolutionEvents
        Dim events As EnvDTE80.Events2 = TryCast(AddInModule.HostApplication.Events, EnvDTE80.Events2)
        If events IsNot Nothing Then
            m_ProjectsEvents = events.ProjectsEvents
            m_ProjectItemsEvents = events.ProjectItemsEvents
        End If
    End Sub

    ''' <summary>
    ''' Shows the product title and the images of the tool buttons. The images come from the
    ''' assembly's image resources; without them the buttons show their labels only.
    ''' </summary>
    Private Sub LoadLogo()
        ucWindowTitle.Version = AddInModule.VersionText
        Try
            imgPreview.Source = ToImageSource(ImageResources.PrintPreview_48x48)
            imgPrint.Source = ToImageSource(ImageResources.Print_48x48)
            imgExport.Source = ToImageSource(ImageResources.pdf_48x48)
            imgRefresh.Source = ToImageSource(ImageResources.reload_48x48)
            imgSave.Source = ToImageSource(ImageResources.save_48x48)
            imgRestore.Source = ToImageSource(ImageResources.restore_48x48)
        Catch ex As System.Resources.MissingManifestResourceException
        End Try
    End Sub

    Private Shared Function ToImageSource(bitmap As System.Drawing.Bitmap) As System.Windows.Media.ImageSource
        If bitmap Is Nothing Then Return Nothing
        Using stream As New MemoryStream
            bitmap.Save(stream, System.Drawing.Imaging.ImageFormat.Png)
            stream.Position = 0
            Dim image As New System.Windows.Media.Imaging.BitmapImage
            image.BeginInit()
            image.CacheOption = System.Windows.Media.Imaging.BitmapCacheOption.OnLoad
            image.StreamSource = stream
            image.EndInit()
            Return image
        End Using
    End Function

    ''' <summary>
    ''' Shows the text in the status bar of the tab in view.
    ''' </summary>
    Private Sub UpdateStatusBar(text As String)
        If tcMain.SelectedItem Is tiRendering Then
            txtRenderingStatus.Text = text
        Else
            txtSolutionExplorerStatus.Text = text
        End If
    End Sub
#End Region 'Solution Tree

#End Region 'Private Methods
#End Region 'Methods
#Region "ICustomPropertyBinding"


#Region "Properties"
    Dim msMemberName As String = ""
    Dim mdeMemberPercentComplete As Double

    Friend Property NodeToShowProgress As TreeNode

    Public WriteOnly Property SolutionProgressVisibility As Visibility
        Set(value As Visibility)
            ' The panel is touched only when its visibility actually changes.
            Dim bVisibilityChanged As Boolean = grdSolutioneProgress.Visibility <> value
            If bVisibilityChanged Then
                grdSolutioneProgress.Visibility = value
            End If
        End Set
    End Property

    Public WriteOnly Property ProjectProgressVisibility As Visibility
        Set(value As Visibility)
            Dim bVisibilityChanged As Boolean = grdProjectProgress.Visibility <> value
            If bVisibilityChanged Then
                grdProjectProgress.Visibility = value
            End If
        End Set
    End Property

    Public WriteOnly Property ProjectItemProgressVisibility As Visibility
        Set(value As Visibility)
            Dim bVisibilityChanged As Boolean = grdProjectItemProgress.Visibility <> value
            If bVisibilityChanged Then
                grdProjectItemProgress.Visibility = value
            End If
        End Set
    End Property

    Public Property MemberPercentComplete As Double
        Get
            Return mdeMemberPercentComplete
        End Get
        Set(value As Double)
            ' Unlike the other percentages, a repeated value here never refreshes the display,
            ' including a repeated 0.
            If mdeMemberPercentComplete <> value Then
                mdeMemberPercentComplete = value
                NotifyPropertyChanged("MemberPercentComplete")
                AddInModule.DoEvents()
            End If
        End Set
    End Property

    Dim mlOutputLines As Long = 0
    Public Property OutputLineCount As Long
        Get
            Return mlOutputLines
        End Get
        Set(value As Long)
            ' Every assignment notifies, even when the count is unchanged.
            mlOutputLines = value
            NotifyPropertyChanged("OutputLineCount")
        End Set
    End Property

    Dim mdProgressImageHeight As Integer = 16
    Public Property ProgressImageHeight As Integer
        Get
            Return mdProgressImageHeight
        End Get
        Set(value As Integer)
            mdProgressImageHeight = value
            NotifyPropertyChanged("ProgressImageHeight")
        End Set
    End Property
    Dim mdProgressImageWidth As Integer = 16

    Public Property ProgressImageWidth As Integer
        Get
            Return mdProgressImageWidth
        End Get
        Set(value As Integer)
            mdProgressImageWidth = value
            NotifyPropertyChanged("ProgressImageWidth")
        End Set
    End Property
    Dim sMeasurementUnit As String
    Friend WriteOnly Property ProgressMeasurementUnit As String
        Set(value As String)
            ' Lower-cased with the invariant culture so later comparisons do not depend on the
            ' user's locale. A Nothing value throws here.
            sMeasurementUnit = value.ToLower(AddInModule.InvariantCultureInfo)
            AddInModule.DoEvents()
        End Set
    End Property

    Dim m_LastProgressNode As TreeNode
    Dim msProjectItem As String = ""
    Dim mdeProjectItemPercentComplete As Double

    Public Property ProjectItemPercentComplete As Double
        Get
            Return mdeProjectItemPercentComplete
        End Get
        Set(value As Double)
            If mdeProjectItemPercentComplete <> value Or value = 0 Then
                'Normally we only want to update the display when a value changes. 
                'However, we always want to reset the display when the value is 0
                mdeProjectItemPercentComplete = value
                NotifyPropertyChanged("ProjectItemPercentComplete")
                AddInModule.DoEvents()
            End If
        End Set
    End Property

    Dim msProjectName As String = ""
    Dim mdeProjectPercentComplete As Double

    Public Property ProjectPercentComplete As Double
        Get
            Return mdeProjectPercentComplete
        End Get
        Set(value As Double)
            If mdeProjectPercentComplete <> value Or value = 0 Then
                'Normally we only want to update the display when a value changes. 
                'However, we always want to reset the display when the value is 0
                mdeProjectPercentComplete = value
                NotifyPropertyChanged("ProjectPercentComplete")
                AddInModule.DoEvents()
            End If
        End Set
    End Property

    Dim m_ActiveTree As wpfTreeview
    Dim msSolutionName As String = ""
    Dim mdeSolutionPercentComplete As Double

    Public Property SolutionPercentComplete As Double
        Get
            Return mdeSolutionPercentComplete
        End Get
        Set(value As Double)
            If mdeSolutionPercentComplete <> value Or value = 0 Then
                'Normally we only want to update the display when a value changes. 
                'However, we always want to reset the display when the value is 0
                mdeSolutionPercentComplete = value
                NotifyPropertyChanged("SolutionPercentComplete")
                AddInModule.DoEvents()
            End If
        End Set
    End Property

    Dim m_ProgressVisibility As Visibility

    Public Property MemberName As String
        Get
            Return msMemberName
        End Get
        Set(value As String)
            ' Names notify only when the text changes, so setting the same name again causes no
            ' redraw.
            If msMemberName <> value Then
                msMemberName = value
                NotifyPropertyChanged("MemberName")
            End If
        End Set
    End Property

    Public Property ProjectItemName As String
        Get
            Return msProjectItem
        End Get
        Set(value As String)
            If msProjectItem <> value Then
                msProjectItem = value
                NotifyPropertyChanged("ProjectItemName")
            End If
        End Set
    End Property

    Public Property ProjectName As String
        Get
            Return msProjectName
        End Get
        Set(value As String)
            If msProjectName <> value Then
                msProjectName = value
                NotifyPropertyChanged("ProjectName")
            End If
        End Set
    End Property

    Public Property SolutionName As String
        Get
            Return msSolutionName
        End Get
        Set(value As String)
            If msSolutionName <> value Then
                msSolutionName = value
                NotifyPropertyChanged("SolutionName")
            End If
        End Set
    End Property

    Friend WriteOnly Property Status As String
        Set(value As String)
            UpdateStatusBar(value)
            AddInModule.DoEvents()
        End Set
    End Property
#End Region 'Properties
#End Region 'ICustomPropertyBinding
#Region "Events"
    Public Event PropertyChanged As PropertyChangedEventHandler Implements INotifyPropertyChanged.PropertyChanged

    ''' <summary>
    ''' Tells the view's bindings that the property of that name has a new value.
    ''' </summary>
    Private Sub NotifyPropertyChanged(propertyName As String)
        RaiseEvent PropertyChanged(Me, New PropertyChangedEventArgs(propertyName))
    End Sub
#End Region 'Events

End Class
End Namespace
