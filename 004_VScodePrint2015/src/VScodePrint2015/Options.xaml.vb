Imports C1.C1Report

Imports System.Runtime.InteropServices
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Threading

Imports EnvDTE
Imports EnvDTE80
Imports Microsoft.VisualBasic.CompilerServices
Imports Microsoft.VisualStudio
Imports Microsoft.VisualStudio.ComponentModelHost
Imports Microsoft.VisualStudio.Shell.Interop
Imports Microsoft.Win32
Imports MyCustomControls
Imports Microsoft.CodeAnalysis.Text

Imports System.Windows.Forms.Integration

Namespace VScodePrint2015
Partial Friend Class PrintOptionsWindow
    Inherits MyCustomControls.CustomWindow
    Implements System.Windows.Markup.IComponentConnector
    
    
    ''' <summary>
    ''' These declarations carry the build's generated-code attribute on their members and mirror
    ''' the named elements in the window's markup. Change the markup first and keep each field name
    ''' equal to its element name. Each field stays Nothing until the markup is loaded, so nothing
    ''' may touch these controls before InitializeComponent has run.
    ''' </summary>
    Friend WithEvents cboColorUsing As System.Windows.Controls.ComboBox
    
    Friend WithEvents lblDisplayItems As System.Windows.Controls.Label
    
    ''' <summary>
    ''' Being WithEvents, assigning a control to one of these fields is what attaches any Handles
    ''' clauses written for it. Handlers for a control are not live until its field is set.
    ''' </summary>
    Friend WithEvents lstDisplayItems As System.Windows.Controls.ListBox
    
    Friend WithEvents lblFontName As System.Windows.Controls.Label
    
    Friend WithEvents cboFontNames As System.Windows.Controls.ComboBox
    
    Friend WithEvents lblFontSize As System.Windows.Controls.Label
    
    Friend WithEvents cboFontSizes As System.Windows.Controls.ComboBox
    
    Friend WithEvents chkFontBold As System.Windows.Controls.CheckBox
    
    Friend WithEvents chkOutputInColor As System.Windows.Controls.CheckBox
    
    Friend WithEvents pnlOutputInColor As System.Windows.Controls.StackPanel
    
    Friend WithEvents lblFontForeground As System.Windows.Controls.Label
    
    Friend WithEvents clrFontForeground As VScodePrint2015.ucWpxColorPicker
    
    Friend WithEvents lblFontBackground As System.Windows.Controls.Label
    
    Friend WithEvents clrFontBackground As VScodePrint2015.ucWpxColorPicker
    
    Friend WithEvents expGeneral As System.Windows.Controls.Expander
    
    Friend WithEvents chkOutputDesignerGeneratedSourceCode As System.Windows.Controls.CheckBox
    
    Friend WithEvents chkOutputComments As System.Windows.Controls.CheckBox
    
    Friend WithEvents chkOutputCollapsedOutlines As System.Windows.Controls.CheckBox
    
    Friend WithEvents expIndex As System.Windows.Controls.Expander
    
    Friend WithEvents chkOutputIndex As System.Windows.Controls.CheckBox
    
    Friend WithEvents rbtnIndexEndofProjectItem As System.Windows.Controls.RadioButton
    
    Friend WithEvents rbtnIndexEndofProject As System.Windows.Controls.RadioButton
    
    Friend WithEvents rbtnIndexEndofSolution As System.Windows.Controls.RadioButton
    
    Friend WithEvents rbtnIndexEndofOutput As System.Windows.Controls.RadioButton
    
    Friend WithEvents expLineNumbers As System.Windows.Controls.Expander
    
    Friend WithEvents chkOutputLineNumbers As System.Windows.Controls.CheckBox
    
    Friend WithEvents pnlOutputLineNumbers As System.Windows.Controls.StackPanel
    
    ''' <summary>
    ''' The interval, like the four margins below, goes through the custom numeric up-down control
    ''' rather than a TextBox. Any range limits come from that control, not from this class.
    ''' </summary>
    Friend WithEvents txtLineNumberInterval As VScodePrint2015.ucWpfNumericUpDown
    
    Friend WithEvents lblLineNumberInterval As System.Windows.Controls.Label
    
    Friend WithEvents grpResetLineNumber As System.Windows.Controls.GroupBox
    
    Friend WithEvents rbtnLineNumbersResetNever As System.Windows.Controls.RadioButton
    
    Friend WithEvents rbtnLineNumbersResetStartOfProcedure As System.Windows.Controls.RadioButton
    
    Friend WithEvents rbtnLineNumbersResetStartOfProjectItem As System.Windows.Controls.RadioButton
    
    Friend WithEvents expPageHeaderFooter As System.Windows.Controls.Expander
    
    Friend WithEvents grpHeader As System.Windows.Controls.GroupBox
    
    Friend WithEvents lblHeaderLeft As System.Windows.Controls.Label
    
    Friend WithEvents cboHeaderLeft As System.Windows.Controls.ComboBox
    
    Friend WithEvents lblHeaderCenter As System.Windows.Controls.Label
    
    Friend WithEvents cboHeaderCenter As System.Windows.Controls.ComboBox
    
    Friend WithEvents lblHeaderRight As System.Windows.Controls.Label
    
    Friend WithEvents cboHeaderRight As System.Windows.Controls.ComboBox
    
    Friend WithEvents grpFooter As System.Windows.Controls.GroupBox
    
    Friend WithEvents lblFooterLeft As System.Windows.Controls.Label
    
    Friend WithEvents cboFooterLeft As System.Windows.Controls.ComboBox
    
    Friend WithEvents lblFooterCenter As System.Windows.Controls.Label
    
    Friend WithEvents cboFooterCenter As System.Windows.Controls.ComboBox
    
    Friend WithEvents lblFooterRight As System.Windows.Controls.Label
    
    Friend WithEvents cboFooterRight As System.Windows.Controls.ComboBox
    
    Friend WithEvents expPageLayout As System.Windows.Controls.Expander
    
    Friend WithEvents lblPaperSize As System.Windows.Controls.Label
    
    Friend WithEvents cboPaperSizes As System.Windows.Controls.ComboBox
    
    Friend WithEvents lblOrientation As System.Windows.Controls.Label
    
    Friend WithEvents rbtnPageOrientationPortrait As System.Windows.Controls.RadioButton
    
    Friend WithEvents rbtnPageOrientationLandscape As System.Windows.Controls.RadioButton
    
    Friend WithEvents lblMargins As System.Windows.Controls.Label
    
    Friend WithEvents txtMarginLeft As VScodePrint2015.ucWpfNumericUpDown
    
    Friend WithEvents txtMarginRight As VScodePrint2015.ucWpfNumericUpDown
    
    Friend WithEvents txtMarginTop As VScodePrint2015.ucWpfNumericUpDown
    
    Friend WithEvents txtMarginBottom As VScodePrint2015.ucWpfNumericUpDown
    
    Friend WithEvents lblUnits As System.Windows.Controls.Label
    
    Friend WithEvents cboMarginUnits As System.Windows.Controls.ComboBox
    
    Friend WithEvents expTOC As System.Windows.Controls.Expander
    
    Friend WithEvents chkOutputTOC As System.Windows.Controls.CheckBox
    
    Friend WithEvents chkTocIncludeMethods As System.Windows.Controls.CheckBox
    
    Friend WithEvents chkTocIncludeProperties As System.Windows.Controls.CheckBox
    
    Friend WithEvents chkTOCSortMethodsAndProperties As System.Windows.Controls.CheckBox
    
    Friend WithEvents expWatermark As System.Windows.Controls.Expander
    
    Friend WithEvents chkOutputWatermark As System.Windows.Controls.CheckBox
    
    Friend WithEvents lblWatermarkFilename As System.Windows.Controls.Label
    
    Friend WithEvents btnBrowseWatermarkFilename As System.Windows.Controls.Button
    
    Friend WithEvents txtWatermarkFilename As System.Windows.Controls.TextBox
    
    Friend WithEvents lblOutputDevice As System.Windows.Controls.Label
    
    Friend WithEvents cboOutputDevices As System.Windows.Controls.ComboBox
    
    ''' <summary>
    ''' The print preview is shown inside this Grid. The Windows Forms integration import above is
    ''' there for hosting non-WPF content in it.
    ''' </summary>
    Friend WithEvents grdPrintPreview As System.Windows.Controls.Grid
    
    Friend WithEvents lblPreviewLanguage As System.Windows.Controls.Label
    
    Friend WithEvents cboPreviewLanguage As System.Windows.Controls.ComboBox
    
    '''<summary>
    '''InitializeComponent
    '''</summary>
    <System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
     System.CodeDom.Compiler.GeneratedCodeAttribute("PresentationBuildTasks", "4.0.0.0")>  _
    Public Sub InitializeComponent() Implements System.Windows.Markup.IComponentConnector.InitializeComponent
        If _isClosing Then
            Return
        End If
        _isClosing = true
        Dim resourceLocater As System.Uri = New System.Uri("/C#VbCodePrint2013;component/options/options.xaml", System.UriKind.Relative)
        
        System.Windows.Application.LoadComponent(Me, resourceLocater)
    End Sub
    
    ''' <summary>
    ''' Builds a delegate bound to this window for a handler method named only by a string in the
    ''' markup. The method is looked up by name on Me at run time, so renaming or re-signing a
    ''' handler without changing the markup makes CreateDelegate throw ArgumentException during load
    ''' rather than failing the build.
    ''' </summary>
    <System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
     System.CodeDom.Compiler.GeneratedCodeAttribute("PresentationBuildTasks", "4.0.0.0")>  _
    Friend Function CreateHandler(ByVal delegateType As System.Type, ByVal handler As String) As System.[Delegate]
        ' The handler's parameters must fit delegateType. For example, a method taking (Object,
        ' RoutedEventArgs) can back a RoutedEventHandler. A method with other parameters fails
        ' here, not at compile time.
        Return System.[Delegate].CreateDelegate(delegateType, Me, handler)
    End Function
End Class
End Namespace
