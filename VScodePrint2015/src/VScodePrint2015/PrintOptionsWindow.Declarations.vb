' Declares the state and native-API imports that the rest of the partial PrintOptionsWindow class
' works with: a preview control, a few private flags and a SortedList, and one WithEvents field
' for each WPF control in the options layout, grouped by the Expander section it belongs to.
' Because the control fields are WithEvents, a handler in this class that names one in a Handles
' clause is attached when the field is assigned and detached when the field is reassigned or set
' to Nothing. The user32 declarations and the two message constants let the class send Win32
' messages to a window and read or change its window data, outside what WPF exposes.
Option Explicit On

Imports System.Runtime.InteropServices
Imports System.Windows.Threading
Imports System.Windows
Imports System.Drawing.Printing
Imports MyCustomControls
Imports BelveNex.PrintPreview
Imports VScodePrint2015.Constants
Imports C1.C1Report


Namespace VScodePrint2015
<Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>
Partial Class PrintOptionsWindow


    ''' <summary>
    ''' A class-level Const with no modifier is Private, so this string is visible only inside
    ''' PrintOptionsWindow and its other partial declarations.
    ''' </summary>
    Const COMPONENT_NAME As String = "winOptions"

    ''' <summary>
    ''' Handles clauses in this class receive events only from the instance currently held here;
    ''' assigning a new control moves every such handler to it.
    ''' </summary>
    Friend WithEvents _printPreviewControl As S1PrintPreviewControl

    ''' <summary>
    ''' Class-level Dim fields are Private; reference fields such as this one start as Nothing and
    ''' the Boolean flags below start as False until code sets them.
    ''' </summary>
    Dim _currentExpander As System.Windows.Controls.Expander
    ''' <summary>
    ''' A non-generic SortedList keeps its entries ordered by key, throws ArgumentException when Add
    ''' is given a key already present, and rejects a Nothing key; the field itself is Nothing until
    ''' a list is created.
    ''' </summary>
    Dim _sortedItems As SortedList
    Dim _isBuildingPreview As Boolean
    Dim _settingsFileName As String
    Dim _isBusy As Boolean
    Dim _isBrowsing As Boolean

    ''' <summary>
    ''' WM_NCLBUTTONDOWN (&amp;HA1) is the Win32 message for a left mouse button press in a window's
    ''' non-client area; the value must match the Windows definition exactly, or SendMessage
    ''' delivers some other message.
    ''' </summary>
    Const WM_NCLBUTTONDOWN As Integer = &HA1
    ''' <summary>
    ''' HT_CAPTION (2) is the hit-test code for a title bar; sent as wParam with WM_NCLBUTTONDOWN,
    ''' it makes Windows treat the press as a grab on the caption, which starts a system window
    ''' move.
    ''' </summary>
    Const HT_CAPTION As Integer = &H2

    ''' <summary>
    ''' This field has the same type as the class that declares it, so WithEvents lets this window
    ''' handle events raised by another PrintOptionsWindow instance once one is assigned.
    ''' </summary>
    Friend WithEvents _winOptions2 As PrintOptionsWindow
    Friend WithEvents _windowTitle As AboutPanel
    ''' <summary>
    ''' Click handlers for these command buttons run only while the fields refer to the buttons
    ''' actually shown; a field left as Nothing means its Handles clauses never fire.
    ''' </summary>
    Friend WithEvents _saveAsButton As System.Windows.Controls.Button
    Friend WithEvents _restoreButton As System.Windows.Controls.Button
    Friend WithEvents _doneButton As System.Windows.Controls.Button
    Friend WithEvents _cancelButton As System.Windows.Controls.Button


    ''' <summary>
    ''' Friend gives any code in the same assembly access to these layout containers, not only this
    ''' class.
    ''' </summary>
    Friend WithEvents _expanderGrid2 As System.Windows.Controls.Grid
    Friend WithEvents _expanderTitleLabel As System.Windows.Controls.Label
    Friend WithEvents _expanderContainer As System.Windows.Controls.DockPanel
    Friend WithEvents _mainScrollViewer As System.Windows.Controls.ScrollViewer
    Friend WithEvents _expanderParentGrid As System.Windows.Controls.Grid

    ''' <summary>
    ''' Each block from here on holds one Expander followed by the controls placed inside that
    ''' section, so adding a setting means declaring its control in the matching block.
    ''' </summary>
    Friend WithEvents _alternativeLineColorExpander As System.Windows.Controls.Expander
    Friend WithEvents _useAlternativeLineColorsCheckBox As System.Windows.Controls.CheckBox
    Friend WithEvents _alternativeLineBackgroundLabel As System.Windows.Controls.Label
    Friend WithEvents _alternativeLineColorPicker As ucWpxColorPicker
    Friend WithEvents _transparencyLabel As System.Windows.Controls.Label
    Friend WithEvents _alternativeLineAlphaBox As ucWpfNumericUpDown
    Friend WithEvents _alternativeLineColorDefaultButton As System.Windows.Controls.Button

    Friend WithEvents _bitmapsExpander As System.Windows.Controls.Expander
    Friend WithEvents _outputBitmapsCheckBox As System.Windows.Controls.CheckBox
    Friend WithEvents _bitmapsFolderLabel As System.Windows.Controls.Label
    Friend WithEvents _browseBitmapsButton As System.Windows.Controls.Button
    Friend WithEvents _bitmapsFolderTextBox As System.Windows.Controls.TextBox
    Friend WithEvents _alignmentLabel As System.Windows.Controls.Label
    ''' <summary>
    ''' WPF radio buttons clear one another only when they share a parent panel or the same
    ''' GroupName, so these three alignment choices depend on their layout for exclusivity.
    ''' </summary>
    Friend WithEvents _bitmapsAlignLeftRadio As System.Windows.Controls.RadioButton
    Friend WithEvents _bitmapsAlignCenterRadio As System.Windows.Controls.RadioButton
    Friend WithEvents _bitmapsAlignRightRadio As System.Windows.Controls.RadioButton

    Friend WithEvents _connectingLinesExpander As System.Windows.Controls.Expander
    Friend WithEvents _drawConnectingLinesCheckBox As System.Windows.Controls.CheckBox
    Friend WithEvents _connectingLinesThicknessLabel As System.Windows.Controls.Label
    ''' <summary>
    ''' A ComboBox reports its choice through SelectedItem or SelectedIndex, which is -1 when
    ''' nothing is selected, so code reading this thickness must allow for no selection.
    ''' </summary>
    Friend WithEvents _connectingLinesThicknessCombo As System.Windows.Controls.ComboBox
    Friend WithEvents _connectingLinesColorLabel As System.Windows.Controls.Label
    Friend WithEvents _connectingLinesColorPicker As ucWpxColorPicker

    Friend WithEvents _coversheetExpander As System.Windows.Controls.Expander
    Friend WithEvents _outputCoversheetCheckBox As System.Windows.Controls.CheckBox
    Friend WithEvents _coversheetFilenameLabel As System.Windows.Controls.Label
    Friend WithEvents _browseCoversheetButton As System.Windows.Controls.Button
    Friend WithEvents _coversheetFilenameBox As System.Windows.Controls.TextBox

    Friend WithEvents _dividersExpander As System.Windows.Controls.Expander
    Friend WithEvents _dividerItemLabel As System.Windows.Controls.Label
    Friend WithEvents _dividerItemList As System.Windows.Controls.ListBox
    Friend WithEvents _dividerKindLabel As System.Windows.Controls.Label
    ''' <summary>
    ''' The three divider kinds are separate fields; reading the chosen kind means checking
    ''' IsChecked on each, and a WPF RadioButton's IsChecked is a nullable Boolean.
    ''' </summary>
    Friend WithEvents _dividerKindNoneRadio As System.Windows.Controls.RadioButton
    Friend WithEvents _dividerKindPageBreakRadio As System.Windows.Controls.RadioButton
    Friend WithEvents _dividerKindDrawLineRadio As System.Windows.Controls.RadioButton
    Friend WithEvents _dividerLinePanel As System.Windows.Controls.StackPanel
    Friend WithEvents _dividerLineThicknessLabel As System.Windows.Controls.Label
    Friend WithEvents _dividerLineThicknessCombo As System.Windows.Controls.ComboBox
    Friend WithEvents _dividerLineColorLabel As System.Windows.Controls.Label
    Friend WithEvents _dividerLineColorPicker As ucWpxColorPicker
    Friend WithEvents _keepProcedureCodesTogetherCheckBox As System.Windows.Controls.CheckBox

    Friend WithEvents _excludeFilesExpander As System.Windows.Controls.Expander
    Friend WithEvents _excludeFilesLabel As System.Windows.Controls.Label
    Friend WithEvents _excludeFilesTextBox As System.Windows.Controls.TextBox
    ''' <summary>
    ''' A TextBlock only displays text and has no TextChanged event, unlike the TextBox declared
    ''' above it.
    ''' </summary>
    Friend WithEvents _excludeFilesTextBlock As System.Windows.Controls.TextBlock

    Friend WithEvents _fontsAndColorsExpander As System.Windows.Controls.Expander
    Friend WithEvents _colorUsingLabel As System.Windows.Controls.Label
    Friend WithEvents _colorUsingCombo As System.Windows.Controls.ComboBox
    Friend WithEvents _displayItemsLabel As System.Windows.Controls.Label
    ''' <summary>
    ''' ListBox selection is read through SelectedItem or SelectedIndex; with no selection these are
    ''' Nothing and -1, so font and color controls bound to the chosen display item need a selection
    ''' first.
    ''' </summary>
    Friend WithEvents _displayItemsList As System.Windows.Controls.ListBox
    Friend WithEvents _fontNameLabel As System.Windows.Controls.Label
    Friend WithEvents _fontNamesCombo As System.Windows.Controls.ComboBox
    Friend WithEvents _fontSizeLabel As System.Windows.Controls.Label
    Friend WithEvents _fontSizesCombo As System.Windows.Controls.ComboBox
    Friend WithEvents _fontBoldCheckBox As System.Windows.Controls.CheckBox
    Friend WithEvents _outputInColorCheckBox As System.Windows.Controls.CheckBox
    Friend WithEvents _outputInColorPanel As System.Windows.Controls.StackPanel
    Friend WithEvents _fontForegroundLabel As System.Windows.Controls.Label
    Friend WithEvents _fontForegroundPicker As ucWpxColorPicker
    Friend WithEvents _fontBackgroundLabel As System.Windows.Controls.Label
    Friend WithEvents _fontBackgroundPicker As ucWpxColorPicker

    Friend WithEvents _generalExpander As System.Windows.Controls.Expander
    Friend WithEvents _outputDesignerCodeCheckBox As System.Windows.Controls.CheckBox
    Friend WithEvents _outputCommentsCheckBox As System.Windows.Controls.CheckBox
    Friend WithEvents _outputCollapsedOutlinesCheckBox As System.Windows.Controls.CheckBox


    Friend WithEvents _indexExpander As System.Windows.Controls.Expander
    Friend WithEvents _outputIndexCheckBox As System.Windows.Controls.CheckBox
    ''' <summary>
    ''' Four radio buttons for where the index is placed; as with the other radio groups,
    ''' exclusivity comes from sharing a parent or GroupName.
    ''' </summary>
    Friend WithEvents _indexEndOfProjectItemRadio As System.Windows.Controls.RadioButton
    Friend WithEvents _indexEndOfProjectRadio As System.Windows.Controls.RadioButton
    Friend WithEvents _indexEndOfSolutionRadio As System.Windows.Controls.RadioButton
    Friend WithEvents _indexEndOfOutputRadio As System.Windows.Controls.RadioButton


    Friend WithEvents _lineNumbersExpander As System.Windows.Controls.Expander
    Friend WithEvents _outputLineNumbersCheckBox As System.Windows.Controls.CheckBox
    Friend WithEvents _outputLineNumbersPanel As System.Windows.Controls.StackPanel
    Friend WithEvents _lineNumberIntervalBox As ucWpfNumericUpDown
    Friend WithEvents _lineNumberIntervalLabel As System.Windows.Controls.Label
    Friend WithEvents _resetLineNumberGroup As System.Windows.Controls.GroupBox
    ''' <summary>
    ''' The three reset choices sit in one GroupBox field, _resetLineNumberGroup, declared just
    ''' above.
    ''' </summary>
    Friend WithEvents _resetLineNumbersNeverRadio As System.Windows.Controls.RadioButton
    Friend WithEvents _resetLineNumbersProcedureRadio As System.Windows.Controls.RadioButton
    Friend WithEvents _resetLineNumbersProjectItemRadio As System.Windows.Controls.RadioButton

    Friend WithEvents _pageHeaderFooterExpander As System.Windows.Controls.Expander
    Friend WithEvents _headerGroup As System.Windows.Controls.GroupBox
    Friend WithEvents _headerLeftLabel As System.Windows.Controls.Label
    ''' <summary>
    ''' Six combo boxes, three for the header and three for the footer, each for one position on the
    ''' page: left, center or right.
    ''' </summary>
    Friend WithEvents _headerLeftCombo As System.Windows.Controls.ComboBox
    Friend WithEvents _headerCenterLabel As System.Windows.Controls.Label
    Friend WithEvents _headerCenterCombo As System.Windows.Controls.ComboBox
    Friend WithEvents _headerRightLabel As System.Windows.Controls.Label
    Friend WithEvents _headerRightCombo As System.Windows.Controls.ComboBox

    Friend WithEvents _footerGroup As System.Windows.Controls.GroupBox
    Friend WithEvents _footerLeftLabel As System.Windows.Controls.Label
    Friend WithEvents _footerLeftCombo As System.Windows.Controls.ComboBox
    Friend WithEvents _footerCenterLabel As System.Windows.Controls.Label
    Friend WithEvents _footerCenterCombo As System.Windows.Controls.ComboBox
    Friend WithEvents _footerRightLabel As System.Windows.Controls.Label
    Friend WithEvents _footerRightCombo As System.Windows.Controls.ComboBox

    Friend WithEvents _pageLayoutExpander As System.Windows.Controls.Expander
    Friend WithEvents _paperSizeLabel As System.Windows.Controls.Label
    Friend WithEvents _paperSizesCombo As System.Windows.Controls.ComboBox
    Friend WithEvents _orientationLabel As System.Windows.Controls.Label
    Friend WithEvents _portraitRadio As System.Windows.Controls.RadioButton
    Friend WithEvents _landscapeRadio As System.Windows.Controls.RadioButton
    Friend WithEvents _marginsLabel As System.Windows.Controls.Label
    ''' <summary>
    ''' Four margin fields, one per page edge, with _marginUnitsCombo declared after them.
    ''' </summary>
    Friend WithEvents _marginLeftBox As ucWpfNumericUpDown
    Friend WithEvents _marginRightBox As ucWpfNumericUpDown
    Friend WithEvents _marginTopBox As ucWpfNumericUpDown
    Friend WithEvents _marginBottomBox As ucWpfNumericUpDown
    Friend WithEvents _unitsLabel As System.Windows.Controls.Label
    Friend WithEvents _marginUnitsCombo As System.Windows.Controls.ComboBox

    Friend WithEvents _tocExpander As System.Windows.Controls.Expander
    Friend WithEvents _outputTocCheckBox As System.Windows.Controls.CheckBox
    Friend WithEvents _tocIncludeMethodsCheckBox As System.Windows.Controls.CheckBox
    Friend WithEvents _tocIncludePropertiesCheckBox As System.Windows.Controls.CheckBox
    Friend WithEvents _tocSortMethodsCheckBox As System.Windows.Controls.CheckBox

    Friend WithEvents _watermarkExpander As System.Windows.Controls.Expander
    Friend WithEvents _outputWatermarkCheckBox As System.Windows.Controls.CheckBox
    Friend WithEvents _watermarkFilenameLabel As System.Windows.Controls.Label
    Friend WithEvents _browseWatermarkButton As System.Windows.Controls.Button
    Friend WithEvents _watermarkFilenameBox As System.Windows.Controls.TextBox

    Friend WithEvents _outputDeviceLabel As System.Windows.Controls.Label
    Friend WithEvents _outputDevicesCombo As System.Windows.Controls.ComboBox
    Friend WithEvents _printPreviewGrid As System.Windows.Controls.Grid
    Friend WithEvents _previewLanguageLabel As System.Windows.Controls.Label
    Friend WithEvents _previewLanguageCombo As System.Windows.Controls.ComboBox


    ''' <summary>
    ''' A Boolean field that starts as False until code sets it.
    ''' </summary>
    Dim _contentLoaded As Boolean

    ''' <summary>
    ''' SendMessage is synchronous: it returns only after the target window procedure has handled
    ''' the message, and what the returned Int32 means depends on the message sent. Declared Public,
    ''' so code outside the class can call it.
    ''' </summary>
    Public Declare Function SendMessage Lib "user32.dll" (ByVal Hwnd As IntPtr, ByVal wMsg As Int32, _
          ByVal wParam As Int32, ByVal lParam As Int32) As Int32

    ''' <summary>
    ''' GetWindowLong reads the 32-bit window value chosen by nIndex, such as the window's style
    ''' bits, and returns 0 when the call fails.
    ''' </summary>
    Private Declare Function GetWindowLong Lib "user32.dll" (ByVal Hwnd As System.IntPtr, _
            ByVal nIndex As Integer) As Integer

    ''' <summary>
    ''' SetWindowLong replaces the value chosen by nIndex and returns the previous one, so a caller
    ''' can keep that result to restore the old value later.
    ''' </summary>
    Private Declare Function SetWindowLong Lib "user32.dll" (ByVal Hwnd As System.IntPtr, _
            ByVal nIndex As Integer, ByVal dwNewLong As Integer) As Integer

    ''' <summary>
    ''' ReleaseCapture frees mouse capture held by a window of the calling thread and returns False
    ''' on failure; freeing capture before sending WM_NCLBUTTONDOWN lets the system take the mouse
    ''' over for a caption drag.
    ''' </summary>
    Public Declare Function ReleaseCapture Lib "user32.dll" () As Boolean

End Class
End Namespace
