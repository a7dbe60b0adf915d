' Connects the named elements of the please-wait window's XAML to the fields of
' GenerateProgressWindow. InitializeComponent loads the XAML into the instance. While loading, WPF
' calls Connect once for each named element with its connection id. Connect stores the element in
' its field and hooks the abort button's Click to btnAbort_Click.
Namespace Support
Partial Friend Class GenerateProgressWindow
    Implements System.Windows.Markup.IComponentConnector

    Friend WithEvents winGenerateProgress As GenerateProgressWindow
    Friend WithEvents ucWindowTitle As VScodePrint2015.AboutPanel
    Friend WithEvents btnAbort As System.Windows.Controls.Button
    Friend WithEvents lblNotice As System.Windows.Controls.TextBlock
    Friend WithEvents txtStatus As System.Windows.Controls.TextBlock

    ''' <summary>
    ''' Set on the first InitializeComponent call, so later calls return at once and the XAML is
    ''' never loaded twice into the same instance.
    ''' </summary>
    Private _contentLoaded As Boolean

    '''<summary>
    '''InitializeComponent: loads the view PleaseWaitWindow.xaml, whose own generated code is left out of the build
    '''because this file holds the named fields.
    '''</summary>
    <System.Diagnostics.DebuggerNonUserCodeAttribute()>
    Public Sub InitializeComponent() Implements System.Windows.Markup.IComponentConnector.InitializeComponent
        If _contentLoaded Then
            Return
        End If
        _contentLoaded = True
        Dim resourceLocater As System.Uri = New System.Uri("/VScodePrint2015;component/support/pleasewaitwindow.xaml", System.UriKind.Relative)

        System.Windows.Application.LoadComponent(Me, resourceLocater)
    End Sub

    '''<summary>
    '''Connect: the connection ids follow the order of the named elements in PleaseWaitWindow.xaml.
    '''</summary>
    <System.Diagnostics.DebuggerNonUserCodeAttribute(),
     System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Never)>
    Sub System_Windows_Markup_IComponentConnector_Connect(ByVal connectionId As Integer, ByVal target As Object) Implements System.Windows.Markup.IComponentConnector.Connect
        Select Case connectionId
            Case 1
                Me.winGenerateProgress = CType(target, Support.GenerateProgressWindow)
            Case 2
                Me.ucWindowTitle = CType(target, VScodePrint2015.AboutPanel)
            Case 3
                Me.txtStatus = CType(target, System.Windows.Controls.TextBlock)
            Case 4
                Me.btnAbort = CType(target, System.Windows.Controls.Button)
                ' GenerateProgressWindow.btnAbort_Click has no Handles clause, so this AddHandler
                ' is what ties the button to the abort flag.
                AddHandler Me.btnAbort.Click, New System.Windows.RoutedEventHandler(AddressOf Me.btnAbort_Click)
            Case 5
                Me.lblNotice = CType(target, System.Windows.Controls.TextBlock)
            Case Else
                Me._contentLoaded = True
        End Select
    End Sub
End Class
End Namespace
