' Two progress windows for long-running work. SolutionProgressWindow makes itself the DataContext
' of its view and raises PropertyChanged so that the current project and solution names and
' percentages appear in it. Callers drive it through UpdateProjectProgress, UpdateSolutionProgress
' and Status, and they learn of a user abort through the Cancelled event. GenerateProgressWindow
' instead exposes an IsAborted flag that callers poll; its abort button sets the flag, and the
' window can be dragged by pressing anywhere on it. Both windows take their caption from
' ResourceLoader and their version text from AddInModule when they are constructed.
Imports Microsoft.VisualStudio.Shell
Imports System.ComponentModel
Imports Microsoft.VisualBasic.FileIO
Imports VSLangProj
Imports C1.C1Report
Imports System.Windows
Imports System.Windows.Input
Imports Microsoft.VisualStudio.Shell.Interop
Imports Support

Namespace VScodePrint2015
Partial Friend Class SolutionProgressWindow : Inherits MyCustomControls.CustomWindow : Implements INotifyPropertyChanged
    ''' <summary>
    ''' The abort button raises this with ShowOutput set to True.
    ''' </summary>
    Friend Delegate Sub CancelHandler(ShowOutput As Boolean)
    Friend Event Cancelled As CancelHandler
    Dim mblnCancelled As Boolean = False
    Dim mintProgressImageHeight As Integer = 16
    Dim mintProgressimageWidth As Integer = 16
    Dim mndChosenNode As BelveNex.Controls.TreeNode
    Dim mstrProjectName As String = ""
    Dim mdblProjectPercentComplete As Double
    Dim mwpftvSourceTree As BelveNex.Controls.wpfTreeview
    Dim mstrSolutionName As String = ""
    Dim mdblSolutionPercentComplete As Double
    Dim mvisProgressVisibility As Visibility
    ''' <summary>
    ''' Goes through PostStatus rather than writing txtStatus, so the text is marshalled onto the
    ''' window's dispatcher.
    ''' </summary>
    Friend WriteOnly Property Status As String
        Set(value As String)
            PostStatus(value)
            DoEvents()
        End Set
    End Property

    ''' <summary>
    ''' BeginInvoke queues SetStatusText and returns without waiting, so the text appears only once
    ''' the dispatcher runs the queued call with the captured S.
    ''' </summary>
    Friend Sub PostStatus(ByVal S As String)
        Me.Dispatcher.BeginInvoke(New VoidAction(Sub() SetStatusText(S)))
        ' DO OUR BEST TO KEEP THE GUI FROM FROZEN
        DoEvents()
    End Sub
    ''' <summary>
    ''' Writes txtStatus directly, so it has to run on the window's dispatcher thread; PostStatus is
    ''' the route from other code.
    ''' </summary>
    Friend Sub SetStatusText(ByVal S As String)
        txtStatus.Text = S
        ' DO OUR BEST TO KEEP THE GUI FROM FROZEN
        DoEvents()
    End Sub
    Public WriteOnly Property SolutionProgressVisibility As Visibility
        Set(value As Visibility)
            If Not grdSolutioneProgress.Visibility = value Then grdSolutioneProgress.Visibility = value
        End Set
    End Property
    Public WriteOnly Property ProjectProgressVisibility As Visibility
        Set(value As Visibility)
            If Not grdProjectProgress.Visibility = value Then grdProjectProgress.Visibility = value
        End Set
    End Property
    Public Property ProgressImageHeight As Integer
        Get
            Return mintProgressImageHeight
        End Get
        Set(ByVal intVal As Integer)
            ' Unlike the percent and name setters, this raises PropertyChanged on every set, even
            ' when the value is unchanged.
            mintProgressImageHeight = intVal
            RaisePropertyChanged(ResourceLoader.GetString(61312))
        End Set
    End Property
    Public Property ProgressImageWidth As Integer
        Get
            Return mintProgressimageWidth
        End Get
        Set(ByVal intVal As Integer)
            mintProgressimageWidth = intVal
            RaisePropertyChanged(ResourceLoader.GetString(61351))
        End Set
    End Property
    ''' <summary>
    ''' Property used to "Notify" progress of project
    ''' </summary>
    Public Property ProjectPercentComplete() As Double
        Get
            Return mdblProjectPercentComplete
        End Get
        Set(ByVal dblVal As Double)
            ' Read as (Not (old = new)) Or (new = 0). A change notifies, and zero always notifies:
            ' setting 0 while at 0 still raises, while setting 50 while at 50 does nothing.
            If Not mdblProjectPercentComplete = dblVal Or dblVal = 0 Then
                mdblProjectPercentComplete = dblVal
                RaisePropertyChanged(ResourceLoader.GetString(61388))
                DoEvents()
            End If
        End Set
    End Property
    ''' <summary>
    ''' Property used to "Notify" progress of solution
    ''' </summary>
    Public Property SolutionPercentComplete() As Double
        Get
            Return mdblSolutionPercentComplete
        End Get
        Set(ByVal dblVal As Double)
            ' Same rule as ProjectPercentComplete: it notifies on any change and always on zero.
            If Not mdblSolutionPercentComplete = dblVal Or dblVal = 0 Then
                mdblSolutionPercentComplete = dblVal
                RaisePropertyChanged(ResourceLoader.GetString(61433))
                DoEvents()
            End If
        End Set
    End Property
    Public Property ProjectName() As String
        Get
            Return mstrProjectName

        End Get
        Set(ByVal strVal As String)
            ' UpdateProjectProgress sets the name on every call, so this check keeps repeats of
            ' the same name from raising PropertyChanged.
            If Not mstrProjectName = strVal Then
                mstrProjectName = strVal
                Me.RaisePropertyChanged(ResourceLoader.GetString(61480))
            End If
        End Set
    End Property
    Public Property SolutionName() As String
        Get
            Return mstrSolutionName
        End Get
        Set(ByVal strVal As String)
            If Not mstrSolutionName = strVal Then
                mstrSolutionName = strVal
                Me.RaisePropertyChanged(ResourceLoader.GetString(61503))
            End If
        End Set
    End Property

    ''' <summary>
    ''' Only sets the flag and informs Cancelled handlers; nothing here closes the window or stops
    ''' the work.
    ''' </summary>
    Private Sub btnAbort_Click(sender As Object, e As RoutedEventArgs) Handles btnAbort.Click
        mblnCancelled = True
        RaiseEvent Cancelled(True)

    End Sub

    Public Sub New()
        ' This call is required by the designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.
        Me.ResetProgress()
    End Sub
    ''' <summary>
    ''' Writes the fields directly instead of through the properties, so none of these resets raises
    ''' PropertyChanged. The solution area stays hidden until a caller shows it through
    ''' SolutionProgressVisibility.
    ''' </summary>
    Friend Sub ResetProgress()
        mintProgressimageWidth = 16
        mintProgressImageHeight = 16
        mstrProjectName = ""
        mdblProjectPercentComplete = 0
        mstrSolutionName = ""
        mdblSolutionPercentComplete = 0
        Me.SolutionProgressVisibility = Visibility.Collapsed
        ' Makes the window the binding source for the properties announced by
        ' RaisePropertyChanged.
        Me.DataContext = Me

        ucWindowTitle.Version = AddInModule.VersionText
        Me.Caption = ResourceLoader.GetString(61528)
    End Sub
    ''' <summary>
    ''' The name is set even when Total is zero or negative, but the percent is then left as it was.
    ''' </summary>
    Friend Sub UpdateProjectProgress(ByVal ProjectName As String, ByVal Current As Integer, ByVal Total As Integer)
        Me.ProjectName = ProjectName
        If Total > 0 Then
            ' The division is in floating point, and CInt rounds half to even. Current 1 of Total
            ' 8 gives 12.5 and stores 12; 2 of 3 gives 66.67 and stores 67.
            Me.ProjectPercentComplete = CInt(Current / Total * 100)
        End If
    End Sub
    Friend Sub UpdateSolutionProgress(ByVal SolutionName As String, ByVal Current As Integer, ByVal Total As Integer)

        ' Unlike UpdateProjectProgress, the percent here is updated before the name.
        If Total > 0 Then
            Me.SolutionPercentComplete = CInt(Current / Total * 100)
        End If
        Me.SolutionName = SolutionName
        DoEvents()
    End Sub
#Region " INotify "
    Public Event PropertyChanged(sender As Object, e As System.ComponentModel.PropertyChangedEventArgs) Implements System.ComponentModel.INotifyPropertyChanged.PropertyChanged

    ''' <summary>
    ''' A binding updates only when this name equals the bound property's name, so the
    ''' ResourceLoader strings passed above must match those properties.
    ''' </summary>
    Public Sub RaisePropertyChanged(ByVal strName As String)
        RaiseEvent PropertyChanged(Me, New System.ComponentModel.PropertyChangedEventArgs(strName))
    End Sub
#End Region

End Class
End Namespace
Namespace Support
Partial Friend Class GenerateProgressWindow : Inherits MyCustomControls.CustomWindow

    Public Sub New()

        ' This call is required by the designer.
        InitializeComponent()
        Dim strVersion As String = AddInModule.PrintSettings.rtSln.strRVersion

        ' Add any initialization after the InitializeComponent() call.
        ucWindowTitle.Version = AddInModule.VersionText
        Me.Caption = ResourceLoader.GetString(61849)
        ' Must follow InitializeComponent, because it writes txtStatus, which stays Nothing until
        ' Connect assigns it.
        InitializeWindow()
    End Sub
    ''' <summary>
    ''' A non-client left-button press combined with the title-bar hit-test code makes Windows run
    ''' its normal title-bar drag for the window.
    ''' </summary>
    Const WM_NCLBUTTONDOWN As Integer = &HA1
    Const HTCAPTION As Integer = 2
    <System.Runtime.InteropServices.DllImport("user32.dll")> _
    Public Shared Function SendMessage(hWnd As IntPtr, _
     msg As Integer, wParam As Integer, lParam As Integer) As Integer
    End Function

    <System.Runtime.InteropServices.DllImport("user32.dll")> _
    Public Shared Function ReleaseCapture() As Boolean
    End Function


    Private Sub Window_MouseDown(sender As Object, e As System.Windows.Input.MouseButtonEventArgs) Handles Me.MouseDown
        If e.LeftButton = System.Windows.Input.MouseButtonState.Pressed Then
            ' Frees the capture this press gave the window, so the move loop started by the
            ' following message can take over the mouse.
            ReleaseCapture()
            Dim hwndSource As System.Windows.Interop.HwndSource = CType(PresentationSource.FromVisual(Me), _
                                      System.Windows.Interop.HwndSource)
            Dim handle As IntPtr = hwndSource.Handle
            SendMessage(handle, WM_NCLBUTTONDOWN, _
            HTCAPTION, 0)
        End If

    End Sub
    ''' <summary>
    ''' Only records the request; the tracked work stops only if it reads IsAborted. Reached through
    ''' the Click handler added in Connect.
    ''' </summary>
    Private Sub btnAbort_Click(sender As Object, e As RoutedEventArgs)
        mblnAbort = True
        DoEvents()
    End Sub

    Public ReadOnly Property IsAborted As Boolean
        Get
            Return mblnAbort
        End Get
    End Property
    Dim mblnAbort As Boolean = False

    ''' <summary>
    ''' Puts the window in its starting state: no abort asked for and no status shown.
    ''' </summary>
    Private Sub InitializeWindow()
        ' A new window therefore reports IsAborted as False until its abort button is pressed.
        mblnAbort = False
        txtStatus.Text = ""
    End Sub

End Class
End Namespace
