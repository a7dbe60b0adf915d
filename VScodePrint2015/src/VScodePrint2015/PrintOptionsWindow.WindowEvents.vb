' Connects the print options window's loading, combo selections and buttons to the option store
' reached through AddInModule.ActiveCommandHandler. On load, the output-device and
' preview-language combos are filled while AddInModule.SuppressOptionEvents is set, so filling
' them writes nothing back. The preview is then built and the stored values are selected with the
' guard off, so the selection handlers can store them and call QueueRefresh. Done keeps the edited
' options, and Cancel reloads a snapshot from a temporary file and reapplies it. Save As goes
' through SaveOptions. Restore opens a separate window, then clears every per-section loaded flag
' so each section refills from the restored values.
Imports System.ComponentModel
Imports System.IO
Imports System.Windows
Imports Microsoft.VisualBasic.CallType
Imports MyCustomControls
Imports System.Windows.Controls
Imports Support

Namespace VScodePrint2015
Partial Friend Class PrintOptionsWindow

    ''' <summary>
    ''' Declaring the window and its controls WithEvents lets Handles clauses in this class attach
    ''' to their events, as the Loaded and Closing handlers below do.
    ''' </summary>
    Friend WithEvents winOptions As PrintOptionsWindow
    Friend WithEvents ucWindowTitle As AboutPanel
    Friend WithEvents btnSaveAs As System.Windows.Controls.Button
    Friend WithEvents btnRestore As System.Windows.Controls.Button
    Friend WithEvents btnDone As System.Windows.Controls.Button
    Friend WithEvents btnCancel As System.Windows.Controls.Button
    Friend WithEvents expanderGrid As System.Windows.Controls.Grid
    Friend WithEvents lblExpanderTitle As System.Windows.Controls.Label
    Friend WithEvents spExpanderContainer As System.Windows.Controls.DockPanel
    Friend WithEvents svMain As System.Windows.Controls.ScrollViewer
    Friend WithEvents expParent As System.Windows.Controls.Grid
    Friend WithEvents expAlternativeLineColor As System.Windows.Controls.Expander
    Friend WithEvents chkUseAlternativeLineColors As System.Windows.Controls.CheckBox
    Friend WithEvents lblAlternativeLineBackgroundColor As System.Windows.Controls.Label
    Friend WithEvents clrAlternativeLineColor As ucWpxColorPicker
    Friend WithEvents lblTransparency As System.Windows.Controls.Label
    Friend WithEvents txtAlternativeLineColorAlphaBlend As ucWpfNumericUpDown
    Friend WithEvents btnAlternativeLineColorDefault As System.Windows.Controls.Button
    Friend WithEvents expBitmaps As System.Windows.Controls.Expander
    Friend WithEvents chkOutputBitmaps As System.Windows.Controls.CheckBox
    Friend WithEvents lblBitmapsFoldername As System.Windows.Controls.Label
    Friend WithEvents btnBrowseBitmaps As System.Windows.Controls.Button
    Friend WithEvents txtBitmapsFolderName As System.Windows.Controls.TextBox
    Friend WithEvents lblAlignment As System.Windows.Controls.Label
    Friend WithEvents rbtnBitmapsAlignmentLeft As System.Windows.Controls.RadioButton
    Friend WithEvents rbtnBitmapsAlignmentCenter As System.Windows.Controls.RadioButton
    Friend WithEvents rbtnBitmapsAlignmentRight As System.Windows.Controls.RadioButton
    Friend WithEvents expConnectingLines As System.Windows.Controls.Expander
    Friend WithEvents chkDrawConnectingLines As System.Windows.Controls.CheckBox
    Friend WithEvents lblConnectingLinesThickness As System.Windows.Controls.Label
    Friend WithEvents cboConnectingLinesThickness As System.Windows.Controls.ComboBox
    Friend WithEvents lblConnectingLinesColor As System.Windows.Controls.Label
    Friend WithEvents clrConnectingLines As ucWpxColorPicker
    Friend WithEvents expCoversheet As System.Windows.Controls.Expander
    Friend WithEvents ChkOutputCoversheet As System.Windows.Controls.CheckBox
    Friend WithEvents lblCoversheetFilename As System.Windows.Controls.Label
    Friend WithEvents btnBrowseCoversheetFilename As System.Windows.Controls.Button
    Friend WithEvents txtCoversheetFilename As System.Windows.Controls.TextBox
    Friend WithEvents expDividers As System.Windows.Controls.Expander
    Friend WithEvents lblDividerItem As System.Windows.Controls.Label
    Friend WithEvents lstDividerItem As System.Windows.Controls.ListBox
    Friend WithEvents lblDividerKind As System.Windows.Controls.Label
    Friend WithEvents rbtnDividerKindNone As System.Windows.Controls.RadioButton
    Friend WithEvents rbtnDividerKindPageBreak As System.Windows.Controls.RadioButton
    Friend WithEvents rbtnDividerKindDrawLine As System.Windows.Controls.RadioButton
    Friend WithEvents pnlDividerLine As System.Windows.Controls.StackPanel
    Friend WithEvents lblDivideLineThickeness As System.Windows.Controls.Label
    Friend WithEvents cboDividerLineThickness As System.Windows.Controls.ComboBox
    Friend WithEvents lblDividerLineColor As System.Windows.Controls.Label
    Friend WithEvents clrDividerLineColor As ucWpxColorPicker
    Friend WithEvents chkKeepProcedureCodesLineTogether As System.Windows.Controls.CheckBox
    Friend WithEvents expExcludeFilesAndFolders As System.Windows.Controls.Expander
    Friend WithEvents lblExcludeFilesAndFolders As System.Windows.Controls.Label
    Friend WithEvents txtExcludeFilesAndFolders As System.Windows.Controls.TextBox
    Friend WithEvents tbExcludeFilesAndFolders As System.Windows.Controls.TextBlock
    Friend WithEvents expFontsAndColors As System.Windows.Controls.Expander
    Friend WithEvents lblColorUsing As System.Windows.Controls.Label

#Region "Methods Primes"

#Region "methods for combos recuperate "

    ''' <summary>
    ''' charge le contenu du combo cboOutputDevices
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub PopulateOutputDevices()
        ' Printers returns a Visual Basic Collection, which is indexed from 1, so the loop below
        ' runs from 1 to Count rather than from 0.
        Dim myPrinters As Collection

        Dim i As Integer

        myPrinters = Printers

        ' Clearing first keeps a second call from adding each printer twice; win_Loaded calls this
        ' under SuppressOptionEvents so the clear does not fire the device selection handler.
        cboOutputDevices.Items.Clear()

        For i = 1 To myPrinters.Count
            cboOutputDevices.Items.Add(myPrinters(i))

        Next i

    End Sub

    ''' <summary>
    ''' charge le contenu du combo cboPreviewLanguage
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub PopulatePreviewLanguages()

        Dim cbo As ComboBox = cboPreviewLanguage
        Dim item As ComboItem

        cbo.Items.Clear()
        ' Each item pairs a localized caption with a language code as a string, and the captions
        ' appear in the order added. SelectPreviewLanguage matches on that code, while the Select
        ' Case below picks by position.
        item = New ComboItem(ResourceLoader.GetString(15786), "0")
        cbo.Items.Add(item)
        item = New ComboItem(ResourceLoader.GetString(15900), "1")
        cbo.Items.Add(item)

        item = New ComboItem(ResourceLoader.GetString(58505), "5")
        cbo.Items.Add(item)
        item = New ComboItem(ResourceLoader.GetString(58518), "8")
        cbo.Items.Add(item)
        item = New ComboItem(ResourceLoader.GetString(15619), "3")
        cbo.Items.Add(item)
        item = New ComboItem(ResourceLoader.GetString(15686), "7")
        cbo.Items.Add(item)
        item = New ComboItem(ResourceLoader.GetString(15734), "6")
        cbo.Items.Add(item)
        item = New ComboItem(ResourceLoader.GetString(18809), "2")
        cbo.Items.Add(item)

        ' SelectedIndex is chosen by position, so each index here must match the order of the adds
        ' above; reordering the items means changing these numbers too. A stored language with no
        ' Case leaves the index unset, which after the clear is no selection.
        Select Case AddInModule.ActiveCommandHandler.IntfOptionsPreview.IntfExportLanguage
            Case ParseContext.ContextStyle.VbNet
                cbo.SelectedIndex = 0
            Case ParseContext.ContextStyle.PHP
                cbo.SelectedIndex = 1
            Case ParseContext.ContextStyle.Python
                cbo.SelectedIndex = 2
            Case ParseContext.ContextStyle.TypeScript
                cbo.SelectedIndex = 3
            Case ParseContext.ContextStyle.CPlusCPlus
                cbo.SelectedIndex = 4
            Case ParseContext.ContextStyle.CSharp
                cbo.SelectedIndex = 5
            Case ParseContext.ContextStyle.JavaScript
                cbo.SelectedIndex = 6
            Case ParseContext.ContextStyle.PlainText
                cbo.SelectedIndex = 7
        End Select

    End Sub

#End Region

#Region "méthodes pour combos positionne"

    ''' <summary>
    ''' positionne cboOutputDevices
    ''' </summary>
    ''' <param name="s">item à positionner</param>
    ''' <remarks></remarks>
    Private Sub SelectOutputDevice(s As String)

        ' Selection is by value, so this only takes effect when the string equals one of the
        ' printer names added by PopulateOutputDevices.
        cboOutputDevices.SelectedItem = s

    End Sub

    ''' <summary>
    ''' positionne le cboPreviewLanguage
    ''' </summary>
    ''' <param name="language">langage à positionner</param>
    ''' <remarks></remarks>
    Private Sub SelectPreviewLanguage(language As ParseContext.ContextStyle)

        Dim i As Integer
        Dim item As ComboItem

        ' Compares each item's numeric code with the enum value. For example, a language with
        ' value 5 matches the item coded "5" and the loop exits with i = 2.
        For i = 0 To cboPreviewLanguage.Items.Count - 1
            item = CType(cboPreviewLanguage.Items(i), ComboItem)
            If CDbl(item.Value) = language Then
                Exit For
            End If
        Next i

        ' When nothing matches, the For loop ends with i equal to Count, so the first item is
        ' chosen instead; an empty list leaves i at 0 and the next line selects nothing.
        If i = cboPreviewLanguage.Items.Count Then i = 0
        If cboPreviewLanguage.Items.Count > 0 Then cboPreviewLanguage.SelectedIndex = i

    End Sub

#End Region

#End Region

#Region "Routines Evenements"

    Private Sub cboPreviewLanguage_SelectionChanged(sender As Object, e As SelectionChangedEventArgs) Handles cboPreviewLanguage.SelectionChanged

        Dim cFuncName As String = ""

        ' SuppressOptionEvents works as a guard. While it is set, selection changes made from code are
        ' ignored. It is set during the update so the change made here is not handled a second
        ' time.
        If Not AddInModule.SuppressOptionEvents Then

            Try
                Dim selectedItem As ComboItem
                selectedItem = cboPreviewLanguage.SelectedItem
                ' The flag is raised before the option is written so that changes QueueRefresh may
                ' make to the options window do not come back through the option handlers.
                AddInModule.SuppressOptionEvents = True

                Dim language As ParseContext.ContextStyle
                ' The item's string code is converted to the enum, the reverse of the comparison
                ' in SelectPreviewLanguage.
                language = CInt(selectedItem.Value)
                AddInModule.ActiveCommandHandler.IntfOptionsPreview.IntfExportLanguage = language
                QueueRefresh()
                AddInModule.SuppressOptionEvents = False

            Catch ex As Exception
                AddInModule.ShowError(ex, cFuncName)

            End Try
        End If

    End Sub

    Private Sub cboOutputDevices_SelectionChanged(sender As Object, e As SelectionChangedEventArgs) Handles cboOutputDevices.SelectionChanged

        ' Ignores selection changes made while the combos are being filled or reset from code.
        If AddInModule.SuppressOptionEvents Then
            Exit Sub
        End If

        AddInModule.ActiveCommandHandler.IntfOptionsOutput.OptionsSelectedDevice = cboOutputDevices.SelectedItem.ToString
        ' Selects the stored device name again so the combo shows the value just saved to the
        ' options.
        SelectOutputDevice(AddInModule.ActiveCommandHandler.IntfOptionsOutput.OptionsSelectedDevice)
        QueueRefresh()

    End Sub

    ''' <summary>
    ''' initie la feuille à son ouverture
    ''' </summary>
    ''' <param name="sender">Objet WinOptions</param>
    ''' <param name="e">Evenements RoutedEventsArgs</param>
    ''' <remarks></remarks>

    Private Sub win_Loaded(sender As Object, e As RoutedEventArgs) Handles Me.Loaded

        Dim cFuncName As String = ""

        Try

            ' Clears the preview-building flag before BuildPrintPreview runs, so a new build is
            ' not taken as one already in progress.
            _isBuildingPreview = False

            ' Both combos are cleared and refilled here; with the guard set, those changes do not
            ' write partial values into the options.
            AddInModule.SuppressOptionEvents = True

            PopulateOutputDevices()
            PopulatePreviewLanguages()

            AddInModule.SuppressOptionEvents = False

            ' The preview is built after the combos are filled and before the stored values are
            ' selected.
            BuildPrintPreview()

            ' These selections happen with the guard off, so any change of selection runs the
            ' handlers above, which store the value and queue a refresh. The device name is
            ' trimmed so it can equal a printer name exactly.
            SelectOutputDevice(Trim(AddInModule.ActiveCommandHandler.IntfOptionsOutput.OptionsSelectedDevice))
            SelectPreviewLanguage(AddInModule.ActiveCommandHandler.IntfOptionsPreview.IntfExportLanguage)

            QueueRefresh()
            ' Focus goes to the first expander so keyboard input starts in the options list.
            expAlternativeLineColor.Focus()

        Catch ex As Exception
            AddInModule.ShowError(ex, cFuncName)
        End Try

    End Sub
    ''' <summary>
    ''' actions quand on quitte la Feuille
    ''' annule la modeless
    ''' </summary>
    ''' <param name="sender">objet van WinOptions</param>
    ''' <param name="e">Evenements de type ComponentModel.CancelEventArgs</param>
    ''' <remarks></remarks>
    Private Sub winOptions_Closing(sender As Object, e As CancelEventArgs) Handles Me.Closing
        ' This runs on every close. A close without a result, such as the title-bar button, sets it
        ' to True; Cancel keeps its False.
        If Not DialogResult.HasValue Then DialogResult = True
    End Sub

#Region "btn Click"
    Private Sub btnDone_Click(sender As Object, e As RoutedEventArgs)
        ' A True result marks the edits as kept; Closing leaves an existing result unchanged.
        DialogResult = True
        Me.Close()
    End Sub

    Private Sub btnCancel_Click(sender As Object, e As RoutedEventArgs)
        ' DiscardChanges sets DialogResult to False, which Closing keeps, so the caller sees the
        ' dialog as cancelled.
        DiscardChanges()
        Me.Close()

    End Sub

    Private Sub btnSaveAsOptions_Click(sender As Object, ByVal e As RoutedEventArgs)
        SaveOptionsAs()
        ' Marking the routed event handled stops it from bubbling to parent elements.
        e.Handled = True
    End Sub

    Private Sub btnRestoreOptions_Click(sender As Object, ByVal e As RoutedEventArgs)
        RestoreDefaultOptions()
        e.Handled = True
    End Sub

#End Region

#End Region

#Region "Methods Secondes"

    ''' <summary>
    ''' bouton set default options
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub SaveAsDefaultOptions()

        Dim cFuncName As String = ""

        Try

            ' Logs the start of the save through the shared progress item before the buttons are
            ' locked.
            AddInModule.ProgressItem.Log(ResourceLoader.GetString(24970), ResourceLoader.GetString(33218), "")

            ' Done and Cancel are disabled and the wait cursor shown while SaveOptions runs, so
            ' the window cannot close during the save; they are enabled again once it returns.
            btnCancel.IsEnabled = False
            btnDone.IsEnabled = False
            Cursor = System.Windows.Input.Cursors.Wait

            AddInModule.ActiveCommandHandler.SaveOptions(ResourceLoader.GetString(58525), "")

            ' Setting Cursor to Nothing returns the window to its inherited cursor.
            Cursor = Nothing
            btnCancel.IsEnabled = True
            btnDone.IsEnabled = True

        Catch ex As Exception

            AddInModule.ShowError(ex, cFuncName)

        End Try

    End Sub

    ''' <summary>
    ''' sauvegarde des options sous un nom spécifique
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub SaveOptionsAs()

        Dim cFuncName As String = ""
        Dim fileName As String = ""

        Try

            AddInModule.ProgressItem.Log(ResourceLoader.GetString(24970), ResourceLoader.GetString(33218), "")

            Dim cdg As New System.Windows.Forms.SaveFileDialog
            With cdg
                .Filter = ResourceLoader.GetString(58568)
                ' FilterIndex is 1-based, so this preselects the second filter pair in the filter
                ' string.
                .FilterIndex = 2
                .DefaultExt = ResourceLoader.GetString(58663)
                .CheckPathExists = True
                .FileName = ResourceLoader.GetString(6777)
                ' SaveOptions is called only when the user confirms a name; cancelling the dialog
                ' saves nothing.
                If .ShowDialog() = System.Windows.Forms.DialogResult.OK Then
                    fileName = .FileName
                    AddInModule.ActiveCommandHandler.SaveOptions(ResourceLoader.GetString(58670), fileName)
                End If
            End With

        Catch ex As Exception
            AddInModule.ShowError(ex, cFuncName)
        End Try

    End Sub

    ''' <summary>
    ''' SUBB Pour le bouton Cancel d'annulation des modifications
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub DiscardChanges()

        ' The snapshot file lives in the user's temp folder, named from the assembly name plus a
        ' fixed suffix, so its path stays the same for this add-in.
        Dim tempApplicationPath = Path.Combine(Path.GetTempPath(), My.Application.Info.AssemblyName & ResourceLoader.GetString(19489))
        btnCancel.IsEnabled = False
        btnDone.IsEnabled = False
        Dim serializer As New XmlAttributeStore
        ' Reads the snapshot back into the live options object from GetOptions, overwriting the
        ' edits made in this window, and ApplyOptions then applies the restored values.
        serializer.Deserialize(tempApplicationPath, AddInModule.GetOptions())
        serializer = Nothing
        AddInModule.ActiveCommandHandler.ApplyOptions()
        Cursor = System.Windows.Input.Cursors.None

        ' Setting a False result marks the window as cancelled; Closing does not override a result
        ' that is already set.
        DialogResult = False

    End Sub

    Private Sub RestoreDefaultOptions()

        Dim oRestoreForm As New RestoreOptionsWindow
        ' The restore window is modal, so the code below runs only after it closes.
        oRestoreForm.ShowDialog()

        ' Partie que joue uniquement si les options sont restaurees
        If (oRestoreForm.DialogResult.HasValue AndAlso oRestoreForm.DialogResult.Value) Then

            ' ApplyOptions is applied first so the restored values are in place before any section
            ' reloads.
            AddInModule.ActiveCommandHandler.ApplyOptions()

            AddInModule.SuppressOptionEvents = True

            'collapse all and expand the active expander
            _alternativeLineColorsLoaded = False
            _bitmapsLoaded = False
            _connectingLinesLoaded = False
            _suppressEvents = False
            _coversheetLoaded = False
            _dividersLoaded = False
            _excludeFilesLoaded = False
            _fontsAndColorsLoaded = False
            _generalLoaded = False
            _indexLoaded = False
            _lineNumbersLoaded = False
            _pageHeaderFooterLoaded = False
            _pageLayoutLoaded = False
            _tocLoaded = False
            _watermarkLoaded = False

            If _activeExpander IsNot Nothing Then
                Dim activeExpander As Expander = _activeExpander
                Dim parentPanel As Object = activeExpander.Parent
                ' The collection is read late-bound by a property name taken from resources. Each
                ' expander that is open is collapsed and expanded again, which raises its
                ' Collapsed and Expanded events so it is shown again with the cleared flags.
                For Each exp As Expander In CallByName(parentPanel, ResourceLoader.GetString(58473), CallType.Get)
                    If exp.IsExpanded Then
                        exp.IsExpanded = False
                        exp.IsExpanded = True
                    End If
                Next
            End If

            ' Events are enabled again only after the open sections have been refilled, so
            ' refilling them does not count as user edits.
            AddInModule.SuppressOptionEvents = False

            QueueRefresh()

            AddInModule.ShowMessage(ResourceLoader.GetString(58719), ResourceLoader.GetString(58728), MsgBoxStyle.Information)

        End If


        ' The restore window is closed and released whether or not the options were restored.
        oRestoreForm.Close()
        oRestoreForm = Nothing
    End Sub

#End Region

End Class

End Namespace
