Imports System.Windows.Controls.Primitives
Imports System.Windows.Media.Animation
Imports System.Windows
Imports System.Windows.Forms.Integration
Imports Microsoft.VisualStudio.Shell

Namespace VScodePrint2015
Public Class ucCopyright

    Private Sub hyperlink_RequestNavigate(sender As Object, e As Navigation.RequestNavigateEventArgs)
        Dim link = e.Uri.AbsoluteUri
        System.Diagnostics.Process.Start(New ProcessStartInfo(link))
        ' Marking the event handled stops the request from routing any further.
        e.Handled = True
    End Sub

End Class
End Namespace
