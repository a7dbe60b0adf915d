' Code-behind for a progress window shown while a solution loads. On construction it clears its
' status text. Pressing the left button anywhere on it lets the user drag it, and the abort button
' records an abort request. The window never stops any work itself: callers poll AbortRequested,
' which stays True once set because nothing resets it.
Imports System.Runtime.InteropServices
Imports System.Windows

Namespace Support
Partial Friend Class SolutionLoaderProgressWindow
    Inherits MyCustomControls.CustomWindow

    Private Const WindowName As String = "winSolutionLoaderProgress"
    Private Const WM_NCLBUTTONDOWN As Integer = &HA1
    Private Const HTCAPTION As Integer = &H2

    <DllImport("user32.dll", EntryPoint:="SendMessage")>
    Public Shared Function SendMessage(hWnd As IntPtr, msg As Integer, wParam As Integer, lParam As Integer) As Integer
    End Function

    <DllImport("user32.dll", EntryPoint:="ReleaseCapture")>
    Public Shared Function ReleaseCapture() As Boolean
    End Function

    Private _abortRequested As Boolean = False


    Public Sub New()
        Me.InitializeComponent()
        ' ucWindowTitle exists only after InitializeComponent has run, so the version text must be
        ' assigned after that call.
        Me.ucWindowTitle.Version = AddInModule.VersionText

        Me.InitializeWindow()
    End Sub

    Private Sub Window_MouseDown(sender As Object, e As System.Windows.Input.MouseButtonEventArgs) Handles Me.MouseDown

        'allow dragging
        If e.LeftButton = Input.MouseButtonState.Pressed Then
            ' WPF's mouse capture is released first so the move loop that Windows starts can take
            ' over the mouse.
            ReleaseCapture()
            Dim source As Interop.HwndSource = DirectCast(PresentationSource.FromVisual(Me), Interop.HwndSource)
            Dim handle As IntPtr = source.Handle
            ' WM_NCLBUTTONDOWN with HTCAPTION makes Windows treat the press as a title-bar click
            ' and move the window until the button is released.
            SendMessage(handle, WM_NCLBUTTONDOWN, HTCAPTION, 0)

        End If

    End Sub

    Private Sub ucWindowTitle_Loaded(sender As Object, e As RoutedEventArgs)

    End Sub

    Private Sub btnAbort_Click(sender As Object, e As RoutedEventArgs) Handles btnAbort.Click
        ' This only sets a flag; loading stops only when the code running it checks
        ' AbortRequested.
        _abortRequested = True
    End Sub

    Public ReadOnly Property AbortRequested As Boolean
        Get
            Return _abortRequested
        End Get
    End Property

    ''' <summary>
    ''' Puts the window in its starting state, as GenerateProgressWindow.InitializeWindow does: no status
    ''' shown.
    ''' </summary>
    Private Sub InitializeWindow()
        txtStatus.Text = ""
    End Sub

    Friend Enum ProgressState
        Inactive = 0
        Active = 1
    End Enum

End Class
End Namespace
