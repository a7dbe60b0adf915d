' Loads the header/footer, table-of-contents and watermark pages of the print options window from
' AddInModule.PrintSettings, and writes user changes straight back into that shared settings
' object. Each Load routine localizes its controls, copies the current settings into them, and
' only then attaches change handlers, so the first fill writes nothing back. The header and
' checkbox handlers do nothing while AddInModule.SuppressOptionEvents is set. QueueRefresh defers
' InitializeState to the dispatcher, and BuildPrintPreview hosts a Windows Forms preview control
' inside a WPF grid.
Imports Support

Namespace VScodePrint2015
Partial Friend Class PrintOptionsWindow

    ''' <summary>
    ''' Handles two events from the three header combos: SelectionChanged for picks from the list,
    ''' and TextChanged for typing in the editable box. The sender decides whether the left, center
    ''' or right slot of oHeaderStringsIn is updated. Unlike the checkbox handlers, it has no Try
    ''' block, so an exception reaches the caller.
    ''' </summary>
    Private Sub HeaderTextChanged(ByVal sender As Object, ByVal e As EventArgs)
        ' While SuppressOptionEvents is set, header edits are not stored; the settings object is written
        ' directly, with no separate commit step.
        If Not AddInModule.SuppressOptionEvents Then
            With AddInModule.PrintSettings.HeaderFooterOptions.oHeaderStringsIn
                If sender Is Me.cboHeaderLeft Then
                    Dim liselected As clsListItem = CType(Me.cboHeaderLeft.SelectedItem, clsListItem)
                    ' SelectedItem is Nothing when the user typed text that matches no list item.
                    ' The text is then read late-bound from the sender through the property named
                    ' by resource 6669, the same name used as DisplayMemberPath. Every typed entry
                    ' gets the one fixed ID from resource 48542.
                    If liselected Is Nothing Then
                        .oLeft.sText = CStr(CallByName(sender, ResourceLoader.GetString(6669), CallType.Get))
                        .oLeft.sID = ResourceLoader.GetString(48542)
                    Else
                        ' A list pick stores the localized display text together with the item's
                        ' ID, which comes from an unlocalized resource key rather than from the
                        ' shown text.
                        .oLeft.sText = liselected.Text
                        .oLeft.sID = liselected.ID
                    End If
                ElseIf sender Is Me.cboHeaderCenter Then
                    Dim liselected As clsListItem = CType(Me.cboHeaderCenter.SelectedItem, clsListItem)
                    If liselected Is Nothing Then
                        .oCenter.sText = CStr(CallByName(sender, ResourceLoader.GetString(6669), CallType.Get))
                        .oCenter.sID = ResourceLoader.GetString(48542)
                    Else
                        .oCenter.sText = liselected.Text
                        .oCenter.sID = liselected.ID
                    End If
                ElseIf sender Is Me.cboHeaderRight Then
                    Dim liselected As clsListItem = CType(Me.cboHeaderRight.SelectedItem, clsListItem)
                    If liselected Is Nothing Then
                        .oRight.sText = CStr(CallByName(sender, ResourceLoader.GetString(6669), CallType.Get))
                        .oRight.sID = ResourceLoader.GetString(48542)
                    Else
                        .oRight.sText = liselected.Text
                        .oRight.sID = liselected.ID
                    End If
                End If
            End With
        End If
    End Sub

    ''' <summary>
    ''' Builds the choice list once on cboHeaderLeft and copies the same items into the other five
    ''' combos. It then sorts all six, restores the saved header and footer texts, and attaches the
    ''' change handlers last. Exceptions are passed to GeneralExceptionHandler.
    ''' </summary>
    Private Sub LoadHeaderFooterItems()
        Dim sProcName As String = ""
        Try
            AddInModule.ControlBinder.Localize(Me, New Object() {grpHeader, grpFooter, lblHeaderLeft, lblHeaderCenter, lblHeaderRight, lblFooterLeft, lblFooterCenter, lblFooterRight})

            With cboHeaderLeft
                .Items.Clear()
                .DisplayMemberPath = ResourceLoader.GetString(6669)
                ' Each entry pairs text localized for the PrintOptions command with an ID taken
                ' from a resource key. Most entries use the same resource for both. The fourth,
                ' eighth and ninth entries take their ID from a different resource than their
                ' display text.
                .Items.Add(New clsListItem(AddInModule.ControlBinder.Localize(AddInModule.CommandId.PrintOptions, ResourceLoader.GetString(28487)), ResourceLoader.GetString(28487)))
                .Items.Add(New clsListItem(AddInModule.ControlBinder.Localize(AddInModule.CommandId.PrintOptions, ResourceLoader.GetString(28752)), ResourceLoader.GetString(28752)))
                .Items.Add(New clsListItem(AddInModule.ControlBinder.Localize(AddInModule.CommandId.PrintOptions, ResourceLoader.GetString(38695)), ResourceLoader.GetString(38695)))
                .Items.Add(New clsListItem(AddInModule.ControlBinder.Localize(AddInModule.CommandId.PrintOptions, ResourceLoader.GetString(38774)), ResourceLoader.GetString(48591)))
                .Items.Add(New clsListItem(AddInModule.ControlBinder.Localize(AddInModule.CommandId.PrintOptions, ResourceLoader.GetString(39118)), ResourceLoader.GetString(39118)))
                .Items.Add(New clsListItem(AddInModule.ControlBinder.Localize(AddInModule.CommandId.PrintOptions, ResourceLoader.GetString(28878)), ResourceLoader.GetString(28878)))
                .Items.Add(New clsListItem(AddInModule.ControlBinder.Localize(AddInModule.CommandId.PrintOptions, ResourceLoader.GetString(38855)), ResourceLoader.GetString(38855)))
                .Items.Add(New clsListItem(AddInModule.ControlBinder.Localize(AddInModule.CommandId.PrintOptions, ResourceLoader.GetString(38942)), ResourceLoader.GetString(48674)))
                .Items.Add(New clsListItem(AddInModule.ControlBinder.Localize(AddInModule.CommandId.PrintOptions, ResourceLoader.GetString(39031)), ResourceLoader.GetString(48765)))
                .Items.Add(New clsListItem(AddInModule.ControlBinder.Localize(AddInModule.CommandId.PrintOptions, ResourceLoader.GetString(29142)), ResourceLoader.GetString(29142)))
                .Items.Add(New clsListItem(AddInModule.ControlBinder.Localize(AddInModule.CommandId.PrintOptions, ResourceLoader.GetString(39197)), ResourceLoader.GetString(39197)))
                .Items.Add(New clsListItem(AddInModule.ControlBinder.Localize(AddInModule.CommandId.PrintOptions, ResourceLoader.GetString(39242)), ResourceLoader.GetString(39242)))
                .Items.Add(New clsListItem(AddInModule.ControlBinder.Localize(AddInModule.CommandId.PrintOptions, ResourceLoader.GetString(29016)), ResourceLoader.GetString(29016)))
                .Items.Add(New clsListItem(AddInModule.ControlBinder.Localize(AddInModule.CommandId.PrintOptions, ResourceLoader.GetString(39420)), ResourceLoader.GetString(39420)))
                .Items.Add(New clsListItem(AddInModule.ControlBinder.Localize(AddInModule.CommandId.PrintOptions, ResourceLoader.GetString(28638)), ResourceLoader.GetString(28638)))

                ' The other five combos are emptied here and refilled from cboHeaderLeft's items
                ' below, so all six lists hold the same entries.
                cboHeaderCenter.Items.Clear()
                cboHeaderRight.Items.Clear()

                cboFooterLeft.Items.Clear()
                cboFooterCenter.Items.Clear()
                cboFooterRight.Items.Clear()

                Dim listItem As clsListItem
                Dim sdCurrSort As System.ComponentModel.SortDescription
                Dim i As Integer
                ' The loop adds the very same clsListItem objects to every combo, so a change made
                ' to one item object shows up in all six lists.
                For i = 0 To .Items.Count - 1
                    listItem = CType(.Items(i), clsListItem)

                    cboHeaderCenter.DisplayMemberPath = ResourceLoader.GetString(6669)
                    cboHeaderCenter.Items.Add(listItem)
                    cboHeaderRight.DisplayMemberPath = ResourceLoader.GetString(6669)
                    cboHeaderRight.Items.Add(listItem)
                    cboFooterLeft.DisplayMemberPath = ResourceLoader.GetString(6669)
                    cboFooterLeft.Items.Add(listItem)
                    cboFooterCenter.DisplayMemberPath = ResourceLoader.GetString(6669)
                    cboFooterCenter.Items.Add(listItem)
                    cboFooterRight.DisplayMemberPath = ResourceLoader.GetString(6669)
                    cboFooterRight.Items.Add(listItem)
                Next

                ' A single SortDescription on the display member path sorts each combo's view
                ' ascending by the shown text. The visible order therefore follows the current
                ' language, not the order in which items were added.
                sdCurrSort = New System.ComponentModel.SortDescription(ResourceLoader.GetString(6669), System.ComponentModel.ListSortDirection.Ascending)
                cboHeaderLeft.Items.SortDescriptions.Add(sdCurrSort)
                cboHeaderCenter.Items.SortDescriptions.Add(sdCurrSort)
                cboHeaderRight.Items.SortDescriptions.Add(sdCurrSort)
                cboFooterLeft.Items.SortDescriptions.Add(sdCurrSort)
                cboFooterCenter.Items.SortDescriptions.Add(sdCurrSort)
                cboFooterRight.Items.SortDescriptions.Add(sdCurrSort)
            End With

            ' Saved texts go into the editable combos before any handler is attached. These
            ' assignments therefore do not run HeaderTextChanged or FooterTextChanged, and they do
            ' not replace the stored IDs with the typed-text ID.
            Dim headerStrings As AddInModule.HeaderTexts = AddInModule.PrintSettings.HeaderFooterOptions.oHeaderStringsIn
            cboHeaderLeft.Text = headerStrings.oLeft.sText
            cboHeaderCenter.Text = headerStrings.oCenter.sText
            cboHeaderRight.Text = headerStrings.oRight.sText

            Dim footerStrings As AddInModule.FooterTexts = AddInModule.PrintSettings.HeaderFooterOptions.oFooterStringsIn
            cboFooterLeft.Text = footerStrings.oLeft.sText
            cboFooterCenter.Text = footerStrings.oCenter.sText
            cboFooterRight.Text = footerStrings.oRight.sText

            ' SelectionChanged catches picks from the drop-down list.
            AddHandler cboFooterCenter.SelectionChanged, AddressOf FooterTextChanged
            AddHandler cboFooterLeft.SelectionChanged, AddressOf FooterTextChanged
            AddHandler cboFooterRight.SelectionChanged, AddressOf FooterTextChanged
            AddHandler cboHeaderCenter.SelectionChanged, AddressOf HeaderTextChanged
            AddHandler cboHeaderLeft.SelectionChanged, AddressOf HeaderTextChanged
            AddHandler cboHeaderRight.SelectionChanged, AddressOf HeaderTextChanged

            ' The routed TextBoxBase.TextChangedEvent bubbles up from each combo's inner edit box
            ' and catches typing that SelectionChanged would miss. Both routes lead to the same
            ' handler.
            cboHeaderLeft.AddHandler(System.Windows.Controls.Primitives.TextBoxBase.TextChangedEvent, New System.Windows.Controls.TextChangedEventHandler(AddressOf HeaderTextChanged))
            cboHeaderCenter.AddHandler(System.Windows.Controls.Primitives.TextBoxBase.TextChangedEvent, New System.Windows.Controls.TextChangedEventHandler(AddressOf HeaderTextChanged))
            cboHeaderRight.AddHandler(System.Windows.Controls.Primitives.TextBoxBase.TextChangedEvent, New System.Windows.Controls.TextChangedEventHandler(AddressOf HeaderTextChanged))
            cboFooterLeft.AddHandler(System.Windows.Controls.Primitives.TextBoxBase.TextChangedEvent, New System.Windows.Controls.TextChangedEventHandler(AddressOf FooterTextChanged))
            cboFooterCenter.AddHandler(System.Windows.Controls.Primitives.TextBoxBase.TextChangedEvent, New System.Windows.Controls.TextChangedEventHandler(AddressOf FooterTextChanged))
            cboFooterRight.AddHandler(System.Windows.Controls.Primitives.TextBoxBase.TextChangedEvent, New System.Windows.Controls.TextChangedEventHandler(AddressOf FooterTextChanged))

            Me.cboHeaderLeft.Focus()

        Catch ex As Exception
            Call AddInModule.GeneralExceptionHandler(ex, sProcName)
        End Try
    End Sub

    ''' <summary>
    ''' Mirrors the four table-of-contents settings into checkboxes. The three sub-options are
    ''' enabled only when bOutputTOC is True, the same rule chkOutputTOC_Changed applies later.
    ''' There is no Try block here, so errors go to the caller.
    ''' </summary>
    Private Sub LoadTocOptions()
        AddInModule.ControlBinder.Localize(Me, New Object() {chkOutputTOC, chkTocIncludeMethods, chkTocIncludeProperties, chkTOCSortMethodsAndProperties})
        chkOutputTOC.IsChecked = AddInModule.PrintSettings.PrintMethodOptions.bOutputTOC
        chkTocIncludeMethods.IsChecked = AddInModule.PrintSettings.PrintMethodOptions.bTOCIncludeMethods
        chkTocIncludeProperties.IsChecked = AddInModule.PrintSettings.PrintMethodOptions.bTOCIncludeProperties
        chkTOCSortMethodsAndProperties.IsChecked = AddInModule.PrintSettings.PrintMethodOptions.bTOCSortMethodsAndPropertiesAlphabetically

        chkTocIncludeMethods.IsEnabled = AddInModule.PrintSettings.PrintMethodOptions.bOutputTOC
        chkTocIncludeProperties.IsEnabled = AddInModule.PrintSettings.PrintMethodOptions.bOutputTOC
        chkTOCSortMethodsAndProperties.IsEnabled = AddInModule.PrintSettings.PrintMethodOptions.bOutputTOC

        ' Checked and Unchecked both go to one handler per box, and that handler reads IsChecked,
        ' so it covers both directions. The handlers are attached after IsChecked is set, so
        ' loading does not write back.
        AddHandler chkOutputTOC.Checked, AddressOf chkOutputTOC_Changed
        AddHandler chkOutputTOC.Unchecked, AddressOf chkOutputTOC_Changed
        AddHandler chkTocIncludeMethods.Checked, AddressOf chkTOCIncludeMethods_Changed
        AddHandler chkTocIncludeMethods.Unchecked, AddressOf chkTOCIncludeMethods_Changed
        AddHandler chkTocIncludeProperties.Checked, AddressOf chkTOCIncludeProperties_Changed
        AddHandler chkTocIncludeProperties.Unchecked, AddressOf chkTOCIncludeProperties_Changed
        AddHandler chkTOCSortMethodsAndProperties.Checked, AddressOf chkTOCSortMethodsAndProperties_Changed
        AddHandler chkTOCSortMethodsAndProperties.Unchecked, AddressOf chkTOCSortMethodsAndProperties_Changed

        Me.chkOutputTOC.Focus()

    End Sub

    ''' <summary>
    ''' Stores the TOC switch and enables or disables the three dependent boxes to match. Their
    ''' checked states and stored flags are left as they are, so turning the switch back on restores
    ''' the earlier choices.
    ''' </summary>
    Private Sub chkOutputTOC_Changed(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs)
        Dim sProcName As String = ""
        If Not AddInModule.SuppressOptionEvents Then
            Try
                ' IsChecked is a Nullable(Of Boolean). If it were Nothing, .Value would throw
                ' InvalidOperationException, which goes to GeneralExceptionHandler and leaves the
                ' setting unchanged.
                AddInModule.PrintSettings.PrintMethodOptions.bOutputTOC = chkOutputTOC.IsChecked.Value
                chkTocIncludeMethods.IsEnabled = AddInModule.PrintSettings.PrintMethodOptions.bOutputTOC
                chkTocIncludeProperties.IsEnabled = AddInModule.PrintSettings.PrintMethodOptions.bOutputTOC
                chkTOCSortMethodsAndProperties.IsEnabled = AddInModule.PrintSettings.PrintMethodOptions.bOutputTOC
            Catch err As Exception
                Call AddInModule.GeneralExceptionHandler(err, sProcName)
            End Try
        End If
    End Sub

    ''' <summary>
    ''' Copies the include-methods box into PrintMethodOptions. The flag stays stored even while
    ''' chkOutputTOC has the box disabled.
    ''' </summary>
    Private Sub chkTOCIncludeMethods_Changed(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs)
        Dim sProcName As String = ""
        If Not AddInModule.SuppressOptionEvents Then
            Try
                AddInModule.PrintSettings.PrintMethodOptions.bTOCIncludeMethods = chkTocIncludeMethods.IsChecked.Value
            Catch err As Exception
                Call AddInModule.GeneralExceptionHandler(err, sProcName)
            End Try
        End If
    End Sub

    ''' <summary>
    ''' Copies the include-properties box into PrintMethodOptions, with the same null and error
    ''' handling as the other checkbox handlers.
    ''' </summary>
    Private Sub chkTOCIncludeProperties_Changed(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs)
        Dim sProcName As String = ""
        If Not AddInModule.SuppressOptionEvents Then
            Try
                AddInModule.PrintSettings.PrintMethodOptions.bTOCIncludeProperties = chkTocIncludeProperties.IsChecked.Value
            Catch err As Exception
                Call AddInModule.GeneralExceptionHandler(err, sProcName)
            End Try
        End If
    End Sub

    ''' <summary>
    ''' Stores whether table-of-contents methods and properties are sorted alphabetically. The value
    ''' is kept even when the box is disabled.
    ''' </summary>
    Private Sub chkTOCSortMethodsAndProperties_Changed(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs)
        Dim sProcName As String = ""
        If Not AddInModule.SuppressOptionEvents Then
            Try
                AddInModule.PrintSettings.PrintMethodOptions.bTOCSortMethodsAndPropertiesAlphabetically = chkTOCSortMethodsAndProperties.IsChecked.Value
            Catch err As Exception
                Call AddInModule.GeneralExceptionHandler(err, sProcName)
            End Try
        End If
    End Sub

    ''' <summary>
    ''' Lets the user pick a watermark image file. The setting and the filename box change only when
    ''' the dialog returns OK, so Cancel keeps the previous file name. This handler does not check
    ''' SuppressOptionEvents.
    ''' </summary>
    Private Sub btnBrowseWatermark_Click(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs)
        Dim sProcName As String = ""
        ' sWatermarkDirectory is only passed to the logger. It does not set the dialog's starting
        ' folder.
        Dim sWatermarkDirectory As String = ResourceLoader.GetString(48852)

        Try
            AddInModule.Logger.Log(ResourceLoader.GetString(24970), sWatermarkDirectory, "")
            Dim ofdTemp As New System.Windows.Forms.OpenFileDialog
            With ofdTemp
                .ReadOnlyChecked = True
                .Filter = AddInModule.ControlBinder.Localize(AddInModule.CommandId.PrintOptions, ResourceLoader.GetString(48901))
                ' FilterIndex is 1-based, so 2 preselects the second description and pattern pair
                ' in the localized filter string.
                .FilterIndex = 2
                .Title = AddInModule.ControlBinder.Localize(AddInModule.CommandId.PrintOptions, ResourceLoader.GetString(48942))
                .FileName = ""
                ' RestoreDirectory makes the dialog restore the process current directory when it
                ' closes, so browsing does not change where relative paths resolve.
                .RestoreDirectory = True
                If .ShowDialog() = System.Windows.Forms.DialogResult.OK Then
                    AddInModule.PrintSettings.WatermarkOptions.sImageFileName = .FileName
                    Me.txtWatermarkFilename.Text = .FileName
                End If
            End With
        Catch err As Exception
            Call AddInModule.GeneralExceptionHandler(err, sProcName)
        End Try
    End Sub

    ''' <summary>
    ''' Stores the watermark switch and enables the label, filename box and browse button only while
    ''' it is on. The stored image file name is kept when the switch is turned off.
    ''' </summary>
    Private Sub chkOutputWatermark_Changed(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs)
        Dim sProcName As String = ""
        If Not AddInModule.SuppressOptionEvents Then
            Try
                AddInModule.PrintSettings.WatermarkOptions.bOutputWatermark = chkOutputWatermark.IsChecked.Value
                lblWatermarkFilename.IsEnabled = AddInModule.PrintSettings.WatermarkOptions.bOutputWatermark
                txtWatermarkFilename.IsEnabled = AddInModule.PrintSettings.WatermarkOptions.bOutputWatermark
                btnBrowseWatermarkFilename.IsEnabled = AddInModule.PrintSettings.WatermarkOptions.bOutputWatermark

            Catch err As Exception
                Call AddInModule.GeneralExceptionHandler(err, sProcName)
            End Try
        End If
    End Sub

    ''' <summary>
    ''' Fills the watermark page from settings, using the same enabled rule as
    ''' chkOutputWatermark_Changed. The handlers are attached only after the values are set, so
    ''' loading writes nothing back.
    ''' </summary>
    Private Sub LoadWatermarkOptions()
        AddInModule.ControlBinder.Localize(Me, New Object() {chkOutputWatermark, lblWatermarkFilename})

        Me.lblWatermarkFilename.IsEnabled = AddInModule.PrintSettings.WatermarkOptions.bOutputWatermark
        txtWatermarkFilename.Text = AddInModule.PrintSettings.WatermarkOptions.sImageFileName
        Me.chkOutputWatermark.IsChecked = AddInModule.PrintSettings.WatermarkOptions.bOutputWatermark

        txtWatermarkFilename.IsEnabled = AddInModule.PrintSettings.WatermarkOptions.bOutputWatermark
        btnBrowseWatermarkFilename.IsEnabled = AddInModule.PrintSettings.WatermarkOptions.bOutputWatermark

        AddHandler chkOutputWatermark.Checked, AddressOf chkOutputWatermark_Changed
        AddHandler chkOutputWatermark.Unchecked, AddressOf chkOutputWatermark_Changed
        AddHandler btnBrowseWatermarkFilename.Click, AddressOf btnBrowseWatermark_Click
        Me.chkOutputWatermark.Focus()
    End Sub

    ''' <summary>
    ''' Queues InitializeState on the window's dispatcher and returns at once. The refresh runs
    ''' later on the UI thread, so callers cannot assume the controls are refreshed when this
    ''' returns. Dispatcher.BeginInvoke may be called from any thread.
    ''' </summary>
    Public Sub QueueRefresh()

        Dim op As System.Windows.Threading.DispatcherOperation
        op = Dispatcher.BeginInvoke(New VoidAction(AddressOf InitializeState))
        Return
    End Sub

    ''' <summary>
    ''' Creates a new preview control and sets it up as a viewer with print and save turned off and
    ''' no document loaded. It then hosts the control in grdPrintPreview. Each call adds another
    ''' host to the grid.
    ''' </summary>
    Private Sub BuildPrintPreview()
        Dim wfhS1PreviewHost As New System.Windows.Forms.Integration.WindowsFormsHost

        Me.S1PrintPreviewControl = New BelveNex.PrintPreview.S1PrintPreviewControl
        With Me.S1PrintPreviewControl
            .AllowPrint = False
            .AllowSave = False
            .BorderStyle = System.Windows.Forms.BorderStyle.None
            .ColorMode = False
            ' All document sources start as Nothing, so the control opens empty until a document
            ' is assigned to it.
            .Document = Nothing
            .ExportDirectory = Nothing
            .ExportFileName = Nothing
            .Landscape = False
            .Name = ResourceLoader.GetString(24333)
            .NavigationPanel = True
            .PaperKInd = System.Drawing.Printing.PaperKind.Custom
            .PrintDocument = Nothing
            .S1MultiDocument = Nothing
            .ShowToolBars = True
            .ZoomFactor = 0.31678357716951897R
            .ZoomMode = CType(3, C1.Win.C1Preview.ZoomModeEnum)
            .AvailablePreviewActions = CType(40894496, C1.Win.C1Preview.C1PreviewActionFlags)
            .ShowNavigationPanel = False
            .ShowPrintableArea = False
            .Padding = New System.Windows.Forms.Padding(0, 0, 0, 0)

            ' A Windows Forms control cannot be placed directly in a WPF panel, so the
            ' WindowsFormsHost wraps it, and the host becomes a child of grdPrintPreview.
            wfhS1PreviewHost.Child = Me.S1PrintPreviewControl
            grdPrintPreview.Children.Add(wfhS1PreviewHost)

        End With

    End Sub

End Class
End Namespace
