Imports System.Runtime.InteropServices
Imports System.Windows.Interop
Imports VScodePrint2015

Namespace Support
Partial Class RegistrationWindow2
    Inherits MyCustomControls.CustomWindow

    Private Const WindowName As String = "winRegister"

    <DllImport("user32.dll")>
    Public Shared Function SendMessage(p0 As IntPtr, p1 As Integer, p2 As Integer, p3 As Integer) As Integer
    End Function

    <DllImport("user32.dll")>
    Public Shared Function ReleaseCapture() As Boolean
    End Function

    Private WithEvents CheckRegistration As clsChabiWala
    Private registeredProductCode As String
    Private registeredVersion As Short
    Private registeredKey As String
    Private isRegistered As Boolean
    Private lastMessage As AddInModule.MessageCode

    ''' <summary>
    ''' These are the standard Win32 values for a non-client left-button press and the caption
    ''' hit-test code.
    ''' </summary>
    Private Const WM_NCLBUTTONDOWN As Integer = 161
    Private Const HT_CAPTION As Integer = 2

    Friend Event VersionChanged As VersionHandler
    Friend Event UserChanged As UserHandler
    Friend Event KeyChanged As KeyHandler

    ''' <summary>
    ''' ByRef lets a handler change the value the raiser sees.
    ''' </summary>
    Friend Delegate Sub VersionHandler(ByRef Version As Short)
    Friend Delegate Sub UserHandler(ByRef User As String)
    Friend Delegate Sub KeyHandler(ByRef Key As String)

    Private Sub OnRegisteredKey(ByVal Key As String) Handles CheckRegistration.RegisteredKey
        registeredKey = Key
    End Sub

    Private Sub OnRegisteredVersion(ByVal Version As Short) Handles CheckRegistration.RegisteredVersion
        registeredVersion = Version
    End Sub

    ''' <summary>
    ''' Shared handler: the registered user goes into module-wide state, not this window.
    ''' </summary>
    Private Shared Sub OnRegisteredUser(ByVal User As String) Handles CheckRegistration.RegisteredUser
        AddInModule.amr = User
    End Sub

    Private Sub OnRegisteredProductCode(ByVal ProductCode As String) Handles CheckRegistration.RegisteredProductCode
        registeredProductCode = ProductCode
    End Sub


    Public Sub New()
        InitializeComponent()
    End Sub

    Private Sub Window_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Input.MouseButtonEventArgs) Handles Me.MouseDown
        If e.LeftButton = System.Windows.Input.MouseButtonState.Pressed Then
            ' Windows starts its own move loop only after WPF's mouse capture is released, so this
            ' must run before the caption message.
            ReleaseCapture()
            Dim source As HwndSource = CType(System.Windows.PresentationSource.FromVisual(Me), HwndSource)
            Dim handle As IntPtr = source.Handle
            ' Posing the press as a caption click lets the system drag the window from anywhere on
            ' its body.
            SendMessage(handle, WM_NCLBUTTONDOWN, HT_CAPTION, 0)
        End If
    End Sub

    Private Sub WindowLoaded(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles winRegister.Loaded
        ucWindowTitle.Version = AddInModule.SourcePath
        cjr()
        ' The XAML starts this box disabled; it becomes editable only once loading completes.
        txtUpgradeLicenseKey.IsEnabled = True
        txtRegisteredName.Focus()
    End Sub

    Private Sub btnClose_Click(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs)
        Close()
        e.Handled = True
    End Sub

    Private Sub btnApply_Click(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs)
        bay()
        e.Handled = True
    End Sub
End Class
End Namespace
