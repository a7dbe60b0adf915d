' Shows the add-in's registration state and product version, and lets the user drag, close or buy
' from the window. The constructor runs CheckRegistration first: it hands the stored name and key
' to clsChabiWala, whose events fill the private registration fields while that call runs. It then
' fills the version text and uses AddInModule.IsCollated to choose between showing the registered
' name and date or a message with the Buy Now button. A left-button press anywhere on the window
' starts a native window drag.
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Input
Imports System.Windows.Interop
Imports System.Runtime.InteropServices

Namespace Support
Partial Friend Class RegistrationWindow
    Inherits MyCustomControls.CustomWindow
#Region "Declarations, Properties, Constructors & Destructors"
    <DllImport("user32.dll")>
    Public Shared Function SendMessage(ByVal hWnd As IntPtr, ByVal Msg As Integer, ByVal wParam As Integer, ByVal lParam As Integer) As Integer
    End Function
    <DllImport("user32.dll")>
    Public Shared Function ReleaseCapture() As Boolean
    End Function

    ''' <summary>
    ''' Win32 values: hit-test code for the title bar and the message for a non-client left-button
    ''' press, used together to start a drag.
    ''' </summary>
    Const HTCAPTION As Integer = &H2
    Const WM_NCLBUTTONDOWN As Integer = &HA1

    Private mboolRegistered As AddInModule.MessageCode
    Private mstrRegisteredKey As String
    Private mstrRegisteredProductCode As String
    Private mstrRegisteredVersion As String
    Private mstrRegisteredDate As String

    Friend WithEvents picFormTitle As System.Windows.Forms.PictureBox
    Private WithEvents m_CheckRegistration As VScodePrint2015.clsChabiWala

    Public Sub New()
        InitializeComponent()

        Dim registeredName As String = AddInModule.ActiveCommandHandler.XmlPrefs.RegisteredName
        CheckRegistration()
        ProductVersionGetInfo()
        ' Find out whether the software is registered or not
        If AddInModule.IsCollated Then
            txtRegisteredUserName.Text = registeredName
            txtPurchaseDate.Text = mstrRegisteredDate
            btnBuyNow.Visibility = Visibility.Hidden
            txtPurchaseDate.Visibility = Visibility.Visible
        Else
            txtRegisteredUserName.Text = AddInModule.MessageCatalog.GetMessage(AddInModule.CommandId.MessageBoxCodesRegistration, ResourceLoader.GetString(20243))
            btnBuyNow.Visibility = Visibility.Visible
            txtPurchaseDate.Visibility = Visibility.Hidden
            ' Clearing the date keeps hidden text from showing if the field is made visible later.
            txtPurchaseDate.Text = ""
        End If

        ucWindowTitle.Version = AddInModule.VersionText

        Me.Caption = ResourceLoader.GetString(36501)
    End Sub
#End Region
#Region "Constructors"
    Private Sub Window_MouseDown(ByVal sender As Object, ByVal e As MouseButtonEventArgs) Handles Me.MouseDown

        ' ReleaseCapture frees the mouse from WPF, then sending WM_NCLBUTTONDOWN with HTCAPTION
        ' makes Windows treat the press as a click on the title bar, so the system moves the
        ' window until the button is released.
        If e.LeftButton = MouseButtonState.Pressed Then
            ReleaseCapture()
            Dim source As HwndSource = PresentationSource.FromVisual(Me)
            Dim handle As IntPtr = source.Handle
            SendMessage(handle, WM_NCLBUTTONDOWN, HTCAPTION, 0)
        End If

    End Sub

    ''' <summary>
    ''' Close the current window
    ''' </summary>
    Private Sub btnClose_Click(sender As Object, e As RoutedEventArgs)
        Me.Close()
    End Sub

    Private Sub btnBuyNow_Click(sender As Object, e As RoutedEventArgs)
        ' Buy now - provide the purchase link here
        Dim strOnlineStoreUrl As String = ResourceLoader.GetString(36512)
        Dim webReference As Process = Process.Start(New ProcessStartInfo(strOnlineStoreUrl))
        ' Marks the routed click as handled so it does not bubble to parent elements.
        e.Handled = True

    End Sub

    ''' <summary>
    ''' Runs the stored name and key through clsChabiWala; its events, raised only for a key that
    ''' validates, fill the registered key, product code, version and date. Nothing is stored.
    ''' </summary>
    Private Sub CheckRegistration()
        Dim settings As Global.Support.PrintSettings = AddInModule.ActiveCommandHandler
        Dim name As String = FirstStored(settings.XmlPrefs.RegisteredName, settings._outline.ProductKey, settings.License.ClientKey)
        Dim key As String = FirstStored(settings._outline.MaskedKey, settings.License.LicenseKey)
        ' Reset before any check, so a missing or rejected key leaves NOVALUE and an empty date.
        mboolRegistered = AddInModule.MessageCode.NOVALUE
        mstrRegisteredDate = ""
        If name = "" OrElse key = "" Then Return
        ' Assigning the WithEvents field attaches the Handles methods below, so the events raised
        ' inside ChabiWala reach them; setting it to Nothing afterwards detaches them.
        m_CheckRegistration = New VScodePrint2015.clsChabiWala
        m_CheckRegistration.ChabiWala(name, key)
        m_CheckRegistration = Nothing
    End Sub

    ''' <summary>
    ''' The product and its version, from the assembly.
    ''' </summary>
    Private Sub ProductVersionGetInfo()
        txtWarning.Text = My.Application.Info.ProductName & " " & My.Application.Info.Version.ToString()
    End Sub

    Private Sub m_CheckRegistration_RegisteredKey(ByRef Key As String) Handles m_CheckRegistration.RegisteredKey
        mstrRegisteredKey = Key
    End Sub

    Private Sub m_CheckRegistration_RegisteredProductCode(ByRef ProductCode As VScodePrint2015.clsChabiWala.en_PRODUCT_CODES) Handles m_CheckRegistration.RegisteredProductCode
        ' The product code enum is converted by its numeric value, so the two enums must share
        ' values. For example, a code whose value is 3 gives MessageCode 3 and the text "3" on the
        ' next line.
        mboolRegistered = CType(ProductCode, AddInModule.MessageCode)
        mstrRegisteredProductCode = CStr(CInt(ProductCode))
    End Sub

    Private Sub m_CheckRegistration_RegisteredVersion(ByRef Version As Short) Handles m_CheckRegistration.RegisteredVersion
        mstrRegisteredVersion = CStr(Version)
    End Sub

    Private Sub m_CheckRegistration_RegisteredDate(ByRef RegisteredDate As String) Handles m_CheckRegistration.RegisteredDate
        mstrRegisteredDate = RegisteredDate
    End Sub
#End Region
End Class
End Namespace
