' Binds the elements of the options window's markup to the fields of this class and wires their
' routed events. InitializeComponent loads the markup at most once, guarded by _contentLoaded.
' While that load runs, WPF calls Connect with a number for each named element or handler, and
' Connect casts the element and stores it in the matching field. Connect also attaches Expanded
' and Collapsed handlers to the fourteen expanders and Click handlers to the four buttons at the
' end. CreateHandler builds a delegate to an instance method of this window, looked up by name.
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
    ''' Set by connection 14. Assigning a WithEvents field detaches any Handles-clause handlers from
    ''' the control it held before and attaches them to the new one. That rewiring happens here and
    ''' for every other field below when Connect assigns it.
    ''' </summary>
    Friend WithEvents cboColorUsing As System.Windows.Controls.ComboBox
    
    ''' <summary>
    ''' Connection 15. The order of these declarations does not have to follow the connection
    ''' numbers; only the Case numbers in Connect must match the markup.
    ''' </summary>
    Friend WithEvents lblDisplayItems As System.Windows.Controls.Label
    
    ''' <summary>
    ''' Connection 16. This is one of two ListBoxes Connect binds, with lstDividerItem at 85.
    ''' Connect attaches no selection handler to it.
    ''' </summary>
    Friend WithEvents lstDisplayItems As System.Windows.Controls.ListBox
    
    Friend WithEvents lblFontName As System.Windows.Controls.Label
    
    ''' <summary>
    ''' Connection 18, directly after its label at 17. Connect attaches no event handler to it.
    ''' </summary>
    Friend WithEvents cboFontNames As System.Windows.Controls.ComboBox
    
    Friend WithEvents lblFontSize As System.Windows.Controls.Label
    
    ''' <summary>
    ''' Connection 20, paired with lblFontSize at 19. Like the other combos apart from the expanders
    ''' and the four bottom buttons, it gets no handler in Connect.
    ''' </summary>
    Friend WithEvents cboFontSizes As System.Windows.Controls.ComboBox
    
    ''' <summary>
    ''' Connection 21, the last control before the colour-output group that starts at 22.
    ''' </summary>
    Friend WithEvents chkFontBold As System.Windows.Controls.CheckBox
    
    ''' <summary>
    ''' Connection 22. In the markup it comes immediately before pnlOutputInColor, at 23.
    ''' </summary>
    Friend WithEvents chkOutputInColor As System.Windows.Controls.CheckBox
    
    ''' <summary>
    ''' StackPanel from connection 23. It is followed by the foreground and background label and
    ''' picker pairs, 24 to 27.
    ''' </summary>
    Friend WithEvents pnlOutputInColor As System.Windows.Controls.StackPanel
    
    Friend WithEvents lblFontForeground As System.Windows.Controls.Label
    
    ''' <summary>
    ''' Connection 25. Connect uses CType to the custom picker type, so an element of any other type
    ''' at that position raises InvalidCastException during the load.
    ''' </summary>
    Friend WithEvents clrFontForeground As VScodePrint2015.ucWpxColorPicker
    
    Friend WithEvents lblFontBackground As System.Windows.Controls.Label
    
    ''' <summary>
    ''' Connection 27, the last element connected before the line-number expander at 28.
    ''' </summary>
    Friend WithEvents clrFontBackground As VScodePrint2015.ucWpxColorPicker
    
    ''' <summary>
    ''' Connection 8, the first of the fourteen expanders. Each of them shares the same pair of
    ''' Expanded and Collapsed handlers.
    ''' </summary>
    Friend WithEvents expGeneral As System.Windows.Controls.Expander
    
    ''' <summary>
    ''' Connections 9 to 11 are the three check boxes that follow expGeneral in the markup; this is
    ''' the first.
    ''' </summary>
    Friend WithEvents chkOutputDesignerGeneratedSourceCode As System.Windows.Controls.CheckBox
    
    ''' <summary>
    ''' Connection 10, between the designer-code and collapsed-outline check boxes.
    ''' </summary>
    Friend WithEvents chkOutputComments As System.Windows.Controls.CheckBox
    
    ''' <summary>
    ''' Connection 11, the last element before expFontsAndColors at 12.
    ''' </summary>
    Friend WithEvents chkOutputCollapsedOutlines As System.Windows.Controls.CheckBox
    
    ''' <summary>
    ''' Expander from connection 72. The check box and four radio buttons at 73 to 77 follow it.
    ''' </summary>
    Friend WithEvents expIndex As System.Windows.Controls.Expander
    
    ''' <summary>
    ''' Connection 73, immediately ahead of the four index-position radio buttons.
    ''' </summary>
    Friend WithEvents chkOutputIndex As System.Windows.Controls.CheckBox
    
    ''' <summary>
    ''' Connection 74, the first of the radio buttons at 74 to 77. Connect attaches no Checked
    ''' handlers to any of them.
    ''' </summary>
    Friend WithEvents rbtnIndexEndofProjectItem As System.Windows.Controls.RadioButton
    
    ''' <summary>
    ''' Connection 75.
    ''' </summary>
    Friend WithEvents rbtnIndexEndofProject As System.Windows.Controls.RadioButton
    
    ''' <summary>
    ''' Connection 76.
    ''' </summary>
    Friend WithEvents rbtnIndexEndofSolution As System.Windows.Controls.RadioButton
    
    ''' <summary>
    ''' Connection 77, the last element before expTOC at 78.
    ''' </summary>
    Friend WithEvents rbtnIndexEndofOutput As System.Windows.Controls.RadioButton
    
    ''' <summary>
    ''' Expander from connection 28. Its controls run from 29 to 36.
    ''' </summary>
    Friend WithEvents expLineNumbers As System.Windows.Controls.Expander
    
    ''' <summary>
    ''' Connection 29, directly before pnlOutputLineNumbers at 30.
    ''' </summary>
    Friend WithEvents chkOutputLineNumbers As System.Windows.Controls.CheckBox
    
    ''' <summary>
    ''' StackPanel from connection 30. The interval label and up-down at 31 and 32 follow it.
    ''' </summary>
    Friend WithEvents pnlOutputLineNumbers As System.Windows.Controls.StackPanel
    
    ''' <summary>
    ''' Connection 32. Its label is 31, so this field is declared before lblLineNumberInterval but
    ''' connected after it.
    ''' </summary>
    Friend WithEvents txtLineNumberInterval As VScodePrint2015.ucWpfNumericUpDown
    
    ''' <summary>
    ''' Connection 31.
    ''' </summary>
    Friend WithEvents lblLineNumberInterval As System.Windows.Controls.Label
    
    ''' <summary>
    ''' GroupBox from connection 33. The three reset radio buttons at 34 to 36 follow it.
    ''' </summary>
    Friend WithEvents grpResetLineNumber As System.Windows.Controls.GroupBox
    
    ''' <summary>
    ''' Connection 34.
    ''' </summary>
    Friend WithEvents rbtnLineNumbersResetNever As System.Windows.Controls.RadioButton
    
    ''' <summary>
    ''' Connection 35.
    ''' </summary>
    Friend WithEvents rbtnLineNumbersResetStartOfProcedure As System.Windows.Controls.RadioButton
    
    ''' <summary>
    ''' Connection 36, the last element before expAlternativeLineColor at 37.
    ''' </summary>
    Friend WithEvents rbtnLineNumbersResetStartOfProjectItem As System.Windows.Controls.RadioButton
    
    ''' <summary>
    ''' Expander from connection 44. A header group (45 to 51) and a footer group (52 to 58) come
    ''' after it.
    ''' </summary>
    Friend WithEvents expPageHeaderFooter As System.Windows.Controls.Expander
    
    ''' <summary>
    ''' GroupBox from connection 45. It is followed by three label and combo pairs: left 46/47,
    ''' centre 48/49, right 50/51.
    ''' </summary>
    Friend WithEvents grpHeader As System.Windows.Controls.GroupBox
    
    Friend WithEvents lblHeaderLeft As System.Windows.Controls.Label
    
    ''' <summary>
    ''' Connection 47.
    ''' </summary>
    Friend WithEvents cboHeaderLeft As System.Windows.Controls.ComboBox
    
    Friend WithEvents lblHeaderCenter As System.Windows.Controls.Label
    
    ''' <summary>
    ''' Connection 49.
    ''' </summary>
    Friend WithEvents cboHeaderCenter As System.Windows.Controls.ComboBox
    
    Friend WithEvents lblHeaderRight As System.Windows.Controls.Label
    
    ''' <summary>
    ''' Connection 51.
    ''' </summary>
    Friend WithEvents cboHeaderRight As System.Windows.Controls.ComboBox
    
    ''' <summary>
    ''' GroupBox from connection 52. It uses the same layout as grpHeader, with pairs 53/54, 55/56
    ''' and 57/58.
    ''' </summary>
    Friend WithEvents grpFooter As System.Windows.Controls.GroupBox
    
    Friend WithEvents lblFooterLeft As System.Windows.Controls.Label
    
    ''' <summary>
    ''' Connection 54.
    ''' </summary>
    Friend WithEvents cboFooterLeft As System.Windows.Controls.ComboBox
    
    Friend WithEvents lblFooterCenter As System.Windows.Controls.Label
    
    ''' <summary>
    ''' Connection 56.
    ''' </summary>
    Friend WithEvents cboFooterCenter As System.Windows.Controls.ComboBox
    
    Friend WithEvents lblFooterRight As System.Windows.Controls.Label
    
    ''' <summary>
    ''' Connection 58, the last element before expPageLayout at 59.
    ''' </summary>
    Friend WithEvents cboFooterRight As System.Windows.Controls.ComboBox
    
    ''' <summary>
    ''' Expander from connection 59. Paper size, orientation, margins and units follow, 60 to 71.
    ''' </summary>
    Friend WithEvents expPageLayout As System.Windows.Controls.Expander
    
    Friend WithEvents lblPaperSize As System.Windows.Controls.Label
    
    ''' <summary>
    ''' Connection 61.
    ''' </summary>
    Friend WithEvents cboPaperSizes As System.Windows.Controls.ComboBox
    
    Friend WithEvents lblOrientation As System.Windows.Controls.Label
    
    ''' <summary>
    ''' Connection 63. It is paired with the landscape button at 64, and neither gets a handler in
    ''' Connect.
    ''' </summary>
    Friend WithEvents rbtnPageOrientationPortrait As System.Windows.Controls.RadioButton
    
    ''' <summary>
    ''' Connection 64.
    ''' </summary>
    Friend WithEvents rbtnPageOrientationLandscape As System.Windows.Controls.RadioButton
    
    Friend WithEvents lblMargins As System.Windows.Controls.Label
    
    ''' <summary>
    ''' Connection 66. The four margin up-downs are connected in the order left, right, top, bottom
    ''' (66 to 69).
    ''' </summary>
    Friend WithEvents txtMarginLeft As VScodePrint2015.ucWpfNumericUpDown
    
    ''' <summary>
    ''' Connection 67.
    ''' </summary>
    Friend WithEvents txtMarginRight As VScodePrint2015.ucWpfNumericUpDown
    
    ''' <summary>
    ''' Connection 68.
    ''' </summary>
    Friend WithEvents txtMarginTop As VScodePrint2015.ucWpfNumericUpDown
    
    ''' <summary>
    ''' Connection 69.
    ''' </summary>
    Friend WithEvents txtMarginBottom As VScodePrint2015.ucWpfNumericUpDown
    
    Friend WithEvents lblUnits As System.Windows.Controls.Label
    
    ''' <summary>
    ''' Connection 71, the last element before expIndex at 72.
    ''' </summary>
    Friend WithEvents cboMarginUnits As System.Windows.Controls.ComboBox
    
    ''' <summary>
    ''' Expander from connection 78. Check boxes 79 to 82 follow it.
    ''' </summary>
    Friend WithEvents expTOC As System.Windows.Controls.Expander
    
    Friend WithEvents chkOutputTOC As System.Windows.Controls.CheckBox
    
    ''' <summary>
    ''' Connection 80.
    ''' </summary>
    Friend WithEvents chkTocIncludeMethods As System.Windows.Controls.CheckBox
    
    ''' <summary>
    ''' Connection 81.
    ''' </summary>
    Friend WithEvents chkTocIncludeProperties As System.Windows.Controls.CheckBox
    
    ''' <summary>
    ''' Connection 82, the last element before expDividers at 83.
    ''' </summary>
    Friend WithEvents chkTOCSortMethodsAndProperties As System.Windows.Controls.CheckBox
    
    ''' <summary>
    ''' Expander from connection 116. The watermark check box, label, browse button and text box,
    ''' 117 to 120, follow it.
    ''' </summary>
    Friend WithEvents expWatermark As System.Windows.Controls.Expander
    
    Friend WithEvents chkOutputWatermark As System.Windows.Controls.CheckBox
    
    Friend WithEvents lblWatermarkFilename As System.Windows.Controls.Label
    
    ''' <summary>
    ''' Connection 119. Unlike the buttons at 130 to 133, it gets no Click handler in Connect; a
    ''' Handles clause on this WithEvents field would be the way to react to it.
    ''' </summary>
    Friend WithEvents btnBrowseWatermarkFilename As System.Windows.Controls.Button
    
    ''' <summary>
    ''' Connection 120, connected after the browse button even though it is declared after it here.
    ''' </summary>
    Friend WithEvents txtWatermarkFilename As System.Windows.Controls.TextBox
    
    Friend WithEvents lblOutputDevice As System.Windows.Controls.Label
    
    ''' <summary>
    ''' Connection 126. It comes after all fourteen expanders in the markup.
    ''' </summary>
    Friend WithEvents cboOutputDevices As System.Windows.Controls.ComboBox
    
    ''' <summary>
    ''' Grid from connection 129, connected after both preview-language controls at 127 and 128.
    ''' </summary>
    Friend WithEvents grdPrintPreview As System.Windows.Controls.Grid
    
    Friend WithEvents lblPreviewLanguage As System.Windows.Controls.Label
    
    ''' <summary>
    ''' Connection 128.
    ''' </summary>
    Friend WithEvents cboPreviewLanguage As System.Windows.Controls.ComboBox
    
    '''<summary>
    '''InitializeComponent
    '''</summary>
    <System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
     System.CodeDom.Compiler.GeneratedCodeAttribute("PresentationBuildTasks", "4.0.0.0")>  _
    Public Sub InitializeComponent() Implements System.Windows.Markup.IComponentConnector.InitializeComponent
        If _contentLoaded Then
            Return
        End If
        _contentLoaded = true
        Dim resourceLocater As System.Uri = New System.Uri("/VScodePrint2015;component/vscodeprint2015/wpxoptionswindow.xaml", System.UriKind.Relative)
        
        System.Windows.Application.LoadComponent(Me, resourceLocater)
    End Sub
    
    ''' <summary>
    ''' Called by LoadComponent once for each element of wpxOptionsWindow.xaml that has a name or a handler,
    ''' in the order of the markup: it puts the element in its field and attaches the handlers the
    ''' markup names. Follows the markup compiler's code for the view (whose own file is not compiled),
    ''' so the numbers must be redone whenever a named element or a handler is added to or moved in the
    ''' markup.
    ''' </summary>
    <System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
     System.CodeDom.Compiler.GeneratedCodeAttribute("PresentationBuildTasks", "4.0.0.0"),  _
     System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Never)>  _
    Sub System_Windows_Markup_IComponentConnector_Connect(ByVal connectionId As Integer, ByVal target As Object) Implements System.Windows.Markup.IComponentConnector.Connect
        ' Each call handles exactly one element. A VB Select Case runs only the first matching
        ' branch, so there is no fall-through between cases.
        Select Case connectionId
            Case 1
                ' Connection 1 is the only one cast to the window's own type.
                Me.winOptions = CType(target, VScodePrint2015.PrintOptionsWindow)
            Case 2
                ' Connection 2 is cast to AboutPanel; a different element type at this position
                ' fails the cast during the load.
                Me.ucWindowTitle = CType(target, VScodePrint2015.AboutPanel)
            Case 3
                ' Connections 3 to 7 are layout containers (a Grid, a Label, a ScrollViewer,
                ' another Grid and a DockPanel) that come before the first expander.
                Me.expanderGrid = CType(target, System.Windows.Controls.Grid)
            Case 4
                Me.lblExpanderTitle = CType(target, System.Windows.Controls.Label)
            Case 5
                Me.svMain = CType(target, System.Windows.Controls.ScrollViewer)
            Case 6
                Me.expParent = CType(target, System.Windows.Controls.Grid)
            Case 7
                Me.spExpanderContainer = CType(target, System.Windows.Controls.DockPanel)
            Case 8
                Me.expGeneral = CType(target, System.Windows.Controls.Expander)
                ' AddHandler adds these alongside any Handles clauses. If a Handles clause on this
                ' WithEvents field also named Expander_Expanded, the method would run twice for
                ' each expansion.
                AddHandler Me.expGeneral.Expanded, New System.Windows.RoutedEventHandler(AddressOf Me.Expander_Expanded)
                ' Expanded and Collapsed are bubbling routed events, so if expanders are ever
                ' nested, an outer expander's handler also receives the inner one's event. The
                ' handler then has to check the source.
                AddHandler Me.expGeneral.Collapsed, New System.Windows.RoutedEventHandler(AddressOf Me.Expander_Collapsed)
            Case 9
                Me.chkOutputDesignerGeneratedSourceCode = CType(target, System.Windows.Controls.CheckBox)
            Case 10
                Me.chkOutputComments = CType(target, System.Windows.Controls.CheckBox)
            Case 11
                Me.chkOutputCollapsedOutlines = CType(target, System.Windows.Controls.CheckBox)
            Case 12
                ' The same two handler methods serve every expander, so they cannot assume which
                ' expander raised the event.
                Me.expFontsAndColors = CType(target, System.Windows.Controls.Expander)
                AddHandler Me.expFontsAndColors.Expanded, New System.Windows.RoutedEventHandler(AddressOf Me.Expander_Expanded)
                AddHandler Me.expFontsAndColors.Collapsed, New System.Windows.RoutedEventHandler(AddressOf Me.Expander_Collapsed)
            Case 13
                Me.lblColorUsing = CType(target, System.Windows.Controls.Label)
            Case 14
                Me.cboColorUsing = CType(target, System.Windows.Controls.ComboBox)
            Case 15
                Me.lblDisplayItems = CType(target, System.Windows.Controls.Label)
            Case 16
                Me.lstDisplayItems = CType(target, System.Windows.Controls.ListBox)
            Case 17
                Me.lblFontName = CType(target, System.Windows.Controls.Label)
            Case 18
                Me.cboFontNames = CType(target, System.Windows.Controls.ComboBox)
            Case 19
                Me.lblFontSize = CType(target, System.Windows.Controls.Label)
            Case 20
                Me.cboFontSizes = CType(target, System.Windows.Controls.ComboBox)
            Case 21
                Me.chkFontBold = CType(target, System.Windows.Controls.CheckBox)
            Case 22
                Me.chkOutputInColor = CType(target, System.Windows.Controls.CheckBox)
            Case 23
                Me.pnlOutputInColor = CType(target, System.Windows.Controls.StackPanel)
            Case 24
                Me.lblFontForeground = CType(target, System.Windows.Controls.Label)
            Case 25
                Me.clrFontForeground = CType(target, VScodePrint2015.ucWpxColorPicker)
            Case 26
                Me.lblFontBackground = CType(target, System.Windows.Controls.Label)
            Case 27
                Me.clrFontBackground = CType(target, VScodePrint2015.ucWpxColorPicker)
            Case 28
                ' Third expander; this field's declaration has a comment of its own above.
                Me.expLineNumbers = CType(target, System.Windows.Controls.Expander)
                AddHandler Me.expLineNumbers.Expanded, New System.Windows.RoutedEventHandler(AddressOf Me.Expander_Expanded)
                AddHandler Me.expLineNumbers.Collapsed, New System.Windows.RoutedEventHandler(AddressOf Me.Expander_Collapsed)
            Case 29
                Me.chkOutputLineNumbers = CType(target, System.Windows.Controls.CheckBox)
            Case 30
                Me.pnlOutputLineNumbers = CType(target, System.Windows.Controls.StackPanel)
            Case 31
                Me.lblLineNumberInterval = CType(target, System.Windows.Controls.Label)
            Case 32
                Me.txtLineNumberInterval = CType(target, VScodePrint2015.ucWpfNumericUpDown)
            Case 33
                Me.grpResetLineNumber = CType(target, System.Windows.Controls.GroupBox)
            Case 34
                Me.rbtnLineNumbersResetNever = CType(target, System.Windows.Controls.RadioButton)
            Case 35
                Me.rbtnLineNumbersResetStartOfProcedure = CType(target, System.Windows.Controls.RadioButton)
            Case 36
                Me.rbtnLineNumbersResetStartOfProjectItem = CType(target, System.Windows.Controls.RadioButton)
            Case 37
                ' Expander at 37. Its controls, 38 to 43, end with a button.
                Me.expAlternativeLineColor = CType(target, System.Windows.Controls.Expander)
                AddHandler Me.expAlternativeLineColor.Expanded, New System.Windows.RoutedEventHandler(AddressOf Me.Expander_Expanded)
                AddHandler Me.expAlternativeLineColor.Collapsed, New System.Windows.RoutedEventHandler(AddressOf Me.Expander_Collapsed)
            Case 38
                Me.chkUseAlternativeLineColors = CType(target, System.Windows.Controls.CheckBox)
            Case 39
                Me.lblAlternativeLineBackgroundColor = CType(target, System.Windows.Controls.Label)
            Case 40
                Me.clrAlternativeLineColor = CType(target, VScodePrint2015.ucWpxColorPicker)
            Case 41
                Me.lblTransparency = CType(target, System.Windows.Controls.Label)
            Case 42
                ' Connection 42 uses the custom up-down type, like the interval and margin fields.
                Me.txtAlternativeLineColorAlphaBlend = CType(target, VScodePrint2015.ucWpfNumericUpDown)
            Case 43
                ' No Click handler is attached here, in contrast to the four buttons at 130 to
                ' 133.
                Me.btnAlternativeLineColorDefault = CType(target, System.Windows.Controls.Button)
            Case 44
                Me.expPageHeaderFooter = CType(target, System.Windows.Controls.Expander)
                AddHandler Me.expPageHeaderFooter.Expanded, New System.Windows.RoutedEventHandler(AddressOf Me.Expander_Expanded)
                AddHandler Me.expPageHeaderFooter.Collapsed, New System.Windows.RoutedEventHandler(AddressOf Me.Expander_Collapsed)
            Case 45
                Me.grpHeader = CType(target, System.Windows.Controls.GroupBox)
            Case 46
                Me.lblHeaderLeft = CType(target, System.Windows.Controls.Label)
            Case 47
                Me.cboHeaderLeft = CType(target, System.Windows.Controls.ComboBox)
            Case 48
                Me.lblHeaderCenter = CType(target, System.Windows.Controls.Label)
            Case 49
                Me.cboHeaderCenter = CType(target, System.Windows.Controls.ComboBox)
            Case 50
                Me.lblHeaderRight = CType(target, System.Windows.Controls.Label)
            Case 51
                Me.cboHeaderRight = CType(target, System.Windows.Controls.ComboBox)
            Case 52
                Me.grpFooter = CType(target, System.Windows.Controls.GroupBox)
            Case 53
                Me.lblFooterLeft = CType(target, System.Windows.Controls.Label)
            Case 54
                Me.cboFooterLeft = CType(target, System.Windows.Controls.ComboBox)
            Case 55
                Me.lblFooterCenter = CType(target, System.Windows.Controls.Label)
            Case 56
                Me.cboFooterCenter = CType(target, System.Windows.Controls.ComboBox)
            Case 57
                Me.lblFooterRight = CType(target, System.Windows.Controls.Label)
            Case 58
                Me.cboFooterRight = CType(target, System.Windows.Controls.ComboBox)
            Case 59
                ' Page-layout expander. It gets the same shared pair of handlers as the others.
                Me.expPageLayout = CType(target, System.Windows.Controls.Expander)
                AddHandler Me.expPageLayout.Expanded, New System.Windows.RoutedEventHandler(AddressOf Me.Expander_Expanded)
                AddHandler Me.expPageLayout.Collapsed, New System.Windows.RoutedEventHandler(AddressOf Me.Expander_Collapsed)
            Case 60
                Me.lblPaperSize = CType(target, System.Windows.Controls.Label)
            Case 61
                Me.cboPaperSizes = CType(target, System.Windows.Controls.ComboBox)
            Case 62
                Me.lblOrientation = CType(target, System.Windows.Controls.Label)
            Case 63
                Me.rbtnPageOrientationPortrait = CType(target, System.Windows.Controls.RadioButton)
            Case 64
                Me.rbtnPageOrientationLandscape = CType(target, System.Windows.Controls.RadioButton)
            Case 65
                Me.lblMargins = CType(target, System.Windows.Controls.Label)
            Case 66
                Me.txtMarginLeft = CType(target, VScodePrint2015.ucWpfNumericUpDown)
            Case 67
                Me.txtMarginRight = CType(target, VScodePrint2015.ucWpfNumericUpDown)
            Case 68
                Me.txtMarginTop = CType(target, VScodePrint2015.ucWpfNumericUpDown)
            Case 69
                Me.txtMarginBottom = CType(target, VScodePrint2015.ucWpfNumericUpDown)
            Case 70
                Me.lblUnits = CType(target, System.Windows.Controls.Label)
            Case 71
                Me.cboMarginUnits = CType(target, System.Windows.Controls.ComboBox)
            Case 72
                ' Index expander, connected after the page-layout controls.
                Me.expIndex = CType(target, System.Windows.Controls.Expander)
                AddHandler Me.expIndex.Expanded, New System.Windows.RoutedEventHandler(AddressOf Me.Expander_Expanded)
                AddHandler Me.expIndex.Collapsed, New System.Windows.RoutedEventHandler(AddressOf Me.Expander_Collapsed)
            Case 73
                Me.chkOutputIndex = CType(target, System.Windows.Controls.CheckBox)
            Case 74
                Me.rbtnIndexEndofProjectItem = CType(target, System.Windows.Controls.RadioButton)
            Case 75
                Me.rbtnIndexEndofProject = CType(target, System.Windows.Controls.RadioButton)
            Case 76
                Me.rbtnIndexEndofSolution = CType(target, System.Windows.Controls.RadioButton)
            Case 77
                Me.rbtnIndexEndofOutput = CType(target, System.Windows.Controls.RadioButton)
            Case 78
                Me.expTOC = CType(target, System.Windows.Controls.Expander)
                AddHandler Me.expTOC.Expanded, New System.Windows.RoutedEventHandler(AddressOf Me.Expander_Expanded)
                AddHandler Me.expTOC.Collapsed, New System.Windows.RoutedEventHandler(AddressOf Me.Expander_Collapsed)
            Case 79
                Me.chkOutputTOC = CType(target, System.Windows.Controls.CheckBox)
            Case 80
                Me.chkTocIncludeMethods = CType(target, System.Windows.Controls.CheckBox)
            Case 81
                Me.chkTocIncludeProperties = CType(target, System.Windows.Controls.CheckBox)
            Case 82
                Me.chkTOCSortMethodsAndProperties = CType(target, System.Windows.Controls.CheckBox)
            Case 83
                ' Dividers expander. Its controls, 84 to 95, include a list, three radio buttons
                ' and a line-settings panel.
                Me.expDividers = CType(target, System.Windows.Controls.Expander)
                AddHandler Me.expDividers.Expanded, New System.Windows.RoutedEventHandler(AddressOf Me.Expander_Expanded)
                AddHandler Me.expDividers.Collapsed, New System.Windows.RoutedEventHandler(AddressOf Me.Expander_Collapsed)
            Case 84
                Me.lblDividerItem = CType(target, System.Windows.Controls.Label)
            Case 85
                Me.lstDividerItem = CType(target, System.Windows.Controls.ListBox)
            Case 86
                Me.lblDividerKind = CType(target, System.Windows.Controls.Label)
            Case 87
                Me.rbtnDividerKindNone = CType(target, System.Windows.Controls.RadioButton)
            Case 88
                Me.rbtnDividerKindPageBreak = CType(target, System.Windows.Controls.RadioButton)
            Case 89
                Me.rbtnDividerKindDrawLine = CType(target, System.Windows.Controls.RadioButton)
            Case 90
                ' StackPanel at 90. The thickness and colour controls at 91 to 94 follow it.
                Me.pnlDividerLine = CType(target, System.Windows.Controls.StackPanel)
            Case 91
                ' The field is bound exactly as named; the Case must keep using this spelling.
                Me.lblDivideLineThickeness = CType(target, System.Windows.Controls.Label)
            Case 92
                Me.cboDividerLineThickness = CType(target, System.Windows.Controls.ComboBox)
            Case 93
                Me.lblDividerLineColor = CType(target, System.Windows.Controls.Label)
            Case 94
                Me.clrDividerLineColor = CType(target, VScodePrint2015.ucWpxColorPicker)
            Case 95
                ' Connection 95, the last element before expConnectingLines at 96.
                Me.chkKeepProcedureCodesLineTogether = CType(target, System.Windows.Controls.CheckBox)
            Case 96
                Me.expConnectingLines = CType(target, System.Windows.Controls.Expander)
                AddHandler Me.expConnectingLines.Expanded, New System.Windows.RoutedEventHandler(AddressOf Me.Expander_Expanded)
                AddHandler Me.expConnectingLines.Collapsed, New System.Windows.RoutedEventHandler(AddressOf Me.Expander_Collapsed)
            Case 97
                Me.chkDrawConnectingLines = CType(target, System.Windows.Controls.CheckBox)
            Case 98
                Me.lblConnectingLinesThickness = CType(target, System.Windows.Controls.Label)
            Case 99
                Me.cboConnectingLinesThickness = CType(target, System.Windows.Controls.ComboBox)
            Case 100
                Me.lblConnectingLinesColor = CType(target, System.Windows.Controls.Label)
            Case 101
                Me.clrConnectingLines = CType(target, VScodePrint2015.ucWpxColorPicker)
            Case 102
                ' Bitmaps expander. The folder controls and three alignment radio buttons, 103 to
                ' 110, follow it.
                Me.expBitmaps = CType(target, System.Windows.Controls.Expander)
                AddHandler Me.expBitmaps.Expanded, New System.Windows.RoutedEventHandler(AddressOf Me.Expander_Expanded)
                AddHandler Me.expBitmaps.Collapsed, New System.Windows.RoutedEventHandler(AddressOf Me.Expander_Collapsed)
            Case 103
                Me.chkOutputBitmaps = CType(target, System.Windows.Controls.CheckBox)
            Case 104
                Me.lblBitmapsFoldername = CType(target, System.Windows.Controls.Label)
            Case 105
                ' Browse button at 105. Connect gives it no Click handler.
                Me.btnBrowseBitmaps = CType(target, System.Windows.Controls.Button)
            Case 106
                Me.txtBitmapsFolderName = CType(target, System.Windows.Controls.TextBox)
            Case 107
                Me.lblAlignment = CType(target, System.Windows.Controls.Label)
            Case 108
                Me.rbtnBitmapsAlignmentLeft = CType(target, System.Windows.Controls.RadioButton)
            Case 109
                Me.rbtnBitmapsAlignmentCenter = CType(target, System.Windows.Controls.RadioButton)
            Case 110
                Me.rbtnBitmapsAlignmentRight = CType(target, System.Windows.Controls.RadioButton)
            Case 111
                Me.expCoversheet = CType(target, System.Windows.Controls.Expander)
                AddHandler Me.expCoversheet.Expanded, New System.Windows.RoutedEventHandler(AddressOf Me.Expander_Expanded)
                AddHandler Me.expCoversheet.Collapsed, New System.Windows.RoutedEventHandler(AddressOf Me.Expander_Collapsed)
            Case 112
                ' VB identifiers are not case-sensitive, so this capitalised name refers to the
                ' same field however its declaration is cased.
                Me.ChkOutputCoversheet = CType(target, System.Windows.Controls.CheckBox)
            Case 113
                Me.lblCoversheetFilename = CType(target, System.Windows.Controls.Label)
            Case 114
                ' Connection 114, with no Click handler in Connect.
                Me.btnBrowseCoversheetFilename = CType(target, System.Windows.Controls.Button)
            Case 115
                Me.txtCoversheetFilename = CType(target, System.Windows.Controls.TextBox)
            Case 116
                Me.expWatermark = CType(target, System.Windows.Controls.Expander)
                AddHandler Me.expWatermark.Expanded, New System.Windows.RoutedEventHandler(AddressOf Me.Expander_Expanded)
                AddHandler Me.expWatermark.Collapsed, New System.Windows.RoutedEventHandler(AddressOf Me.Expander_Collapsed)
            Case 117
                Me.chkOutputWatermark = CType(target, System.Windows.Controls.CheckBox)
            Case 118
                Me.lblWatermarkFilename = CType(target, System.Windows.Controls.Label)
            Case 119
                Me.btnBrowseWatermarkFilename = CType(target, System.Windows.Controls.Button)
            Case 120
                Me.txtWatermarkFilename = CType(target, System.Windows.Controls.TextBox)
            Case 121
                ' The fourteenth and last expander. Its label, text box and TextBlock, 122 to 124,
                ' follow it.
                Me.expExcludeFilesAndFolders = CType(target, System.Windows.Controls.Expander)
                AddHandler Me.expExcludeFilesAndFolders.Expanded, New System.Windows.RoutedEventHandler(AddressOf Me.Expander_Expanded)
                AddHandler Me.expExcludeFilesAndFolders.Collapsed, New System.Windows.RoutedEventHandler(AddressOf Me.Expander_Collapsed)
            Case 122
                Me.lblExcludeFilesAndFolders = CType(target, System.Windows.Controls.Label)
            Case 123
                Me.txtExcludeFilesAndFolders = CType(target, System.Windows.Controls.TextBox)
            Case 124
                ' The only TextBlock among the connected elements.
                Me.tbExcludeFilesAndFolders = CType(target, System.Windows.Controls.TextBlock)
            Case 125
                Me.lblOutputDevice = CType(target, System.Windows.Controls.Label)
            Case 126
                Me.cboOutputDevices = CType(target, System.Windows.Controls.ComboBox)
            Case 127
                Me.lblPreviewLanguage = CType(target, System.Windows.Controls.Label)
            Case 128
                Me.cboPreviewLanguage = CType(target, System.Windows.Controls.ComboBox)
            Case 129
                Me.grdPrintPreview = CType(target, System.Windows.Controls.Grid)
            Case 130
                Me.btnSaveAs = CType(target, System.Windows.Controls.Button)
                ' The handler's name differs from the field's name. Renaming either method means
                ' updating this AddressOf.
                AddHandler Me.btnSaveAs.Click, New System.Windows.RoutedEventHandler(AddressOf Me.btnSaveAsOptions_Click)
            Case 131
                Me.btnRestore = CType(target, System.Windows.Controls.Button)
                ' The restore button follows the same pattern: the field is assigned first, then
                ' its Click handler is added.
                AddHandler Me.btnRestore.Click, New System.Windows.RoutedEventHandler(AddressOf Me.btnRestoreOptions_Click)
            Case 132
                Me.btnCancel = CType(target, System.Windows.Controls.Button)
                ' The cancel button's Click handler is added here.
                AddHandler Me.btnCancel.Click, New System.Windows.RoutedEventHandler(AddressOf Me.btnCancel_Click)
            Case 133
                Me.btnDone = CType(target, System.Windows.Controls.Button)
                ' Connection 133 is the highest ID handled by a named Case.
                AddHandler Me.btnDone.Click, New System.Windows.RoutedEventHandler(AddressOf Me.btnDone_Click)
            Case Else
                Me._contentLoaded = True
        End Select
    End Sub
    
    ''' <summary>
    ''' Returns a delegate of the given type bound to an instance method of this window whose name
    ''' is passed as a string.
    ''' </summary>
    <System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
     System.CodeDom.Compiler.GeneratedCodeAttribute("PresentationBuildTasks", "4.0.0.0")>  _
    Friend Function CreateHandler(ByVal delegateType As System.Type, ByVal handler As String) As System.[Delegate]
        ' CreateDelegate(Type, Object, String) looks up the method by name on Me and throws
        ' ArgumentException if no method matches the delegate's signature. For example,
        ' CreateHandler(GetType(RoutedEventHandler), "btnDone_Click") returns a delegate that
        ' calls Me.btnDone_Click.
        Return System.[Delegate].CreateDelegate(delegateType, Me, handler)
    End Function
End Class
End Namespace
