Imports System.Runtime.InteropServices
Imports System.Windows.Interop
Imports VScodePrint2015

Namespace Support
Partial Class RegistrationWindow2
    Inherits MyCustomControls.CustomWindow

    Private Const WindowName As String = "winRegister"

    <DllImport("user32.dll")>
    Public Shared Function SendMessage(hWnd As IntPtr, msg As Integer, wParam As Integer, lParam As Integer) As Integer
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

    Private Sub OnRegisteredKey(ByRef Key As String) Handles CheckRegistration.RegisteredKey
        registeredKey = Key
    End Sub

    Private Sub OnRegisteredVersion(ByRef Version As Short) Handles CheckRegistration.RegisteredVersion
        registeredVersion = Version
    End Sub

    ''' <summary>
    ''' Shared handler: the registered user goes into module-wide state, not this window.
    ''' </summary>
    Private Shared Sub OnRegisteredUser(ByRef User As String) Handles CheckRegistration.RegisteredUser
        AddInModule.amr = User
    End Sub

    Private Sub OnRegisteredProductCode(ByRef ProductCode As clsChabiWala.en_PRODUCT_CODES) Handles CheckRegistration.RegisteredProductCode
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
        ucWindowTitle.Version = AddInModule.VersionText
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

    ''' <summary>
    ''' Shows the stored registration: the name and keys the settings hold (the start-up check
    ''' reads _outline, the command check License), and the state that check left.
    ''' </summary>
    Private Sub cjr()
        Dim settings As Global.Support.PrintSettings = AddInModule.ActiveCommandHandler
        txtRegisteredName.Text = FirstStored(settings.XmlPrefs.RegisteredName, settings._outline.ProductKey, settings.License.ClientKey)
        txtLicenseKey.Text = FirstStored(settings._outline.MaskedKey, settings.License.LicenseKey)
        txtUpgradeLicenseKey.Text = FirstStored(settings._outline.DemoKey, settings.License.ExtensionKey)
        isRegistered = AddInModule.IsCollated
        If isRegistered Then
            txtMessage.Text = ""
        Else
            txtMessage.Text = AddInModule.MessageCatalog.GetMessage(AddInModule.CommandId.MessageBoxCodesRegistration, ResourceLoader.GetString(20243))
        End If
    End Sub

    ''' <summary>
    ''' Applies the typed name and key. clsChabiWala raises its events only for a key that
    ''' validates for the name; only then are name and keys stored, under both sets of names the
    ''' checks read. A key for the upgrade product needs the previous key as well. A full key
    ''' counts at once under the start-up rule (Connect's check of the stored keys: the reject
    ''' list, the key's version and the trial date), an upgrade key from the next start-up on.
    ''' </summary>
    Private Sub bay()
        Dim name As String = txtRegisteredName.Text.Trim()
        Dim key As String = txtLicenseKey.Text.Trim()
        Dim previousKey As String = txtUpgradeLicenseKey.Text.Trim()
        registeredKey = Nothing
        registeredProductCode = Nothing
        registeredVersion = 0
        If name <> "" AndAlso key <> "" Then
            CheckRegistration = New clsChabiWala
            CheckRegistration.ChabiWala(name, key)
            CheckRegistration = Nothing
        End If
        Dim isUpgrade As Boolean = registeredProductCode = CStr(CInt(clsChabiWala.en_PRODUCT_CODES.PRODUCT_CODE_VSCODEPRINT_2015_UPGRADE))
        If registeredKey Is Nothing OrElse (isUpgrade AndAlso previousKey = "") Then
            lastMessage = AddInModule.MessageCode.WORTHLESS
            txtMessage.Text = AddInModule.MessageCatalog.GetMessage(AddInModule.CommandId.MessageBoxCodesRegistration, ResourceLoader.GetString(20243))
            txtLicenseKey.Focus()
            Return
        End If
        lastMessage = CType(CInt(registeredProductCode), AddInModule.MessageCode)
        Dim settings As Global.Support.PrintSettings = AddInModule.ActiveCommandHandler
        settings.XmlPrefs.RegisteredName = name
        settings._outline.ProductKey = name
        settings._outline.MaskedKey = key
        settings._outline.DemoKey = previousKey
        settings.License.ClientKey = name
        settings.License.LicenseKey = key
        settings.License.ExtensionKey = previousKey
        settings.SaveOptions("", "")
        If Not isUpgrade Then Call New Connect().CheckIfRegistrationIsFine()
        cjr()
    End Sub
End Class
End Namespace
