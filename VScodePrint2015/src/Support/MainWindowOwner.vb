' Lets the host's main window act as the owner of WinForms dialogs by returning its window handle.
Namespace Support
    Friend Class MainWindowOwner : Implements System.Windows.Forms.IWin32Window

        Public Overridable ReadOnly Property Handle() As IntPtr Implements System.Windows.Forms.IWin32Window.Handle
            Get
                Return AddInModule.HostApplication.MainWindow.HWnd
            End Get
        End Property

    End Class
End Namespace
