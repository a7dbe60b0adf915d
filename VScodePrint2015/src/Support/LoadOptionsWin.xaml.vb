' Runs a dialog that loads saved add-in options from a file the user names, chosen with a browse
' dialog or preset to the default options file. LoadComponent builds the window from markup and
' calls Connect, which stores each named element and wires the button and check box handlers. On
' Loaded the file box gets the default path and the option store is created. Apply hands the path
' and the options root to that store, and a successful load closes the dialog with a True result.
' The store is released again on Closed.
Option Explicit On
Option Strict On

Imports System.Runtime.InteropServices
Imports System.Windows
Imports System.Windows.Input
Imports System.Windows.Interop
Imports Microsoft.Win32

Namespace Support
<Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class RestoreOptionsWindow
    Inherits MyCustomControls.CustomWindow
    Implements System.Windows.Markup.IComponentConnector

    ''' <summary>
    ''' Used as the source name when Browse writes its log entry.
    ''' </summary>
    Private _strCodeModule As String = ResourceLoader.GetString(25153)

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
    ''' Exists only from Loaded to Closed; Apply reads it, so it must be created before the user can
    ''' press Apply.
    ''' </summary>
    Private WithEvents _objRestoreOptions As XmlAttributeStore

    Public Sub New()
        MyBase.New()

        ' This call is required by the designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.
        MyBase.Caption = ResourceLoader.GetString(62250)
    End Sub

    ''' <summary>
    ''' Lets the user drag the window by any point that does not handle the press itself.
    ''' ReleaseCapture gives up the mouse capture WPF took, and the faked title-bar press then
    ''' starts the system's own move loop.
    ''' </summary>
    Private Sub Window_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Input.MouseButtonEventArgs) Handles Me.MouseDown
        If e.LeftButton = MouseButtonState.Pressed Then
            ReleaseCapture()
            ' A top-level WPF window is hosted in an HwndSource, which supplies the native handle
            ' the message needs.
            Dim source As HwndSource = CType(PresentationSource.FromVisual(Me), HwndSource)
            Dim handle As IntPtr = source.Handle
            SendMessage(handle, WM_NCLBUTTONDOWN, HTCAPTION, 0)
        End If
    End Sub

    Private Sub ucWindowTitle_Loaded(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs)
        'Initialization
        Dim _SectLanguage = AddInModule.PrintSettings.Current.SectionLanguage

        ucWindowTitle.Version = AddInModule.VersionText
    End Sub

    Private Sub win_Loaded(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs) Handles Me.Loaded
        'Initialization
        Dim _SectLanguage = AddInModule.PrintSettings.Current.SectionLanguage

        Call _PopulateFilename()

        ' If the box was not already checked, this raises Checked, and its handler writes the same
        ' default path into the file box again.
        chkLoadDefaultOptions.IsChecked = True

        _objRestoreOptions = New XmlAttributeStore()

    End Sub

    Private Sub btnClose_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs)
        ' Setting DialogResult needs the window to have been opened with ShowDialog, and it closes
        ' the window itself, so ShowDialog returns False.
        Me.DialogResult = False
        Me.Close()
    End Sub

    Private Sub btnApply_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs)
        ' Plain And evaluates both sides. File.Exists returns False for an empty or blank path, so
        ' a box holding only spaces goes to the Else branch.
        If txtFilename.Text.Trim() <> "" And System.IO.File.Exists(txtFilename.Text) Then
            Try
                If txtFilename.Text.Trim() = "" Then
                    AddInModule.DoMsgBox(ResourceLoader.GetString(20243), ResourceLoader.GetString(61922), MsgBoxStyle.Information)
                    txtFilename.Focus()
                    Exit Sub
                End If

                ' Only a True result sets DialogResult, which closes the dialog. A False result
                ' leaves the window open and shows no message.
                If _objRestoreOptions.LoadFromFile(txtFilename.Text, AddInModule.GetOptionsRoot()) = True Then
                    Me.DialogResult = True
                End If

            Catch ex As Exception
                ' The catalogue text is formatted with the file name and the exception's full
                ' text, and focus returns to the box so the path can be corrected.
                AddInModule.DoMsgBox(String.Format(AddInModule.MessageCatalog.fetchLang(AddInModule.CommandId.VBCLASSES, ResourceLoader.GetString(62019)), txtFilename.Text, ex.ToString()), "", MsgBoxStyle.Information Or MsgBoxStyle.MsgBoxSetForeground)
                txtFilename.Focus()
            End Try
        Else

            ' Reached when the box is blank or the path names no existing file.
            AddInModule.DoMsgBox(String.Format(AddInModule.MessageCatalog.fetchLang(AddInModule.CommandId.VBCLASSES, ResourceLoader.GetString(62032)), txtFilename.Text), "", MsgBoxStyle.Critical)
            txtFilename.Focus()
        End If
    End Sub

    Private Sub btnBrowse_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs)
        Dim _SectionID As String = ""
        Dim _SectionLanguage As String = ""

        Try
            Call AddInModule.Logger.WriteEntry(_strCodeModule, ResourceLoader.GetString(62045), "")
            Dim fd As New OpenFileDialog

            With fd
                .Filter = AddInModule.MessageCatalog.fetchLang(AddInModule.CommandId.VBCLASSES, ResourceLoader.GetString(62076))
                ' FilterIndex is one-based, so the second pair in the filter string is
                ' preselected.
                .FilterIndex = 2
                .DefaultExt = ResourceLoader.GetString(58663)
                ' The dialog itself refuses names of files that do not exist, so the box only
                ' receives existing paths.
                .CheckFileExists = True
                .FileName = ResourceLoader.GetString(62089)

                ' ShowDialog returns a nullable Boolean, and only True copies the name. Cancelling
                ' leaves the box unchanged.
                If .ShowDialog() = True Then
                    txtFilename.Text = .FileName
                End If

            End With

        Catch ex As Exception
            AddInModule.DoMsgBox(ex, _SectionID)
        End Try
    End Sub


    Private Sub winLoadOptions_Closed(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.Closed
        _objRestoreOptions = Nothing
    End Sub

    ''' <summary>
    ''' Wired in Connect to both Checked and Unchecked. Checking restores the default path and
    ''' unchecking clears the box, while both states leave the box and Browse enabled.
    ''' </summary>
    Private Sub chkLoadDefaultOptions_Changed(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs)

        If chkLoadDefaultOptions.IsChecked = True Then
            txtFilename.Text = AddInModule.GetDefaultOptionsFile()
            txtFilename.IsEnabled = True
            btnBrowse.IsEnabled = True
        Else
            txtFilename.Text = ""
            txtFilename.IsEnabled = True
            btnBrowse.IsEnabled = True
        End If

    End Sub


    ''' <summary>
    ''' Guards InitializeComponent so the markup loads at most once per instance.
    ''' </summary>
    Private _blnInit As Boolean

    <System.CodeDom.Compiler.GeneratedCodeAttribute("PresentationBuildTasks", "4.0.0.0"), _
     System.Diagnostics.DebuggerNonUserCodeAttribute()> _
    Public Sub InitializeComponent() Implements System.Windows.Markup.IComponentConnector.InitializeComponent
        If _blnInit Then
            Return
        End If
        _blnInit = True
        Dim resourceLocater As System.Uri = New System.Uri(ResourceLoader.GetString(62120), System.UriKind.Relative)

        System.Windows.Application.LoadComponent(Me, resourceLocater)
    End Sub

    ''' <summary>
    ''' Called by LoadComponent for each element of LoadOptionsWin.xaml that has a name or a
    ''' handler, with the ids the markup compiler gave them in document order. The Loaded handler
    ''' of ucWindowTitle, an element of this assembly's own type, is wired by the BAML itself.
    ''' </summary>
    <System.Diagnostics.DebuggerNonUserCodeAttribute(), _
     System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Never)> _
    Sub Connect(ByVal connectionId As Integer, ByVal target As Object) Implements System.Windows.Markup.IComponentConnector.Connect
        ' The ids follow the markup's element order, so adding or reordering named elements there
        ' changes these numbers.
        Select Case connectionId
            Case 1
                Me.winBrowseOptions = CType(target, RestoreOptionsWindow)
            Case 2
                Me.ucWindowTitle = CType(target, VScodePrint2015.AboutPanel)
            Case 3
                Me.grpLoadOptions = CType(target, System.Windows.Controls.GroupBox)
            Case 4
                Me.chkLoadDefaultOptions = CType(target, System.Windows.Controls.CheckBox)
                AddHandler Me.chkLoadDefaultOptions.Checked, New System.Windows.RoutedEventHandler(AddressOf Me.chkLoadDefaultOptions_Changed)
                AddHandler Me.chkLoadDefaultOptions.Unchecked, New System.Windows.RoutedEventHandler(AddressOf Me.chkLoadDefaultOptions_Changed)
            Case 5
                Me.lblFilename = CType(target, System.Windows.Controls.Label)
            Case 6
                Me.txtFilename = CType(target, System.Windows.Controls.TextBox)
            Case 7
                Me.btnBrowse = CType(target, System.Windows.Controls.Button)
                AddHandler Me.btnBrowse.Click, New System.Windows.RoutedEventHandler(AddressOf Me.btnBrowse_Click)
            Case 8
                Me.btnApply = CType(target, System.Windows.Controls.Button)
                AddHandler Me.btnApply.Click, New System.Windows.RoutedEventHandler(AddressOf Me.btnApply_Click)
            Case 9
                Me.btnClose = CType(target, System.Windows.Controls.Button)
                AddHandler Me.btnClose.Click, New System.Windows.RoutedEventHandler(AddressOf Me.btnClose_Click)
            Case Else
                ' An unknown id only sets the init flag and stores no element.
                _blnInit = True
        End Select
    End Sub

    ''' <summary>
    ''' Starts the file box at the options file that ships beside the assembly, the file the
    ''' default-options box stands for.
    ''' </summary>
    Private Sub _PopulateFilename()
        txtFilename.Text = AddInModule.GetDefaultOptionsFile()
    End Sub

#Region "Form Field Declarations"
    ''' <summary>
    ''' Set in Connect to the window's root element, which is this window itself.
    ''' </summary>
    Friend WithEvents winBrowseOptions As RestoreOptionsWindow

    Friend WithEvents ucWindowTitle As VScodePrint2015.AboutPanel

    Friend WithEvents btnApply As System.Windows.Controls.Button

    Friend WithEvents btnClose As System.Windows.Controls.Button

    Friend WithEvents grpLoadOptions As System.Windows.Controls.GroupBox

    Friend WithEvents lblFilename As System.Windows.Controls.Label

    Friend WithEvents txtFilename As System.Windows.Controls.TextBox

    Friend WithEvents btnBrowse As System.Windows.Controls.Button

    Friend WithEvents chkLoadDefaultOptions As System.Windows.Controls.CheckBox
#End Region

End Class
End Namespace
