Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Input
Imports System.Windows.Interop
Imports System.Runtime.InteropServices
Namespace Support
Partial Friend Class EmailNoticeWindow
    Inherits MyCustomControls.CustomWindow
#Region "Declarations, Properties, Constructors & Destructors"
    <DllImport("user32.dll")>
    Public Shared Function SendMessage(ByVal hWnd As IntPtr, ByVal Msg As Integer, ByVal wParam As Integer, ByVal lParam As Integer) As Integer
    End Function
    <DllImport("user32.dll")>
    Public Shared Function ReleaseCapture() As Boolean
    End Function

    ''' <summary>
    ''' Sending WM_NCLBUTTONDOWN with HTCAPTION makes Windows treat the click as a title-bar click,
    ''' so the window can be dragged from anywhere.
    ''' </summary>
    Const HTCAPTION As Integer = &H2
    Const WM_NCLBUTTONDOWN As Integer = &HA1

    Private strError As String = ""
#End Region
#Region "Constructors"
    Public Sub New()

        ' This call is required by the designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.

        ucWindowTitle.Version = AddInModule.VersionText
        Me.Caption = ResourceLoader.GetString(60643)
    End Sub
#End Region
#Region "Form Events"
    ''' <summary>
    ''' Wired through MouseDown in the XAML rather than a Handles clause.
    ''' </summary>
    Private Sub Window_MouseDown(ByVal sender As Object, ByVal e As MouseButtonEventArgs)

        If e.LeftButton = MouseButtonState.Pressed Then
            ReleaseCapture()
            Dim source As HwndSource = PresentationSource.FromVisual(Me)
            Dim handle As IntPtr = source.Handle
            SendMessage(handle, WM_NCLBUTTONDOWN, HTCAPTION, 0)
        End If

    End Sub

    Private Sub ucWindowTitle_Loaded(sender As Object, e As RoutedEventArgs)

        Dim registeredName As String = AddInModule.ActiveCommandHandler.XmlPrefs.RegisteredName
        ucWindowTitle.Version = AddInModule.VersionText
        ' Loaded fires after the constructor, so this caption replaces the one set there.
        Me.Caption = ResourceLoader.GetString(59976)
    End Sub
    Private Sub winError_Loaded(sender As Object, e As RoutedEventArgs) Handles Me.Loaded

    End Sub

#End Region
#Region "Form Events"
    Private Sub btnClose_Click(sender As Object, e As RoutedEventArgs)
        Me.Close()
    End Sub

    Private Sub btnSend_Click(eventSender As Object, eventArgs As EventArgs)

        Dim strEmailBody As String = ""
        Try
            strEmailBody = ResourceLoader.GetString(60049) & EscapeMailtoText(ResourceLoader.GetString(60064)) & ResourceLoader.GetString(60117) & EscapeMailtoText(txtSubject.Text)
            strEmailBody = strEmailBody & ResourceLoader.GetString(60136) & EscapeMailtoText(txtBody.Text)

            OpenEmailClient(strEmailBody)
        Catch ex As Exception

            ' The catalog text needs a {0} placeholder for ex.Message to appear.
            AddInModule.MessageBox(String.Format(AddInModule.MessageCatalog.GetMessage(AddInModule.CommandId.MessageErrorCaptureEmail, ResourceLoader.GetString(60334)), ex.Message), "", MsgBoxStyle.Critical)

        End Try

        ' Outside the Try, so these run after both success and failure.
        AddInModule.IsPreviewing = True
        Me.Close()
    End Sub

    ''' <summary>
    ''' text escaped for a part of a mailto: URI (RFC 6068): every character outside the
    ''' unreserved set is percent-encoded as UTF-8, so a space becomes %20 and a line break %0D%0A.
    ''' </summary>
    Private Function EscapeMailtoText(text As String) As String
        If String.IsNullOrEmpty(text) Then Return ""
        Return Uri.EscapeDataString(text.Replace(vbCrLf, vbLf).Replace(vbLf, vbCrLf))
    End Function

    ''' <summary>
    ''' Hands the message to the default e-mail program. body is a mailto: URI as btnSend_Click
    ''' builds it; text that does not start with mailto: becomes the body of a new message. A
    ''' failure to start the program is left to the caller.
    ''' </summary>
    Private Function OpenEmailClient(body As String) As Boolean
        Dim mailTo As String = body
        If Not mailTo.StartsWith(Uri.UriSchemeMailto & ":", StringComparison.OrdinalIgnoreCase) Then
            mailTo = Uri.UriSchemeMailto & ":?body=" & mailTo
        End If
        Process.Start(New ProcessStartInfo(mailTo) With {.UseShellExecute = True})
        Return True
    End Function
#End Region

End Class
End Namespace
