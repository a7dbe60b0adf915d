' Connects the controls of an options window to the stored print settings, one category at a time.
' Each Bind routine translates captions through ControlBinder, copies values from PrintSettings
' into the controls, sets which controls are enabled, attaches change handlers and focuses a
' control. Handlers run the other way: they write the control's new value back to PrintSettings
' and, for options that change the preview, call QueueRefresh. PrintSettings and the
' SuppressOptionEvents flag are the state every handler shares. Each Bind routine should run only
' once per window, because a second call attaches every handler again.
Imports ResourceLoader = Support.ResourceLoader

Imports System.Drawing
Imports System.Drawing.Drawing2D
Imports System.Windows
Imports System.Windows.Media.Animation
Imports System.ComponentModel
Imports BelveNex.Outlines
Imports MyCustomControls
Imports Support.AddInModule

Namespace VScodePrint2015
Partial Friend Class PrintOptionsWindow

    Dim _alternativeLineColorsLoaded As Boolean = False
    Dim _bitmapsLoaded As Boolean = False
    Dim _connectingLinesLoaded As Boolean = False
    Dim _suppressEvents As Boolean = False
    Dim _coversheetLoaded As Boolean = False
    Dim _dividersLoaded As Boolean = False
    Dim _excludeFilesLoaded As Boolean = False
    Dim _fontsAndColorsLoaded As Boolean = False
    Dim _generalLoaded As Boolean = False
    Dim _indexLoaded As Boolean = False
    Dim _lineNumbersLoaded As Boolean = False
    Dim _pageHeaderFooterLoaded As Boolean = False
    Dim _pageLayoutLoaded As Boolean = False
    Dim _tocLoaded As Boolean = False
    Dim _watermarkLoaded As Boolean = False
    Dim _currentCategory As frmOptionsCategory = Nothing
    Dim _isExpandingSection As Boolean = False
    ''' <summary>
    ''' Collection here resolves to the Visual Basic Collection type, which is one-based and can
    ''' hold items under string keys.
    ''' </summary>
    Dim _previewLines As New Collection
    Dim _fontItemKeys As New Collection
    Dim _isAligning As Boolean = False

    ''' <summary>
    ''' InitializeComponent has to run first, because it creates the named controls that
    ''' BindControls and the title assignments below read and write. The caption is looked up
    ''' through ResourceLoader by id rather than being a literal.
    ''' </summary>
    Public Sub New()
        InitializeComponent()
        BindControls()
        ucWindowTitle.Version = VersionText
        MyBase.Caption = ResourceLoader.GetString(58904)
        MyBase.AllowResize = True
    End Sub

    ''' <summary>
    ''' One handler serves both Checked and Unchecked, so it reads IsChecked instead of telling the
    ''' two events apart. This option is stored without a QueueRefresh call, so the preview is not
    ''' rebuilt when it changes.
    ''' </summary>
    Private Sub chkOutputCollapsedOutlines_Changed(sender As Object, e As RoutedEventArgs)
        Const NameOfThisSub As String = "chkOutputCollapsedOutlines_Changed"
        ' SuppressOptionEvents acts as the re-entrancy guard for this window. Every handler returns at once
        ' while it is True, and handlers that change other controls raise it first so the events
        ' those controls fire are ignored.
        If Not SuppressOptionEvents Then
            Try
                ' IsChecked is a nullable Boolean that is narrowed to Boolean on assignment, which
                ' assumes a two-state check box.
                PrintSettings.SourceOptions.OutputCollapsedOutlines = chkOutputCollapsedOutlines.IsChecked
            Catch ex As Exception
                HandleError(ex, NameOfThisSub)
            End Try
        End If
    End Sub

    Private Sub chkOutputComments_Changed(sender As Object, e As RoutedEventArgs)
        Const NameOfThisSub As String = "chkOutputComments_Changed"
        If Not SuppressOptionEvents Then
            Try
                ' The flag is raised around the write and QueueRefresh so that any control events
                ' fired while the refresh is queued are ignored.
                SuppressOptionEvents = True
                PrintSettings.SourceOptions.OutputComments = chkOutputComments.IsChecked
                QueueRefresh() : SuppressOptionEvents = False
            Catch ex As Exception
                HandleError(ex, NameOfThisSub)
            End Try
        End If
    End Sub


    Private Sub chkOutputDesignerGeneratedSourceCode_Changed(sender As Object, e As RoutedEventArgs)
        Const NameOfThisSub As String = "chkOutputDesignerGeneratedSourceCode_Changed"
        If Not SuppressOptionEvents Then
            ' Like the collapsed-outlines option, this value is stored with no QueueRefresh call.
            Try : PrintSettings.SourceOptions.OutputDesignerCode = chkOutputDesignerGeneratedSourceCode.IsChecked
            Catch ex As Exception
                HandleError(ex, NameOfThisSub)
            End Try
        End If
    End Sub
    ''' <summary>
    ''' Order matters here. Captions and values are loaded before AddHandler, so setting IsChecked
    ''' raises Checked events that no handler receives yet, and nothing is written back to
    ''' PrintSettings.
    ''' </summary>
    Private Sub BindOutputOptions()
        ControlBinder.Translate(Me, chkOutputDesignerGeneratedSourceCode, chkOutputComments, chkOutputCollapsedOutlines)
        chkOutputComments.IsChecked = PrintSettings.SourceOptions.OutputComments
        chkOutputCollapsedOutlines.IsChecked = PrintSettings.SourceOptions.OutputCollapsedOutlines
        chkOutputDesignerGeneratedSourceCode.IsChecked = PrintSettings.SourceOptions.OutputDesignerCode
        ' Each check box gets the same handler for Checked and Unchecked, which covers both
        ' directions of a toggle.
        AddHandler chkOutputComments.Checked, New RoutedEventHandler(AddressOf chkOutputComments_Changed)
        AddHandler chkOutputComments.Unchecked, New RoutedEventHandler(AddressOf chkOutputComments_Changed)
        AddHandler chkOutputDesignerGeneratedSourceCode.Checked, New RoutedEventHandler(AddressOf chkOutputDesignerGeneratedSourceCode_Changed)
        AddHandler chkOutputDesignerGeneratedSourceCode.Unchecked, New RoutedEventHandler(AddressOf chkOutputDesignerGeneratedSourceCode_Changed)
        AddHandler chkOutputCollapsedOutlines.Checked, New RoutedEventHandler(AddressOf chkOutputCollapsedOutlines_Changed)
        AddHandler chkOutputCollapsedOutlines.Unchecked, New RoutedEventHandler(AddressOf chkOutputCollapsedOutlines_Changed)
        chkOutputDesignerGeneratedSourceCode.Focus()
    End Sub

    Private Sub chkOutputLineNumbers_Changed(sender As Object, e As RoutedEventArgs)
        Const NameOfThisSub As String = "chkOutputLineNumbers_Changed"
        If Not SuppressOptionEvents Then
            Try
                ' The value is stored first and then read back from PrintSettings to decide the
                ' panel's visibility, so panel and setting agree after this handler runs.
                PrintSettings.LineNumberOptions.OutputLineNumbers = chkOutputLineNumbers.IsChecked
                If PrintSettings.LineNumberOptions.OutputLineNumbers Then
                    pnlOutputLineNumbers.Visibility = Visibility.Visible
                Else
                    ' Collapsed, not Hidden, is used so the panel gives up its layout space while
                    ' line numbers are off.
                    pnlOutputLineNumbers.Visibility = Visibility.Collapsed
                End If
                QueueRefresh()
            Catch ex As Exception
                HandleError(ex, NameOfThisSub)
            End Try
        End If
    End Sub

    ''' <summary>
    ''' Attached to both Checked and Unchecked without testing IsChecked, so it also writes Never
    ''' when this button is deselected. Switching from Never to StartOfProcedure therefore stores
    ''' Never and then StartOfProcedure, queuing two refreshes. The stored scope ends correct only
    ''' because the newly checked button's event follows the old button's Unchecked event.
    ''' </summary>
    Private Sub rbtnLineNumbersResetNever_Changed(sender As Object, e As RoutedEventArgs)
        Const NameOfThisSub As String = "rbtnLineNumbersResetNever_Changed"
        If Not SuppressOptionEvents Then
            Try : PrintSettings.LineNumberOptions.ResetScope = LineNumberResetScope.Never : QueueRefresh()
            Catch ex As Exception
                HandleError(ex, NameOfThisSub)
            End Try
        End If
    End Sub

    ''' <summary>
    ''' Same pattern as the Never handler: it writes StartOfProcedure on either event, so the final
    ''' value depends on the new button's Checked event arriving last.
    ''' </summary>
    Private Sub rbtnLineNumbersResetStartOfProcedure_Changed(sender As Object, e As RoutedEventArgs)
        Const NameOfThisSub As String = "rbtnLineNumbersResetStartOfProcedure_Changed"
        If Not SuppressOptionEvents Then
            Try : PrintSettings.LineNumberOptions.ResetScope = LineNumberResetScope.StartOfProcedure : QueueRefresh()
            Catch ex As Exception
                HandleError(ex, NameOfThisSub)
            End Try
        End If
    End Sub
    ''' <summary>
    ''' Completes the three reset-scope handlers; together they leave ResetScope matching whichever
    ''' button fired last.
    ''' </summary>
    Private Sub rbtnLineNumbersResetStartOfProjectItem_Changed(sender As Object, e As RoutedEventArgs)
        Const NameOfThisSub As String = "rbtnLineNumbersResetStartOfProjectItem_Changed"
        If Not SuppressOptionEvents Then
            Try : PrintSettings.LineNumberOptions.ResetScope = LineNumberResetScope.StartOfProjectItem : QueueRefresh()
            Catch ex As Exception
                HandleError(ex, NameOfThisSub)
            End Try
        End If
    End Sub

    ''' <summary>
    ''' Receives the spinner's new value directly. Within the 1 to 100 whole-number range set in
    ''' BindLineNumberOptions, an interval of 5 is stored as 5, and the refresh is queued with
    ''' events suppressed.
    ''' </summary>
    Private Sub LineNumberIntervalChanged(newValue As Decimal)
        If SuppressOptionEvents = False Then
            SuppressOptionEvents = True
            PrintSettings.LineNumberOptions.Interval = newValue
            QueueRefresh()
            SuppressOptionEvents = False
        End If
    End Sub

    Private Sub BindLineNumberOptions()
        ControlBinder.Translate(Me, chkOutputLineNumbers, lblLineNumberInterval, grpResetLineNumber, rbtnLineNumbersResetNever, rbtnLineNumbersResetStartOfProcedure, rbtnLineNumbersResetStartOfProjectItem)
        chkOutputLineNumbers.IsChecked = PrintSettings.LineNumberOptions.OutputLineNumbers
        ' Maps the stored scope onto the radio group. Any value other than the three named ones
        ' falls through to StartOfProjectItem, the same button as the explicit StartOfProjectItem
        ' case.
        If PrintSettings.LineNumberOptions.ResetScope = LineNumberResetScope.StartOfProcedure Then
            rbtnLineNumbersResetStartOfProcedure.IsChecked = True
        ElseIf PrintSettings.LineNumberOptions.ResetScope = LineNumberResetScope.StartOfProjectItem Then
            rbtnLineNumbersResetStartOfProjectItem.IsChecked = True
        ElseIf PrintSettings.LineNumberOptions.ResetScope = LineNumberResetScope.Never Then
            rbtnLineNumbersResetNever.IsChecked = True
        Else
            rbtnLineNumbersResetStartOfProjectItem.IsChecked = True
        End If
        ' The spinner's range is configured before its Value is assigned, so the stored interval
        ' is set against the 1 to 100 whole-number range rather than whatever range the control
        ' starts with.
        With txtLineNumberInterval
            .DecimalPlaces = 0
            .Minimum = 1
            .Maximum = 100
            .Increment = 1
        End With
        txtLineNumberInterval.Value = PrintSettings.LineNumberOptions.Interval
        AddHandler chkOutputLineNumbers.Checked, New RoutedEventHandler(AddressOf chkOutputLineNumbers_Changed)
        AddHandler chkOutputLineNumbers.Unchecked, New RoutedEventHandler(AddressOf chkOutputLineNumbers_Changed)
        AddHandler rbtnLineNumbersResetNever.Checked, New RoutedEventHandler(AddressOf rbtnLineNumbersResetNever_Changed)
        AddHandler rbtnLineNumbersResetNever.Unchecked, New RoutedEventHandler(AddressOf rbtnLineNumbersResetNever_Changed)
        AddHandler rbtnLineNumbersResetStartOfProcedure.Checked, New RoutedEventHandler(AddressOf rbtnLineNumbersResetStartOfProcedure_Changed)
        AddHandler rbtnLineNumbersResetStartOfProcedure.Unchecked, New RoutedEventHandler(AddressOf rbtnLineNumbersResetStartOfProcedure_Changed)
        AddHandler rbtnLineNumbersResetStartOfProjectItem.Checked, New RoutedEventHandler(AddressOf rbtnLineNumbersResetStartOfProjectItem_Changed)
        AddHandler rbtnLineNumbersResetStartOfProjectItem.Unchecked, New RoutedEventHandler(AddressOf rbtnLineNumbersResetStartOfProjectItem_Changed)
        ' The spinner's ValueChanged delegate passes the new Decimal itself, so
        ' LineNumberIntervalChanged takes that value rather than sender and event arguments.
        AddHandler txtLineNumberInterval.ValueChanged, New ucWpfNumericUpDown.ValueChangedEventHandler(AddressOf LineNumberIntervalChanged)
        chkOutputLineNumbers.Focus()
    End Sub

    ''' <summary>
    ''' The file-name label, text box and browse button are enabled only while the coversheet option
    ''' is on, which mirrors what chkOutputCoversheet_Changed does on each toggle.
    ''' </summary>
    Private Sub BindCoversheetOptions()
        ControlBinder.Translate(Me, ChkOutputCoversheet, lblCoversheetFilename)
        txtCoversheetFilename.Text = PrintSettings.CoversheetOptions.FileName
        ChkOutputCoversheet.IsChecked = PrintSettings.CoversheetOptions.OutputCoversheet
        lblCoversheetFilename.IsEnabled = PrintSettings.CoversheetOptions.OutputCoversheet
        txtCoversheetFilename.IsEnabled = PrintSettings.CoversheetOptions.OutputCoversheet
        btnBrowseCoversheetFilename.IsEnabled = PrintSettings.CoversheetOptions.OutputCoversheet
        AddHandler ChkOutputCoversheet.Checked, New RoutedEventHandler(AddressOf chkOutputCoversheet_Changed)
        AddHandler ChkOutputCoversheet.Unchecked, New RoutedEventHandler(AddressOf chkOutputCoversheet_Changed)
        AddHandler btnBrowseCoversheetFilename.Click, New RoutedEventHandler(AddressOf btnBrowseCoversheet_Click)
        ChkOutputCoversheet.Focus()
    End Sub
    Private Sub chkOutputCoversheet_Changed(sender As Object, e As RoutedEventArgs)
        Const NameOfThisSub As String = "chkOutputCoversheet_Changed"
        If Not SuppressOptionEvents Then
            Try
                PrintSettings.CoversheetOptions.OutputCoversheet = ChkOutputCoversheet.IsChecked
                ' Reloads the text box from the stored file name so the box shows what
                ' PrintSettings holds after each toggle. No QueueRefresh is called for this
                ' option.
                txtCoversheetFilename.Text = PrintSettings.CoversheetOptions.FileName
                lblCoversheetFilename.IsEnabled = PrintSettings.CoversheetOptions.OutputCoversheet
                txtCoversheetFilename.IsEnabled = PrintSettings.CoversheetOptions.OutputCoversheet
                btnBrowseCoversheetFilename.IsEnabled = PrintSettings.CoversheetOptions.OutputCoversheet
            Catch ex As Exception
                HandleError(ex, NameOfThisSub)
            End Try
        End If
    End Sub

    ''' <summary>
    ''' Not guarded by SuppressOptionEvents, so a click always opens the dialog. Only an OK result
    ''' changes anything; on Cancel both the setting and the text box keep their values.
    ''' </summary>
    Private Sub btnBrowseCoversheet_Click(sender As Object, e As RoutedEventArgs)
        Const NameOfThisSub As String = "btnBrowseCoversheet_Click()"
        Dim NameOfThisScreen As String = ResourceLoader.GetString(47966)
        Try
            Logger.Log(ResourceLoader.GetString(24970), NameOfThisScreen, "")
            Dim objOpenFileDialog As New Forms.OpenFileDialog
            With objOpenFileDialog
                .ReadOnlyChecked = True
                .Filter = ControlBinder.Translate(CommandId.Alphanumerical, ResourceLoader.GetString(48017))
                .Title = ControlBinder.Translate(CommandId.Alphanumerical, ResourceLoader.GetString(48060))
                ' FilterIndex is one-based, so 2 preselects the second description and pattern
                ' pair in the translated filter string.
                .FilterIndex = 2
                ' RestoreDirectory puts the process's current directory back after the dialog
                ' closes, so browsing here does not change where relative paths resolve.
                .RestoreDirectory = True
                .FileName = ""
                If .ShowDialog() = Forms.DialogResult.OK Then
                    PrintSettings.CoversheetOptions.FileName = .FileName
                    txtCoversheetFilename.Text = .FileName
                End If
            End With
        Catch ex As Exception
            HandleError(ex, NameOfThisSub)
        End Try
    End Sub


    ''' <summary>
    ''' Raises the flag before touching the controls, so the ColorChanged and ValueChanged handlers
    ''' attached in BindAlternativeLineColors ignore any events these assignments raise. The
    ''' settings are then written straight from the controls. The result is BackColor
    ''' LightSlateGray, AlphaBlend 30 and one QueueRefresh instead of one per control.
    ''' </summary>
    Private Sub btnAlternativeLineColorDefault_Click(sender As Object, e As RoutedEventArgs)
        Const NameOfThisSub As String = "btnAlternativeLineColorDefault_Click"
        If Not SuppressOptionEvents Then
            Try
                SuppressOptionEvents = True
                clrAlternativeLineColor.Color = Drawing.Color.LightSlateGray
                txtAlternativeLineColorAlphaBlend.Value = 30
                PrintSettings.AlternativeLineOptions.BackColor = clrAlternativeLineColor.Color
                PrintSettings.AlternativeLineOptions.AlphaBlend = txtAlternativeLineColorAlphaBlend.Value
                QueueRefresh()
                SuppressOptionEvents = False
            Catch ex As Exception
                HandleError(ex, NameOfThisSub)
            End Try
        End If
    End Sub

    Private Sub chkUseAlternativeLineColors_Changed(sender As Object, e As RoutedEventArgs)
        Const NameOfThisSub As String = "chkUseAlternativeLineColors_Changed"
        If Not SuppressOptionEvents Then
            Try
                ' The setting is written before the flag is raised; the flag then covers the
                ' enablement changes and QueueRefresh.
                PrintSettings.AlternativeLineOptions.UseAlternativeColors = chkUseAlternativeLineColors.IsChecked
                SuppressOptionEvents = True
                ' The colour picker, alpha spinner, default button and labels are enabled only
                ' while alternative colours are in use.
                clrAlternativeLineColor.IsEnabled = PrintSettings.AlternativeLineOptions.UseAlternativeColors
                txtAlternativeLineColorAlphaBlend.IsEnabled = PrintSettings.AlternativeLineOptions.UseAlternativeColors
                btnAlternativeLineColorDefault.IsEnabled = PrintSettings.AlternativeLineOptions.UseAlternativeColors
                lblAlternativeLineBackgroundColor.IsEnabled = PrintSettings.AlternativeLineOptions.UseAlternativeColors
                lblAlternativeLineBackgroundColor.IsEnabled = PrintSettings.AlternativeLineOptions.UseAlternativeColors
                lblAlternativeLineBackgroundColor.IsEnabled = PrintSettings.AlternativeLineOptions.UseAlternativeColors
                lblTransparency.IsEnabled = PrintSettings.AlternativeLineOptions.UseAlternativeColors
                QueueRefresh() : SuppressOptionEvents = False
            Catch ex As Exception
                HandleError(ex, NameOfThisSub)
            End Try
        End If
    End Sub
    ''' <summary>
    ''' Stores the colour passed by the picker's ColorChanged event, then queues a refresh with
    ''' events suppressed.
    ''' </summary>
    Private Sub AlternativeLineColorChanged(newColor As Drawing.Color)
        Const NameOfThisSub As String = "clrAlternativeLineColor_ColorChanged"
        If SuppressOptionEvents = False Then
            Try
                PrintSettings.AlternativeLineOptions.BackColor = newColor
                SuppressOptionEvents = True : QueueRefresh() : SuppressOptionEvents = False
            Catch ex As Exception
                HandleError(ex, NameOfThisSub)
            End Try
        End If
    End Sub
    Private Sub AlternativeLineAlphaChanged(newValue As Decimal)
        Const NameOfThisSub As String = "txtAlternativeLineColorAlphaBlend_DecimalChanged"
        If SuppressOptionEvents = False Then
            Try
                ' Reads the control rather than newValue. A value equal to the stored one is dropped, so
                ' the spinner settling on its current value queues no refresh.
                Dim decNew As Decimal = txtAlternativeLineColorAlphaBlend.Value
                If Not decNew = PrintSettings.AlternativeLineOptions.AlphaBlend Then
                    PrintSettings.AlternativeLineOptions.AlphaBlend = decNew : SuppressOptionEvents = True : QueueRefresh() : SuppressOptionEvents = False
                End If
            Catch ex As Exception
                HandleError(ex, NameOfThisSub)
            End Try
        End If
    End Sub

    ''' <summary>
    ''' The whole bind runs in one Try. An exception partway through leaves the remaining controls
    ''' unloaded and their handlers unattached, and the error goes to HandleError rather than on to
    ''' the caller.
    ''' </summary>
    Private Sub BindAlternativeLineColors()
        Const NameOfThisSub As String = "bindAlternativeRowColors"
        Try
            ControlBinder.Translate(Me, btnAlternativeLineColorDefault, chkUseAlternativeLineColors, lblAlternativeLineBackgroundColor, lblTransparency, txtAlternativeLineColorAlphaBlend)
            clrAlternativeLineColor.Color = PrintSettings.AlternativeLineOptions.BackColor
            ' The picker and spinner are filled before their handlers are attached below, so
            ' loading them neither writes back to PrintSettings nor queues a refresh.
            txtAlternativeLineColorAlphaBlend.Value = PrintSettings.AlternativeLineOptions.AlphaBlend
            chkUseAlternativeLineColors.IsChecked = PrintSettings.AlternativeLineOptions.UseAlternativeColors
            clrAlternativeLineColor.IsEnabled = PrintSettings.AlternativeLineOptions.UseAlternativeColors
            txtAlternativeLineColorAlphaBlend.IsEnabled = PrintSettings.AlternativeLineOptions.UseAlternativeColors
            btnAlternativeLineColorDefault.IsEnabled = PrintSettings.AlternativeLineOptions.UseAlternativeColors
            lblAlternativeLineBackgroundColor.IsEnabled = PrintSettings.AlternativeLineOptions.UseAlternativeColors
            lblAlternativeLineBackgroundColor.IsEnabled = PrintSettings.AlternativeLineOptions.UseAlternativeColors
            lblTransparency.IsEnabled = PrintSettings.AlternativeLineOptions.UseAlternativeColors
            AddHandler clrAlternativeLineColor.ColorChanged, New ucWpxColorPicker.ColorChangedEventHandler(AddressOf AlternativeLineColorChanged)
            AddHandler txtAlternativeLineColorAlphaBlend.ValueChanged, New ucWpfNumericUpDown.ValueChangedEventHandler(AddressOf AlternativeLineAlphaChanged)
            AddHandler btnAlternativeLineColorDefault.Click, New RoutedEventHandler(AddressOf btnAlternativeLineColorDefault_Click)
            AddHandler chkUseAlternativeLineColors.Checked, New RoutedEventHandler(AddressOf chkUseAlternativeLineColors_Changed)
            AddHandler chkUseAlternativeLineColors.Unchecked, New RoutedEventHandler(AddressOf chkUseAlternativeLineColors_Changed)
            chkUseAlternativeLineColors.Focus()
        Catch ex As Exception
            HandleError(ex, NameOfThisSub)
        End Try
    End Sub

    ''' <summary>
    ''' Not wrapped in Try and not guarded by SuppressOptionEvents. The test against
    ''' DialogResult.None lets Cancel through as well, but SelectedPath then still holds the folder
    ''' it was seeded with. A cancelled dialog therefore writes the stored folder back unchanged;
    ''' with an empty stored folder, the empty path is skipped below.
    ''' </summary>
    Private Sub btnBrowseBitmaps_Click(sender As Object, e As RoutedEventArgs)
        Dim strFolderName As String = ""
        Dim objFolderBrowse As New Forms.FolderBrowserDialog
        With objFolderBrowse
            .Description = ControlBinder.Translate(CommandId.Alphanumerical, ResourceLoader.GetString(48113))
            .ShowNewFolderButton = False
            .SelectedPath = PrintSettings.BitmapOptions.FolderName
            If .ShowDialog() <> Forms.DialogResult.None Then
                strFolderName = .SelectedPath
            End If
        End With
        ' An empty path never overwrites the stored folder, so this button can replace the folder
        ' but cannot clear it.
        If strFolderName <> "" Then
            txtBitmapsFolderName.Text = strFolderName
            PrintSettings.BitmapOptions.FolderName = strFolderName
        End If
    End Sub

    ''' <summary>
    ''' Enables the folder box, browse button, label and all three alignment buttons together.
    ''' Unlike most handlers here, it stores the value without a QueueRefresh call.
    ''' </summary>
    Private Sub chkOutputBitmaps_Changed(sender As Object, e As RoutedEventArgs)
        Const NameOfThisSub As String = "chkOutputBitmaps_Changed"
        If Not SuppressOptionEvents Then
            Try
                PrintSettings.BitmapOptions.OutputBitmaps = chkOutputBitmaps.IsChecked
                btnBrowseBitmaps.IsEnabled = PrintSettings.BitmapOptions.OutputBitmaps
                lblBitmapsFoldername.IsEnabled = PrintSettings.BitmapOptions.OutputBitmaps
                rbtnBitmapsAlignmentCenter.IsEnabled = PrintSettings.BitmapOptions.OutputBitmaps
                rbtnBitmapsAlignmentLeft.IsEnabled = PrintSettings.BitmapOptions.OutputBitmaps
                rbtnBitmapsAlignmentRight.IsEnabled = PrintSettings.BitmapOptions.OutputBitmaps
                txtBitmapsFolderName.IsEnabled = PrintSettings.BitmapOptions.OutputBitmaps
            Catch ex As Exception
                HandleError(ex, NameOfThisSub)
            End Try
        End If
    End Sub

    ''' <summary>
    ''' Unlike the line-number reset handlers, this one acts only when its own button is checked.
    ''' The Unchecked event on the previously selected button writes nothing, so the order of the
    ''' two events does not matter.
    ''' </summary>
    Private Sub rbtnBitmapAlignmentCenter_Changed(sender As Object, e As RoutedEventArgs)
        Const NameOfThisSub As String = "rbtnBitmapAlignmentCenter_Changed"
        If Not SuppressOptionEvents Then
            Try
                If rbtnBitmapsAlignmentCenter.IsChecked Then PrintSettings.BitmapOptions.Alignment = HeaderStyle.Center
            Catch ex As Exception
                HandleError(ex, NameOfThisSub)
            End Try
        End If
    End Sub
    ''' <summary>
    ''' Same IsChecked guard as the centre handler; it stores HeaderStyle.Left only when its button
    ''' becomes checked.
    ''' </summary>
    Private Sub rbtnBitmapAlignmentLeft_Changed(sender As Object, e As RoutedEventArgs)
        Const NameOfThisSub As String = "rbtnBitmapAlignmentLeft_Changed"
        If Not SuppressOptionEvents Then
            Try
                If rbtnBitmapsAlignmentLeft.IsChecked Then PrintSettings.BitmapOptions.Alignment = HeaderStyle.Left
            Catch ex As Exception
                HandleError(ex, NameOfThisSub)
            End Try
        End If
    End Sub
    ''' <summary>
    ''' Same IsChecked guard; it stores HeaderStyle.Right only when its button becomes checked.
    ''' </summary>
    Private Sub rbtnBitmapAlignmentRight_Changed(sender As Object, e As RoutedEventArgs)
        Const NameOfThisSub As String = "rbtnBitmapAlignmentight_Changed"
        If Not SuppressOptionEvents Then
            Try
                If rbtnBitmapsAlignmentRight.IsChecked Then PrintSettings.BitmapOptions.Alignment = HeaderStyle.Right
            Catch ex As Exception
                HandleError(ex, NameOfThisSub)
            End Try
        End If
    End Sub

    Private Sub BindBitmapOptions()
        ControlBinder.Translate(Me, chkOutputBitmaps, txtBitmapsFolderName, rbtnBitmapsAlignmentLeft, rbtnBitmapsAlignmentCenter, rbtnBitmapsAlignmentRight)
        txtBitmapsFolderName.Text = PrintSettings.BitmapOptions.FolderName
        chkOutputBitmaps.IsChecked = PrintSettings.BitmapOptions.OutputBitmaps
        ' Left and Center map to their own buttons; any other stored alignment shows as Right.
        If PrintSettings.BitmapOptions.Alignment = HeaderStyle.Left Then
            rbtnBitmapsAlignmentLeft.IsChecked = True
        ElseIf PrintSettings.BitmapOptions.Alignment = HeaderStyle.Center Then
            rbtnBitmapsAlignmentCenter.IsChecked = True
        Else
            rbtnBitmapsAlignmentRight.IsChecked = True
        End If
        lblBitmapsFoldername.IsEnabled = PrintSettings.BitmapOptions.OutputBitmaps
        rbtnBitmapsAlignmentLeft.IsEnabled = PrintSettings.BitmapOptions.OutputBitmaps
        rbtnBitmapsAlignmentCenter.IsEnabled = PrintSettings.BitmapOptions.OutputBitmaps
        rbtnBitmapsAlignmentRight.IsEnabled = PrintSettings.BitmapOptions.OutputBitmaps
        btnBrowseBitmaps.IsEnabled = PrintSettings.BitmapOptions.OutputBitmaps
        txtBitmapsFolderName.IsEnabled = PrintSettings.BitmapOptions.OutputBitmaps
        AddHandler rbtnBitmapsAlignmentLeft.Checked, New RoutedEventHandler(AddressOf rbtnBitmapAlignmentLeft_Changed)
        AddHandler rbtnBitmapsAlignmentLeft.Unchecked, New RoutedEventHandler(AddressOf rbtnBitmapAlignmentLeft_Changed)
        AddHandler rbtnBitmapsAlignmentCenter.Checked, New RoutedEventHandler(AddressOf rbtnBitmapAlignmentCenter_Changed)
        AddHandler rbtnBitmapsAlignmentCenter.Unchecked, New RoutedEventHandler(AddressOf rbtnBitmapAlignmentCenter_Changed)
        AddHandler rbtnBitmapsAlignmentRight.Checked, New RoutedEventHandler(AddressOf rbtnBitmapAlignmentRight_Changed)
        AddHandler rbtnBitmapsAlignmentRight.Unchecked, New RoutedEventHandler(AddressOf rbtnBitmapAlignmentRight_Changed)
        AddHandler chkOutputBitmaps.Checked, New RoutedEventHandler(AddressOf chkOutputBitmaps_Changed)
        AddHandler chkOutputBitmaps.Unchecked, New RoutedEventHandler(AddressOf chkOutputBitmaps_Changed)
        AddHandler btnBrowseBitmaps.Click, New RoutedEventHandler(AddressOf btnBrowseBitmaps_Click)
        chkOutputBitmaps.Focus()
    End Sub

    ''' <summary>
    ''' Mirrors chkUseAlternativeLineColors_Changed. The setting is stored first, then the thickness
    ''' list, colour picker and both labels follow it with events suppressed.
    ''' </summary>
    Private Sub chkDrawConnectingLines_Changed(sender As Object, e As RoutedEventArgs)
        Const NameOfThisSub As String = "chkUseAlternativeLineColors_Changed"
        If Not SuppressOptionEvents Then
            Try
                PrintSettings.ConnectingLineOptions.DrawLines = chkDrawConnectingLines.IsChecked
                SuppressOptionEvents = True
                cboConnectingLinesThickness.IsEnabled = PrintSettings.ConnectingLineOptions.DrawLines
                clrConnectingLines.IsEnabled = PrintSettings.ConnectingLineOptions.DrawLines
                lblConnectingLinesColor.IsEnabled = PrintSettings.ConnectingLineOptions.DrawLines
                lblConnectingLinesThickness.IsEnabled = PrintSettings.ConnectingLineOptions.DrawLines
                QueueRefresh() : SuppressOptionEvents = False
            Catch ex As Exception
                HandleError(ex, NameOfThisSub)
            End Try
        End If
    End Sub
    ''' <summary>
    ''' The thickness list is rebuilt because each entry's brush is painted in the line colour.
    ''' Repopulating replaces ItemsSource and SelectedIndex, which can raise SelectionChanged; with
    ''' the flag raised, ConnectingLineThickness_Changed ignores that event and the stored Thickness
    ''' is kept.
    ''' </summary>
    Private Sub ConnectingLineColorChanged(newColor As Drawing.Color)
        Const NameOfThisSub As String = "clrDrawConnectingLines_ColorChanged"
        If Not SuppressOptionEvents Then
            Try
                PrintSettings.ConnectingLineOptions.LineStyle.Color = newColor
                SuppressOptionEvents = True
                PopulateThicknessOptions()
                QueueRefresh() : SuppressOptionEvents = False
            Catch ex As Exception
                HandleError(ex, NameOfThisSub)
            End Try
        End If
    End Sub

    ''' <summary>
    ''' Takes the selection from the sender rather than the field, casts it to ColorEntry and stores
    ''' its Thickness as an Integer, so picking the third entry stores 3.
    ''' </summary>
    Private Sub ConnectingLineThickness_Changed(sender As Object, e As Controls.SelectionChangedEventArgs)
        Const sMethod As String = "ConnectingLineThickness_Changed"
        If Not SuppressOptionEvents Then
            Try
                Dim objActiveComboBox As Controls.ComboBox = CType(sender, Controls.ComboBox)
                Dim objActiveItem As ColorEntry = objActiveComboBox.SelectedItem
                PrintSettings.ConnectingLineOptions.LineStyle.Thickness = CInt(objActiveItem.Thickness)
                QueueRefresh() : SuppressOptionEvents = False
            Catch ex As Exception
                HandleError(ex, sMethod)
            End Try
        End If
    End Sub
    ''' <summary>
    ''' Colour and thickness list are loaded before the ColorChanged and SelectionChanged handlers
    ''' are attached, so the initial SelectedIndex set by PopulateThicknessOptions does not write
    ''' Thickness back.
    ''' </summary>
    Private Sub BindConnectingLines()
        Const NameOfThisSub As String = "bindDrawConnectingLines"
        Try
            ControlBinder.Translate(Me, chkDrawConnectingLines, lblConnectingLinesColor, lblConnectingLinesThickness)
            chkDrawConnectingLines.IsChecked = PrintSettings.ConnectingLineOptions.DrawLines
            cboConnectingLinesThickness.IsEnabled = PrintSettings.ConnectingLineOptions.DrawLines
            clrConnectingLines.IsEnabled = PrintSettings.ConnectingLineOptions.DrawLines
            lblConnectingLinesColor.IsEnabled = PrintSettings.ConnectingLineOptions.DrawLines
            lblConnectingLinesThickness.IsEnabled = PrintSettings.ConnectingLineOptions.DrawLines
            clrConnectingLines.Color = PrintSettings.ConnectingLineOptions.LineStyle.Color
            PopulateThicknessOptions()
            AddHandler clrConnectingLines.ColorChanged, New ucWpxColorPicker.ColorChangedEventHandler(AddressOf ConnectingLineColorChanged)
            AddHandler chkDrawConnectingLines.Checked, New RoutedEventHandler(AddressOf chkDrawConnectingLines_Changed)
            AddHandler chkDrawConnectingLines.Unchecked, New RoutedEventHandler(AddressOf chkDrawConnectingLines_Changed)
            AddHandler cboConnectingLinesThickness.SelectionChanged, New System.Windows.Controls.SelectionChangedEventHandler(AddressOf ConnectingLineThickness_Changed)
            chkDrawConnectingLines.Focus()
        Catch ex As Exception
            HandleError(ex, NameOfThisSub)
        End Try
    End Sub
    ''' <summary>
    ''' Builds a fresh list of six entries with thicknesses 1 to 6, each with a new brush in the
    ''' current line colour, then selects the stored thickness.
    ''' </summary>
    Private Sub PopulateThicknessOptions()
        Dim objThicknesses As New LineThicknessCollection
        Dim clrLine As Drawing.Color = PrintSettings.ConnectingLineOptions.LineStyle.Color
        ' System.Drawing colours and WPF colours are separate types, so the channels are copied
        ' one by one with alpha kept; a half-transparent line gives a half-transparent swatch.
        Dim clrNew As System.Windows.Media.Color = System.Windows.Media.Color.FromArgb(clrLine.A, clrLine.R, clrLine.G, clrLine.B)
        With objThicknesses.Source
            .Add(New ColorEntry(1, New System.Windows.Media.SolidColorBrush(clrNew)))
            .Add(New ColorEntry(2, New System.Windows.Media.SolidColorBrush(clrNew)))
            .Add(New ColorEntry(3, New System.Windows.Media.SolidColorBrush(clrNew)))
            .Add(New ColorEntry(4, New System.Windows.Media.SolidColorBrush(clrNew)))
            .Add(New ColorEntry(5, New System.Windows.Media.SolidColorBrush(clrNew)))
            .Add(New ColorEntry(6, New System.Windows.Media.SolidColorBrush(clrNew)))
        End With 'objThicknesses.Source
        ' The list also becomes the window's DataContext, replacing what it held before, so
        ' anything resolved through DataContext sees the newest list after each colour change.
        DataContext = objThicknesses
        cboConnectingLinesThickness.ItemsSource = objThicknesses.Source
        ' Thickness is one-based and the index is zero-based, so a stored thickness of 3 selects
        ' index 2, the third entry. A stored 0 gives index -1, which leaves the combo box with no
        ' selection.
        cboConnectingLinesThickness.SelectedIndex = PrintSettings.ConnectingLineOptions.LineStyle.Thickness - 1
    End Sub

End Class
End Namespace
