' Shows a notice window with the catalogue's registration message and two buttons. The constructor
' loads the markup first, because Connect must set the text block and title panel before the
' notice, version and caption are written into them. Buy Now opens an address taken from
' resources, Close closes the window, and a left press anywhere drags it through the same
' title-bar message trick.
Option Explicit On
Option Strict On

Imports System.Runtime.InteropServices
Imports System.Windows
Imports System.Windows.Input
Imports System.Windows.Interop

Namespace Support
<Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class NagWindow
    Inherits MyCustomControls.CustomWindow
    Implements System.Windows.Markup.IComponentConnector

    <System.Runtime.InteropServices.DllImport("user32.dll")> _
    Public Shared Function ReleaseCapture() As Boolean
    End Function

    <System.Runtime.InteropServices.DllImport("user32.dll")> _
    Public Shared Function SendMessage(ByVal hWnd As IntPtr, ByVal Msg As Integer, ByVal wParam As _
    Integer, ByVal lParam As Integer) As Integer
    End Function

    ''' <summary>
    ''' Win32 values: a non-client left button press, hit-tested as the title bar.
    ''' </summary>
    Const WM_NCLBUTTONDOWN As Integer = 161
    Const HTCAPTION As Integer = 2

    ''' <summary>
    ''' InitializeComponent must come first: lblNotice and ucWindowTitle stay Nothing until Connect
    ''' runs during LoadComponent.
    ''' </summary>
    Public Sub New()
        MyBase.New()

        ' This call is required by the designer.
        Me.InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.
        _LoadNoticeText()
        ucWindowTitle.Version = AddInModule.VersionText
        Me.Caption = ResourceLoader.GetString(62426)

    End Sub

    ''' <summary>
    ''' ReleaseCapture drops WPF's mouse capture, and the faked title-bar press hands the drag to
    ''' the system move loop.
    ''' </summary>
    Private Sub Window_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Input.MouseButtonEventArgs) Handles Me.MouseDown
        If e.LeftButton = MouseButtonState.Pressed Then
            ReleaseCapture()
            Dim source As HwndSource = CType(PresentationSource.FromVisual(Me), HwndSource)
            Dim handle As IntPtr = source.Handle
            SendMessage(handle, WM_NCLBUTTONDOWN, HTCAPTION, 0)
        End If
    End Sub

    Private Sub btnClose_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs)
        ' No DialogResult is set, so a ShowDialog caller gets False.
        Me.Close()
    End Sub

    Private Sub btnBuyNow_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs)
        Dim strURL = ResourceLoader.GetString(36512)
        ' ProcessStartInfo uses the shell by default on .NET Framework, so the address opens in
        ' its registered handler, normally the browser.
        Dim linkClicked = Process.Start(New ProcessStartInfo(strURL))
        ' Marks the click handled so it does not bubble on to parent elements.
        e.Handled = True
    End Sub

    ''' <summary>
    ''' Set on the first InitializeComponent call so the markup is never loaded twice.
    ''' </summary>
    Private _blnInit As Boolean

    <System.Diagnostics.DebuggerNonUserCodeAttribute(), _
     System.CodeDom.Compiler.GeneratedCodeAttribute("PresentationBuildTasks", "4.0.0.0") _
    > Public Sub InitializeComponent() Implements System.Windows.Markup.IComponentConnector.InitializeComponent
        If _blnInit Then Return
        _blnInit = True
        Dim resourceLocater As System.Uri = New System.Uri(ResourceLoader.GetString(62317), System.UriKind.Relative)

        System.Windows.Application.LoadComponent(Me, resourceLocater)
    End Sub

    ''' <summary>
    ''' Called by LoadComponent for each element of winNAG.xaml that has a name or a handler,
    ''' with the ids the markup compiler gave them in document order.
    ''' </summary>
    <System.Diagnostics.DebuggerNonUserCodeAttribute(), _
     System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Never)> _
    Sub Connect(ByVal connectionId As Integer, ByVal target As Object) Implements System.Windows.Markup.IComponentConnector.Connect
        ' The ids follow the markup's element order. Only the two buttons get handlers here.
        Select Case connectionId
            Case 1
                Me.winNag = CType(target, NagWindow)
            Case 2
                Me.ucWindowTitle = CType(target, VScodePrint2015.AboutPanel)
            Case 3
                Me.lblNotice = CType(target, System.Windows.Controls.TextBlock)
            Case 4
                Me.btnBuyNow = CType(target, System.Windows.Controls.Button)
                AddHandler Me.btnBuyNow.Click, New System.Windows.RoutedEventHandler(AddressOf Me.btnBuyNow_Click)
            Case 5
                Me.btnClose = CType(target, System.Windows.Controls.Button)
                AddHandler Me.btnClose.Click, New System.Windows.RoutedEventHandler(AddressOf Me.btnClose_Click)
            Case Else
                ' An unknown id only sets the init flag.
                _blnInit = True
        End Select
    End Sub

    ''' <summary>
    ''' The notice is the catalogue's unregistered-copy message, the one the About window shows.
    ''' </summary>
    Private Sub _LoadNoticeText()
        lblNotice.Text = AddInModule.MessageCatalog.GetMessage(AddInModule.CommandId.MessageBoxCodesRegistration, ResourceLoader.GetString(20243))
    End Sub

#Region "Form Field Declarations"

    ''' <summary>
    ''' Set in Connect to the root element, which is this window itself.
    ''' </summary>
    Friend WithEvents winNag As NagWindow

    Friend WithEvents ucWindowTitle As VScodePrint2015.AboutPanel

    Friend WithEvents btnClose As System.Windows.Controls.Button

    Friend WithEvents btnBuyNow As System.Windows.Controls.Button

    Friend WithEvents lblNotice As System.Windows.Controls.TextBlock

#End Region

End Class
End Namespace
