' Copies values from AddInModule.PrintSettings into WPF controls on several tabs of the print
' options window, and writes the user's edits back into the same settings object. Each Initialize
' routine localizes its controls, loads and range-checks the stored values, and attaches its
' change handlers only at the end, so loading is not treated as an edit. The handlers share the
' AddInModule.SuppressOptionEvents flag and return at once while it is set. The paper and margin
' handlers set the flag themselves around their write and refresh, so nested change events are
' ignored. Font, paper and margin edits ask for a deferred sample refresh through QueueRefresh,
' while orientation and unit changes call RefreshPreview directly.
Option Explicit On
Option Infer Off

Imports System.Windows.Controls
Imports System.Windows.Controls.Primitives
Imports Support

Namespace VScodePrint2015

Partial Friend Class PrintOptionsWindow

  'Helper routine to set the selected index
  Private Sub SelectColorUsing(ByVal TargetValue As BelveNex.PrintPreview.enColorUsing)
    ' Scans cboColorUsing for the item whose Value equals TargetValue and selects it. When nothing
    ' matches, the loop ends with lngIndex equal to Items.Count, which is reset to 0 so the first
    ' entry is shown. Example: with three items and no match, the loop ends at 3 and item 0 is
    ' selected. An empty combo gets no selection at all.
    Dim lngIndex As Integer
    Dim objItem As ComboItem

    'Determine the selected index by comparing values
    For lngIndex = 0 To cboColorUsing.Items.Count - 1
      objItem = cboColorUsing.Items.Item(lngIndex)
      If objItem.Value = TargetValue Then Exit For
    Next lngIndex
    If lngIndex = cboColorUsing.Items.Count Then lngIndex = 0
    'Show the selected index
    If cboColorUsing.Items.Count > 0 Then cboColorUsing.SelectedIndex = lngIndex
  End Sub

  ''' <summary>
  ''' Loads one font item into the font controls. With RefreshSample False, the caller can change
  ''' several items and refresh the sample once.
  ''' </summary>
  Private Sub ApplyFontSettings(ByVal FontItemKey As String, Optional RefreshSample As Boolean = True)
    Dim objFontItem As BelveNex.PrintPreview.clsFontItem
    Dim strEntry As String
    Dim strProcName As String = ""

    Try
      AddInModule.Logger.Write(ResourceLoader.kr(24970), ResourceLoader.kr(48422), "")
      'Don't allow inter-initialization of toolbar
      If AddInModule.IsLoadingFontItem Then Return
      ' The flag is set before any control changes, so a nested call made while the controls below
      ' are being set returns at the check above. The flag is cleared only after the controls and
      ' the optional refresh are done.
      AddInModule.IsLoadingFontItem = True

      'Get the appropriate family
      If AddInModule.PrintSettings.FontOptions.ColorUsing = BelveNex.PrintPreview.enColorUsing.CustomColors Then
        ' The same key is looked up in one of two font sets: the custom set when ColorUsing is
        ' CustomColors, otherwise the editor set. Changing ColorUsing therefore changes which
        ' stored fonts are shown.
        objFontItem = AddInModule.PrintSettings.FontOptions.CustomFontItems.Font(FontItemKey)
      Else
        objFontItem = AddInModule.PrintSettings.FontOptions.EditorFontItems.Font(FontItemKey)
      End If

      'Trim font name
      strEntry = Microsoft.VisualBasic.Trim(objFontItem.Name)
      'Candidate for cult sensitivity, but we will create settings using the same locale.
      cboFontNames.SelectedIndex = cboFontNames.Items.IndexOf(strEntry)
      ' The trimmed name is matched against the listed fonts. A name that is not listed gives -1,
      ' and the first font is shown in its place.
      If cboFontNames.SelectedIndex = -1 Then cboFontNames.SelectedIndex = 0
      'Size is value and is not culture sensitive
      strEntry = objFontItem.Size
      ' Size is matched as text against the size list. A size that is not listed gives -1, which
      ' leaves no size selected rather than falling back to the first entry.
      cboFontSizes.SelectedIndex = cboFontSizes.Items.IndexOf(strEntry)

      'Font Style
      chkFontBold.IsChecked = objFontItem.Bold

      'Set colors
      clrFontForeground.Color = System.Drawing.ColorTranslator.FromHtml(objFontItem.Foreground)
      ' Both colours, foreground and background, go through ColorTranslator.FromHtml, which reads
      ' HTML colour text such as a # hex value or a known colour name. Text it cannot read raises
      ' an exception, which ends in HandleError.
      clrFontBackground.Color = System.Drawing.ColorTranslator.FromHtml(objFontItem.Background)

      'Set disabled
      lblFontName.IsEnabled = Not objFontItem.ShowDisabled
      ' With ShowDisabled True each of these controls is disabled. With False they are all enabled
      ' again, so the state left by a previously loaded item does not carry over.
      cboFontNames.IsEnabled = Not objFontItem.ShowDisabled
      lblFontSize.IsEnabled = Not objFontItem.ShowDisabled
      cboFontSizes.IsEnabled = Not objFontItem.ShowDisabled
      chkFontBold.IsEnabled = Not objFontItem.ShowDisabled
      chkOutputInColor.IsEnabled = Not objFontItem.ShowDisabled
      lblFontForeground.IsEnabled = Not objFontItem.ShowDisabled
      lblFontBackground.IsEnabled = Not objFontItem.ShowDisabled
      chkOutputInColor.IsEnabled = Not objFontItem.ShowDisabled

      AddInModule.DoEvents()
      'Refresh sample
      If RefreshSample Then
        QueueRefresh()
      End If
      'Don't allow inter-initialization of toolbar
      AddInModule.IsLoadingFontItem = False

    Catch exThis As Exception
      AddInModule.HandleError(exThis, strProcName)
    End Try
  End Sub

#Region " Output Tab"
  '=======================================================================================
  'Control cluster:
  ' Control cluster: OutputIndex
  '  chkOutputIndex, rbtnIndexEndofProjectItem, rbtnIndexEndofProject,
  '   rbtnIndexEndofSolution, rbtnIndexEndofOutput
  'Methods:       InitializeIndexOptions       - initializes the output tab
  '---------------------------------------------------------------------------------------
  Private Sub InitializeIndexOptions()
    ' Localization runs first and the handlers are attached only at the end, so the IsChecked and
    ' IsEnabled assignments below never reach the _Changed handlers.
    AddInModule.ControlBinder.Localize(Me, New Object() {chkOutputIndex,
          rbtnIndexEndofProjectItem, rbtnIndexEndofProject, rbtnIndexEndofSolution, rbtnIndexEndofOutput})

    ' The stored OutputIndex drives this box and, below, whether the placement buttons can be
    ' used. chkOutputIndex_Changed keeps the two in step after loading.
    chkOutputIndex.IsChecked = AddInModule.PrintSettings.IndexOptions.OutputIndex

    'Select the appropriate radio button
    Select Case AddInModule.PrintSettings.IndexOptions.Placement
      ' A stored placement that matches none of these cases leaves every radio button unchanged.
      Case AddInModule.IndexPlacement.EndOfProjectItem
        rbtnIndexEndofProjectItem.IsChecked = True
      Case AddInModule.IndexPlacement.EndOfProject
        rbtnIndexEndofProject.IsChecked = True
      Case AddInModule.IndexPlacement.EndOfSolution
        rbtnIndexEndofSolution.IsChecked = True
      Case AddInModule.IndexPlacement.EndOfOutput
        rbtnIndexEndofOutput.IsChecked = True
    End Select

    'Enable/disable based on Index output
    rbtnIndexEndofProjectItem.IsEnabled = AddInModule.PrintSettings.IndexOptions.OutputIndex
    rbtnIndexEndofProject.IsEnabled = AddInModule.PrintSettings.IndexOptions.OutputIndex
    rbtnIndexEndofSolution.IsEnabled = AddInModule.PrintSettings.IndexOptions.OutputIndex
    rbtnIndexEndofOutput.IsEnabled = AddInModule.PrintSettings.IndexOptions.OutputIndex

    'add event handlers
    AddHandler chkOutputIndex.Checked, AddressOf chkOutputIndex_Changed
    ' Each radio button sends both Checked and Unchecked to its own handler, and that handler
    ' writes only its own placement. When the selection moves, the stored placement is whatever
    ' the last raised event wrote.
    AddHandler chkOutputIndex.Unchecked, AddressOf chkOutputIndex_Changed
    AddHandler rbtnIndexEndofProjectItem.Checked, AddressOf rbtnIndexEndofProjectItem_Changed
    AddHandler rbtnIndexEndofProjectItem.Unchecked, AddressOf rbtnIndexEndofProjectItem_Changed
    AddHandler rbtnIndexEndofProject.Checked, AddressOf rbtnIndexEndofProject_Changed
    AddHandler rbtnIndexEndofProject.Unchecked, AddressOf rbtnIndexEndofProject_Changed
    AddHandler rbtnIndexEndofSolution.Checked, AddressOf rbtnIndexEndofSolution_Changed
    AddHandler rbtnIndexEndofSolution.Unchecked, AddressOf rbtnIndexEndofSolution_Changed
    AddHandler rbtnIndexEndofOutput.Checked, AddressOf rbtnIndexEndofOutput_Changed
    AddHandler rbtnIndexEndofOutput.Unchecked, AddressOf rbtnIndexEndofOutput_Changed

    'set focus and exit
    chkOutputIndex.Focus()
  End Sub
  Private Sub chkOutputIndex_Changed(sender As Object, e As System.Windows.RoutedEventArgs)
    Dim strProcName As String = ""

    'Avoid inter-initialization or exiting.
    If AddInModule.SuppressOptionEvents Then Return
    Try
      ' IsChecked is a nullable Boolean and .Value reads it directly. A null state raises an
      ' exception, which HandleError receives.
      AddInModule.PrintSettings.IndexOptions.OutputIndex = chkOutputIndex.IsChecked.Value

      'Enable/disable based on Index output
      rbtnIndexEndofProjectItem.IsEnabled = AddInModule.PrintSettings.IndexOptions.OutputIndex
      rbtnIndexEndofProject.IsEnabled = AddInModule.PrintSettings.IndexOptions.OutputIndex
      rbtnIndexEndofSolution.IsEnabled = AddInModule.PrintSettings.IndexOptions.OutputIndex
      rbtnIndexEndofOutput.IsEnabled = AddInModule.PrintSettings.IndexOptions.OutputIndex

    Catch exThis As Exception
      AddInModule.HandleError(exThis, strProcName)
    End Try
  End Sub
  ''' <summary>
  ''' The event's direction and sender are ignored: any Checked or Unchecked event on this button
  ''' sets EndOfOutput.
  ''' </summary>
  Private Sub rbtnIndexEndofOutput_Changed(sender As Object, e As System.Windows.RoutedEventArgs)
    Dim strProcName As String = ""

    'Avoid inter-initialization or exiting.
    If AddInModule.SuppressOptionEvents Then Return
    Try
      AddInModule.PrintSettings.IndexOptions.Placement = AddInModule.IndexPlacement.EndOfOutput
    Catch exThis As Exception
      AddInModule.HandleError(exThis, strProcName)
    End Try
  End Sub
  ''' <summary>
  ''' Same shape as rbtnIndexEndofOutput_Changed. This handler and the two after it differ only in
  ''' the placement they write.
  ''' </summary>
  Private Sub rbtnIndexEndofProjectItem_Changed(sender As Object, e As System.Windows.RoutedEventArgs)
    Dim strProcName As String = ""

    'Avoid inter-initialization or exiting.
    If AddInModule.SuppressOptionEvents Then Return
    Try
      AddInModule.PrintSettings.IndexOptions.Placement = AddInModule.IndexPlacement.EndOfProjectItem
    Catch exThis As Exception
      AddInModule.HandleError(exThis, strProcName)
    End Try
  End Sub
  Private Sub rbtnIndexEndofProject_Changed(sender As Object, e As System.Windows.RoutedEventArgs)
    Dim strProcName As String = ""

    'Avoid inter-initialization or exiting.
    If AddInModule.SuppressOptionEvents Then Return
    Try
      AddInModule.PrintSettings.IndexOptions.Placement = AddInModule.IndexPlacement.EndOfProject
    Catch exThis As Exception
      AddInModule.HandleError(exThis, strProcName)
    End Try
  End Sub
  Private Sub rbtnIndexEndofSolution_Changed(sender As Object, e As System.Windows.RoutedEventArgs)
    Dim strProcName As String = ""

    'Avoid inter-initialization or exiting.
    If AddInModule.SuppressOptionEvents Then Return
    Try
      AddInModule.PrintSettings.IndexOptions.Placement = AddInModule.IndexPlacement.EndOfSolution
    Catch exThis As Exception
      AddInModule.HandleError(exThis, strProcName)
    End Try
  End Sub
#End Region

#Region " Page Setup"
  '=======================================================================================
  'Control cluster:
  ' Control cluster: Papers
  '  lblPaperSize, cboPaperSizes
  ' Control cluster: Orientation
  '  lblOrientation, rbtnPageOrientationPortrait, rbtnPageOrientationLandscape
  ' Control cluster: Margins
  '  lblUnits cboMarginUnits
  '  txtMarginTop, txtMarginBottom, txtMarginLeft, txtMarginRight
  '---------------------------------------------------------------------------------------
  Private Sub InitializePageSetup()
    ' Order matters here. Paper sizes are listed before SelectPaperKind tries to match one. The
    ' margin unit is chosen before the stored margins are checked against the spin box limits.
    ' Every handler is attached last, so none of these assignments counts as a user edit.
    Dim strProcName As String = ""

    Try
      AddInModule.ControlBinder.Localize(Me, New Object() {lblPaperSize, lblOrientation, rbtnPageOrientationPortrait, rbtnPageOrientationLandscape, lblUnits})

      'Fill combobox with paper sizes then select the current
      PopulatePaperSizes()
      'The set the selected one
      SelectPaperKind(AddInModule.PrintSettings.PageSetup.PaperKind)
      'Select appropriate orientation
      If AddInModule.PrintSettings.PageSetup.Orientation = AddInModule.Orientation.Landscape Then
        ' Only Landscape checks the landscape button; every other stored orientation shows as
        ' portrait.
        rbtnPageOrientationLandscape.IsChecked = True
      Else
        rbtnPageOrientationPortrait.IsChecked = True
      End If

      'So we show then show selected values
      With txtMarginTop
        ' All four margin boxes start with the same limits: 0 to 20, two decimals and steps of
        ' 0.01. The value 0.5 is a placeholder until the stored margin is loaded below.
        .DecimalPlaces = 2
        .Minimum = 0
        .Maximum = 20
        .Increment = 0.01D
        .Value = 0.5D
      End With
      With txtMarginBottom
        .DecimalPlaces = 2
        .Minimum = 0
        .Maximum = 20
        .Increment = 0.01D
        .Value = 0.5D
      End With
      With txtMarginLeft
        .DecimalPlaces = 2
        .Minimum = 0
        .Maximum = 20
        .Increment = 0.01D
        .Value = 0.5D
      End With
      With txtMarginRight
        .DecimalPlaces = 2
        .Minimum = 0
        .Maximum = 20
        .Increment = 0.01D
        .Value = 0.5D
      End With
      With cboMarginUnits
        .Items.Clear()
        AddInModule.DoEvents()
        ' The Value keys of these two items are the same keys that ConvertMarginUnits and
        ' ClampMarginValues compare against, so the keys in all three places must stay in step.
        .Items.Add(New ComboItem(AddInModule.MessageCatalog.GetCaption(ResourceLoader.kr(48469)), ResourceLoader.kr(1811)))
        .Items.Add(New ComboItem(AddInModule.MessageCatalog.GetCaption(ResourceLoader.kr(48482)), ResourceLoader.kr(29552)))
        ' Index 0 is chosen before the SelectionChanged handler is attached, so no unit conversion
        ' runs here.
        .SelectedIndex = 0
      End With

      ' Picks the stored unit, falling back to the first entry when the stored key is not listed.
      SelectMarginUnit(AddInModule.PrintSettings.PageSetup.Margins.Unit)
      'Assumed that if the unit is changed then new values are current
      If AddInModule.PrintSettings.PageSetup.Margins.Top >= txtMarginTop.Minimum And AddInModule.PrintSettings.PageSetup.Margins.Top < txtMarginTop.Maximum Then
        ' A stored Top from Minimum up to, but not including, Maximum is shown as it is. Any other
        ' value is overwritten in the settings with Minimum. Example: with limits 0 and 20, a
        ' stored 25 becomes 0. Bottom and Left follow the same rule.
        txtMarginTop.Value = AddInModule.PrintSettings.PageSetup.Margins.Top
      Else
        AddInModule.PrintSettings.PageSetup.Margins.Top = txtMarginTop.Minimum
        txtMarginTop.Value = AddInModule.PrintSettings.PageSetup.Margins.Top
      End If
      If AddInModule.PrintSettings.PageSetup.Margins.Bottom >= txtMarginBottom.Minimum And AddInModule.PrintSettings.PageSetup.Margins.Bottom < txtMarginBottom.Maximum Then
        txtMarginBottom.Value = AddInModule.PrintSettings.PageSetup.Margins.Bottom
      Else
        AddInModule.PrintSettings.PageSetup.Margins.Bottom = txtMarginBottom.Minimum
        txtMarginBottom.Value = AddInModule.PrintSettings.PageSetup.Margins.Bottom
      End If
      If AddInModule.PrintSettings.PageSetup.Margins.Left >= txtMarginLeft.Minimum And AddInModule.PrintSettings.PageSetup.Margins.Left < txtMarginLeft.Maximum Then
        txtMarginLeft.Value = AddInModule.PrintSettings.PageSetup.Margins.Left
      Else
        AddInModule.PrintSettings.PageSetup.Margins.Left = txtMarginLeft.Minimum
        txtMarginLeft.Value = AddInModule.PrintSettings.PageSetup.Margins.Left
      End If
      If AddInModule.PrintSettings.PageSetup.Margins.Right >= txtMarginRight.Minimum And AddInModule.PrintSettings.PageSetup.Margins.Right <= txtMarginRight.Maximum Then
        txtMarginRight.Value = AddInModule.PrintSettings.PageSetup.Margins.Right
      Else
        AddInModule.PrintSettings.PageSetup.Margins.Right = txtMarginRight.Minimum
        txtMarginRight.Value = AddInModule.PrintSettings.PageSetup.Margins.Right
      End If

      'Because of a display bug in the control, we need to increment and decrement
      txtMarginTop.Value += 0.1D
      txtMarginTop.Value -= 0.1D
      txtMarginBottom.Value += 0.1D
      txtMarginBottom.Value -= 0.1D
      txtMarginLeft.Value += 0.1D
      txtMarginLeft.Value -= 0.1D
      txtMarginRight.Value += 0.1D
      txtMarginRight.Value -= 0.1D

      'Reset stored values that are out of range
      ClampMarginValues()

      'page sizes
      AddHandler cboPaperSizes.SelectionChanged, AddressOf cboPaperSizes_SelectionChanged
      'margin values
      AddHandler txtMarginLeft.ValueChanged, AddressOf OnMarginLeftChanged
      AddHandler txtMarginRight.ValueChanged, AddressOf OnMarginRightChanged
      AddHandler txtMarginTop.ValueChanged, AddressOf OnMarginTopChanged
      AddHandler txtMarginBottom.ValueChanged, AddressOf OnMarginBottomChanged
      'units
      AddHandler Me.cboMarginUnits.SelectionChanged, AddressOf cboMarginUnits_SelectionChanged
      'page orientation
      AddHandler rbtnPageOrientationLandscape.Checked, AddressOf OrientationChanged
      ' Orientation is wired only to Checked, so OrientationChanged runs once for the button that
      ' becomes selected.
      AddHandler rbtnPageOrientationPortrait.Checked, AddressOf OrientationChanged

      'set focus
      cboPaperSizes.Focus()
    Catch exThis As Exception
      AddInModule.HandleError(exThis, strProcName)
    End Try
  End Sub

  ''' <summary>
  ''' Same scan as SelectColorUsing, but comparing unit key strings. An unknown key selects the
  ''' first unit.
  ''' </summary>
  Private Sub SelectMarginUnit(ByVal TargetValue As String)
    Dim lngIndex As Integer
    Dim objItem As ComboItem

    'Determine the selected index by comparing values
    For lngIndex = 0 To cboMarginUnits.Items.Count - 1
      objItem = cboMarginUnits.Items.Item(lngIndex)
      If objItem.Value = TargetValue Then Exit For
    Next lngIndex
    If lngIndex = cboMarginUnits.Items.Count Then lngIndex = 0
    'Show the selected index
    If cboMarginUnits.Items.Count > 0 Then cboMarginUnits.SelectedIndex = lngIndex
  End Sub
  ''' <summary>
  ''' Fills cboPaperSizes from the paper sizes of the printer named by OptionsSelectedDevice. Each
  ''' item shows PaperName and carries RawKind as its Value, which cboPaperSizes_SelectionChanged
  ''' later casts back to a PaperKind.
  ''' </summary>
  Private Sub PopulatePaperSizes()
    Dim colPaperSizes As Collection
    Dim objPaperSize As Printing.PaperSize

    colPaperSizes = GetPrinterPaperSizes(AddInModule.PrintSettings.IntfOptionsOutput.OptionsSelectedDevice)
    cboPaperSizes.Items.Clear()
    AddInModule.PrintSettings.PaperSizes.Clear()
    For Each objPaperSize In GetPrinterPaperSizes(AddInModule.PrintSettings.IntfOptionsOutput.OptionsSelectedDevice)
      Try 'Items may not have non-blank name and value pair
        ' An item that fails to build is dropped, and the loop goes on with the next size.
        cboPaperSizes.Items.Add(New ComboItem(objPaperSize.PaperName, objPaperSize.RawKind))
      Catch
      End Try
    Next
  End Sub
  Private Function GetPrinterPaperSizes(ByVal PrinterName As String) As Collection
    Dim colPaperSizes As New Collection
    Dim objPrinterPrintDocument As New System.Drawing.Printing.PrintDocument
    Dim objPrinterSettings As New System.Drawing.Printing.PrinterSettings
    Dim objPaperSize As Printing.PaperSize

    'Get all the printer's characteristics
    objPrinterSettings.PrinterName = PrinterName
    ' IsValid is False for a printer name the system does not know. In that case no sizes are read
    ' and an empty Collection is returned.
    If objPrinterSettings.IsValid Then
      For Each objPaperSize In objPrinterSettings.PaperSizes
        ' Sizes whose RawKind is not a defined PaperKind value are skipped, so every size returned
        ' can be cast to PaperKind.
        If [Enum].IsDefined(GetType(Printing.PaperKind), objPaperSize.RawKind) Then
          ' The collection is keyed by RawKind, so when a printer reports the same kind twice only
          ' the first PaperSize is kept.
          If Not colPaperSizes.Contains(objPaperSize.RawKind) Then colPaperSizes.Add(objPaperSize, objPaperSize.RawKind)
        End If
      Next objPaperSize
    End If
    'Clean up
    objPrinterPrintDocument.Dispose()
    objPrinterSettings = Nothing

    Return colPaperSizes
  End Function

  ''' <summary>
  ''' Compares each item's RawKind Value with the requested kind. A kind the current printer does
  ''' not offer selects the first listed size, and an empty list leaves nothing selected.
  ''' </summary>
  Private Sub SelectPaperKind(ByVal TargetValue As Printing.PaperKind)
    Dim lngIndex As Integer
    Dim objItem As ComboItem

    'Determine the selected index by comparing values
    For lngIndex = 0 To cboPaperSizes.Items.Count - 1
      objItem = cboPaperSizes.Items.Item(lngIndex)
      If objItem.Value = TargetValue Then Exit For
    Next lngIndex
    If lngIndex = cboPaperSizes.Items.Count Then lngIndex = 0
    'Show the selected index
    If cboPaperSizes.Items.Count > 0 Then cboPaperSizes.SelectedIndex = lngIndex
  End Sub
  ''' <summary>
  ''' Rescales the four spin box values after the unit in PrintSettings has changed, using the new
  ''' unit to choose the direction. It then copies all four box values back into the stored margins.
  ''' </summary>
  Private Sub ConvertMarginUnits()
    Dim strProcName As String = ""

    Try
      AddInModule.Logger.Write(ResourceLoader.kr(24970), ResourceLoader.kr(48505), "")
      ' A unit key that matches neither case leaves the boxes unchanged, but their values are
      ' still written back below.
      Select Case AddInModule.PrintSettings.PageSetup.Margins.Unit
        Case ResourceLoader.kr(1811)
          ' Switching to this unit converts centimetres to inches, capped at 5. For example, 2.00
          ' becomes 2.00 × 0.394 = 0.788. The cap is lowered after the values are scaled, so 6.00
          ' becomes 2.36 and is not cut to 5 first.
          ' If the control rejects a converted value, that margin falls back to Minimum instead of
          ' stopping the remaining conversions.
          Try
            txtMarginTop.Value *= 0.394
          Catch
            txtMarginTop.Value = txtMarginTop.Minimum
          End Try
          Try
            txtMarginBottom.Value *= 0.394
          Catch
            txtMarginBottom.Value = txtMarginBottom.Minimum
          End Try
          Try
            txtMarginLeft.Value *= 0.394
          Catch
            txtMarginLeft.Value = txtMarginLeft.Minimum
          End Try
          Try
            txtMarginRight.Value *= 0.394
          Catch
            txtMarginRight.Value = txtMarginRight.Minimum
          End Try
          txtMarginTop.Maximum = 5
          txtMarginBottom.Maximum = 5
          txtMarginLeft.Maximum = 5
          txtMarginRight.Maximum = 5
        Case ResourceLoader.kr(29552)
          ' For this unit the cap is raised to 12.7, which is 5 × 2.54, before any value is
          ' scaled, so the old cap of 5 cannot hold a value back. Example: a margin of 0.79
          ' becomes 0.79 × 2.54 = 2.0066.
          txtMarginTop.Maximum = 127 / 10
          txtMarginBottom.Maximum = 127 / 10
          txtMarginLeft.Maximum = 127 / 10
          txtMarginRight.Maximum = 127 / 10
          Try
            txtMarginTop.Value *= 2.54
          Catch
            txtMarginTop.Value = txtMarginTop.Minimum
          End Try
          Try
            txtMarginBottom.Value *= 2.54
          Catch
            txtMarginBottom.Value = txtMarginBottom.Minimum
          End Try
          Try
            txtMarginLeft.Value *= 2.54
          Catch
            txtMarginLeft.Value = txtMarginLeft.Minimum
          End Try
          Try
            txtMarginRight.Value *= 2.54
          Catch
            txtMarginRight.Value = txtMarginRight.Minimum
          End Try
      End Select
      ' Written after the conversion so the stored margins match what the boxes show. If any
      ' margin handler ran during the conversion, these assignments set the final values.
      With AddInModule.PrintSettings.PageSetup.Margins
        .Top = txtMarginTop.Value
        .Bottom = txtMarginBottom.Value
        .Left = txtMarginLeft.Value
        .Right = txtMarginRight.Value
      End With
    Catch exthis As Exception
      AddInModule.HandleError(exthis, strProcName)
    End Try
  End Sub
  ''' <summary>
  ''' Any stored margin outside its box's current Minimum to Maximum range is replaced with a
  ''' default: 2 when the unit key is kr(29552), otherwise 0.5. Example: a stored Left of 25 with a
  ''' Maximum of 20 becomes 0.5 under the other unit. The check uses the boxes' limits, so it must
  ''' run after those limits are set.
  ''' </summary>
  Private Sub ClampMarginValues()
    If AddInModule.PrintSettings.PageSetup.Margins.Top < txtMarginTop.Minimum Or AddInModule.PrintSettings.PageSetup.Margins.Top > txtMarginTop.Maximum Then AddInModule.PrintSettings.PageSetup.Margins.Top = IIf(AddInModule.PrintSettings.PageSetup.Margins.Unit = ResourceLoader.kr(29552), 2, 0.5)
    If AddInModule.PrintSettings.PageSetup.Margins.Bottom < txtMarginBottom.Minimum Or AddInModule.PrintSettings.PageSetup.Margins.Bottom > txtMarginBottom.Maximum Then AddInModule.PrintSettings.PageSetup.Margins.Bottom = IIf(AddInModule.PrintSettings.PageSetup.Margins.Unit = ResourceLoader.kr(29552), 2, 0.5)
    If AddInModule.PrintSettings.PageSetup.Margins.Left < txtMarginLeft.Minimum Or AddInModule.PrintSettings.PageSetup.Margins.Left > txtMarginLeft.Maximum Then AddInModule.PrintSettings.PageSetup.Margins.Left = IIf(AddInModule.PrintSettings.PageSetup.Margins.Unit = ResourceLoader.kr(29552), 2, 0.5)
    If AddInModule.PrintSettings.PageSetup.Margins.Right < txtMarginRight.Minimum Or AddInModule.PrintSettings.PageSetup.Margins.Right > txtMarginRight.Maximum Then AddInModule.PrintSettings.PageSetup.Margins.Right = IIf(AddInModule.PrintSettings.PageSetup.Margins.Unit = ResourceLoader.kr(29552), 2, 0.5)
  End Sub
  ''' <summary>
  ''' The IsChecked test makes sure only a button that is now selected writes its orientation.
  ''' Unlike paper and margin edits, this handler redraws the preview at once through RefreshPreview
  ''' instead of QueueRefresh.
  ''' </summary>
  Private Sub OrientationChanged(sender As Object, e As EventArgs)
    If AddInModule.SuppressOptionEvents Then Return
    If sender Is rbtnPageOrientationPortrait Then
      If rbtnPageOrientationPortrait.IsChecked Then
        AddInModule.PrintSettings.PageSetup.Orientation = AddInModule.Orientation.Portrait
        RefreshPreview(False, ParseContext.ContextStyle.autoColor)
      End If
    ElseIf sender Is rbtnPageOrientationLandscape Then
      If rbtnPageOrientationLandscape.IsChecked Then
        AddInModule.PrintSettings.PageSetup.Orientation = AddInModule.Orientation.Landscape
        RefreshPreview(False, ParseContext.ContextStyle.autoColor)
      End If
    End If
  End Sub
  Private Sub cboPaperSizes_SelectionChanged(sender As Object, e As EventArgs)
    Dim objItem As ComboItem
    Dim strProcName As String = ""

    If AddInModule.SuppressOptionEvents Then Return
    Try
      objItem = cboPaperSizes.SelectedItem
      ' SuppressOptionEvents stays True while the paper kind is stored and the refresh is queued,
      ' so option events raised in that window return early. The Value cast back to PaperKind is
      ' the RawKind stored by PopulatePaperSizes.
      AddInModule.SuppressOptionEvents = True
      AddInModule.PrintSettings.PageSetup.PaperKind = CType(objItem.Value, Printing.PaperKind)
      QueueRefresh()
      AddInModule.SuppressOptionEvents = False
    Catch EX As Exception
      AddInModule.HandleError(EX, strProcName)
    End Try
  End Sub
  ''' <summary>
  ''' Each margin handler receives the new Decimal from its spin box and returns while
  ''' SuppressOptionEvents is set. It writes the value and queues a refresh only when the value
  ''' differs from the stored margin, so setting a box to its stored value triggers no refresh.
  ''' </summary>
  Private Sub OnMarginBottomChanged(NewValue As Decimal)
    If AddInModule.SuppressOptionEvents Then Return
    AddInModule.SuppressOptionEvents = True
    If AddInModule.PrintSettings.PageSetup.Margins.Bottom <> NewValue Then
      AddInModule.PrintSettings.PageSetup.Margins.Bottom = NewValue
      QueueRefresh()
    End If
    AddInModule.SuppressOptionEvents = False
  End Sub
  ''' <summary>
  ''' Same pattern as OnMarginBottomChanged, applied to the left margin; the right and top handlers
  ''' below follow it too.
  ''' </summary>
  Private Sub OnMarginLeftChanged(NewValue As Decimal)
    If AddInModule.SuppressOptionEvents Then Return
    AddInModule.SuppressOptionEvents = True
    If AddInModule.PrintSettings.PageSetup.Margins.Left <> NewValue Then
      AddInModule.PrintSettings.PageSetup.Margins.Left = NewValue
      QueueRefresh()
    End If
    AddInModule.SuppressOptionEvents = False
  End Sub
  Private Sub OnMarginRightChanged(NewValue As Decimal)
    If AddInModule.SuppressOptionEvents Then Return
    AddInModule.SuppressOptionEvents = True
    If AddInModule.PrintSettings.PageSetup.Margins.Right <> NewValue Then
      AddInModule.PrintSettings.PageSetup.Margins.Right = NewValue
      QueueRefresh()
    End If
    AddInModule.SuppressOptionEvents = False
  End Sub
  Private Sub OnMarginTopChanged(NewValue As Decimal)
    If AddInModule.SuppressOptionEvents Then Return
    AddInModule.SuppressOptionEvents = True
    If AddInModule.PrintSettings.PageSetup.Margins.Top <> NewValue Then
      AddInModule.PrintSettings.PageSetup.Margins.Top = NewValue
      QueueRefresh()
    End If
    AddInModule.SuppressOptionEvents = False
  End Sub
  Private Sub cboMarginUnits_SelectionChanged(sender As Object, e As EventArgs)
    Dim objItem As ComboItem

    If AddInModule.SuppressOptionEvents Then Return
    objItem = cboMarginUnits.SelectedItem
    ' The new unit must be stored before ConvertMarginUnits runs, because that routine picks the
    ' conversion from the stored unit. Example: switching to the unit keyed kr(29552) with a
    ' margin of 0.5 gives 0.5 × 2.54 = 1.27.
    AddInModule.PrintSettings.PageSetup.Margins.Unit = objItem.Value
    ConvertMarginUnits()
    ' The preview is redrawn directly, after the converted margins are already back in the
    ' settings.
    RefreshPreview(False, ParseContext.ContextStyle.autoColor)
  End Sub
#End Region
#Region " Footer Page"
  ''' <summary>
  ''' Shared by the three footer combo boxes. The sender decides which footer part is written, and
  ''' any other sender writes nothing.
  ''' </summary>
  Private Sub FooterTextChanged(sender As Object, e As EventArgs)
    Dim objitem As clsListItem


    If AddInModule.SuppressOptionEvents Then Return

    'We assume that if nothing is selected, then they want the custom text
    With AddInModule.PrintSettings.HeaderFooterOptions.oFooterStringsIn
      ' With no list item selected, the typed text is stored as custom footer text under the fixed
      ' custom id. A selected item supplies both its text and its ID. Each combo writes the
      ' footer part of its own side.
      If sender Is cboFooterLeft Then
        objitem = cboFooterLeft.SelectedItem
        If objitem Is Nothing Then
          ' Text is read through the Object-typed sender, so it resolves at run time to the combo
          ' box's typed text.
          .oLeft.sText = sender.Text
          .oLeft.sID = ResourceLoader.kr(48542)
        Else
          .oLeft.sText = objitem.Text
          .oLeft.sID = objitem.ID
        End If
      ElseIf sender Is cboFooterCenter Then
        objitem = cboFooterCenter.SelectedItem
        If objitem Is Nothing Then
          .oCenter.sText = sender.Text
          .oCenter.sID = ResourceLoader.kr(48542)
        Else
          .oCenter.sText = objitem.Text
          .oCenter.sID = objitem.ID
        End If
      ElseIf sender Is cboFooterRight Then
        objitem = cboFooterRight.SelectedItem
        If objitem Is Nothing Then
          .oRight.sText = sender.Text
          .oRight.sID = ResourceLoader.kr(48542)
        Else
          .oRight.sText = objitem.Text
          .oRight.sID = objitem.ID
        End If
      End If


    End With
  End Sub
#End Region
End Class
End Namespace
