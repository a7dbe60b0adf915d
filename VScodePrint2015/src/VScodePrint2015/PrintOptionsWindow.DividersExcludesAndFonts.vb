' Edits the print options behind three parts of the options window: how each kind of document
' division is marked (nothing, a page break or a drawn line with its thickness and colour), which
' files and folders are left out of printing, and the font and colours of each display item.
' InitializeDividerTab, InitializeExcludeBox and InitializeColorTab first fill their controls from
' AddInModule.ActiveCommandHandler and only then attach their change handlers with AddHandler.
' Most handlers return at once while AddInModule.SuppressOptionEvents is True. Otherwise they
' write the control's value into the active command handler's options and usually call
' QueueRefresh. RebuildDisplayItems fills the display-item list and _fontItemKeys together from
' the current font items, and the font name and size handlers use both.
Option Explicit On
Option Infer Off

Imports System.ComponentModel
Imports BelveNex.PrintPreview
Imports Support

Namespace VScodePrint2015
Partial Friend Class PrintOptionsWindow

    ''' <summary>
    ''' True while ShowDividerSettings puts a divider's stored settings on the controls.
    ''' </summary>
    Private m_ShowingDividerSettings As Boolean

#Region "Divider line events"

    ''' <summary>
    ''' Reads the thickness from the chosen ColorEntry and stores it in DividerLines.LineItem. When
    ''' a divider row is selected, it also stores it in that divider's DividerDisplay entry, and
    ''' only then is a refresh queued.
    ''' </summary>
    Private Sub cboDividerLineThickness_SelectionChanged(sender As Object, e As System.Windows.Controls.SelectionChangedEventArgs)

        Dim strProcName As String

        strProcName = ""

        ' While AddInModule.SuppressOptionEvents is True, this handler changes no option; the other
        ' handlers here check it the same way.
        If AddInModule.SuppressOptionEvents Then
            Exit Sub
        End If

        Try
            Dim cbo As System.Windows.Controls.ComboBox
            Dim oData As ColorEntry
            Dim intThickness As Integer
            Dim oItem As ComboItem

            cbo = CType(sender, System.Windows.Controls.ComboBox)

            ' If the combo has no selected item, reading Thickness below throws, and the Catch
            ' passes the error to FireErr.
            oData = CType(cbo.SelectedItem, ColorEntry)

            intThickness = CInt(oData.Thickness)

            ' This is written before the divider-row check, so this line item changes even when no
            ' divider row is selected.
            AddInModule.ActiveCommandHandler.DividerLines.LineItem.LineThickness = CShort(intThickness)

            If Me.lstDividerItem.SelectedItem IsNot Nothing Then
                oItem = CType(Me.lstDividerItem.SelectedItem, ComboItem)
                ' The row's Value is the DocumentKind number, stored as text by
                ' InitializeDividerTab and used here as the DividerDisplay index.
                AddInModule.ActiveCommandHandler.DividerDisplay(CInt(oItem.Value)).LineItem.LineThickness = CShort(intThickness)

                QueueRefresh()
            End If

        Catch ex As Exception
            AddInModule.FireErr(ex, strProcName)
        End Try

    End Sub


    ' set color of divider line in options
    Private Sub OnDividerColorChanged(ByVal color As System.Drawing.Color)

        Dim strProcName As String

        strProcName = ""

        ' InitializeDividerTab hooks this to clrDividerLineColor.ColorChanged. The new colour goes
        ' only to the selected divider's line item, and nothing happens when no row is selected.
        If AddInModule.SuppressOptionEvents Then
            Exit Sub
        End If

        Try
            If Me.lstDividerItem.SelectedItem IsNot Nothing Then
                Dim oItem As ComboItem

                oItem = CType(Me.lstDividerItem.SelectedItem, ComboItem)
                AddInModule.ActiveCommandHandler.DividerDisplay(CInt(oItem.Value)).LineItem.LineColor = color
                ' RefreshThicknessOptions reads the colour stored on the previous line, so it must
                ' come after that assignment for the six sample brushes to show the new colour.
                RefreshThicknessOptions()
                QueueRefresh()
            End If

        Catch ex As Exception
            AddInModule.FireErr(ex, strProcName)
        End Try

    End Sub


    'item !!
    Private Sub lstDividerItem_SelectionChanged(ByVal sender As Object, ByVal e As EventArgs)
        If AddInModule.SuppressOptionEvents Then
            Exit Sub
        End If

        Dim oDividerItem As ComboItem

        ' Shows the stored kind, thickness and colour of the newly selected divider. The row's
        ' Value is the DocumentKind number as text, turned back into the enum through CInt.
        oDividerItem = DirectCast(Me.lstDividerItem.SelectedItem, ComboItem)
        ShowDividerSettings(CType(CInt(oDividerItem.Value), AddInModule.DocumentKind))
    End Sub

    ' set the style
    Private Sub rbtnDividerKind_Changed(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs)

        Dim strProcName As String

        strProcName = ""

        If AddInModule.SuppressOptionEvents Then
            Exit Sub
        End If

        ' This handler is attached to the Checked event of all three radio buttons. It ignores
        ' sender and reads which button is now checked. If none is checked, Kind keeps its old
        ' value.
        Try
            Dim iDivider As AddInModule.DocumentKind
            Dim oDividerItem As ComboItem

            oDividerItem = DirectCast(Me.lstDividerItem.SelectedItem, ComboItem)
            iDivider = CType(CInt(oDividerItem.Value), AddInModule.DocumentKind)

            If Me.rbtnDividerKindNone.IsChecked Then
                AddInModule.ActiveCommandHandler.DividerDisplay(iDivider).Kind = AddInModule.DividerKind.DivideHeadingKindNone
            ElseIf Me.rbtnDividerKindDrawLine.IsChecked Then
                AddInModule.ActiveCommandHandler.DividerDisplay(iDivider).Kind = AddInModule.DividerKind.DrawLine
            ElseIf Me.rbtnDividerKindPageBreak.IsChecked Then
                AddInModule.ActiveCommandHandler.DividerDisplay(iDivider).Kind = AddInModule.DividerKind.PageBreak
            End If

            ' The line panel is collapsed first and shown again only for DrawLine, so choosing
            ' PageBreak or None hides the thickness and colour controls.
            Me.pnlDividerLine.Visibility = System.Windows.Visibility.Collapsed
            If Me.rbtnDividerKindDrawLine.IsChecked Then Me.pnlDividerLine.Visibility = System.Windows.Visibility.Visible

            ' Rebuilding here makes the thickness list show the selected divider's stored colour
            ' and thickness before the colour picker is set from the same line item.
            RefreshThicknessOptions()

            Me.clrDividerLineColor.Color = AddInModule.ActiveCommandHandler.DividerDisplay(iDivider).LineItem.LineColor

            QueueRefresh()
        Catch ex As Exception
            AddInModule.FireErr(ex, strProcName)
        End Try

    End Sub

    ' <summary>
    ' fills the divider tab: captions, the list of divider items and the message handlers
    ' </summary>
    ' <remarks>
    ' </remarks>
    '
    Private Sub InitializeDividerTab()
        Dim strProcName As String

        strProcName = ""

        Try
            AddInModule.MessageCatalog.SetCaption(Me, lblDividerItem, lblDividerKind, rbtnDividerKindNone, rbtnDividerKindPageBreak _
                                   , rbtnDividerKindDrawLine, lblDivideLineThickeness, lblDividerLineColor, Me.chkKeepProcedureCodesLineTogether)
            Dim lst As System.Windows.Controls.ListBox

            lst = Me.lstDividerItem
            lst.Items.Clear()

            ' Each row carries its caption and, as Value, the DocumentKind number as text. The
            ' rows are Page, Procedure, ExcludedText and Line, in that order. The handlers above
            ' convert Value back with CInt.
            lst.Items.Add(New ComboItem(AddInModule.MessageCatalog.GetCaption(AddInModule.CommandId.Options, ResourceLoader.GetString(48162)), CStr(AddInModule.DocumentKind.Page)))
            lst.Items.Add(New ComboItem(AddInModule.MessageCatalog.GetCaption(AddInModule.CommandId.Options, ResourceLoader.GetString(48193)), CStr(AddInModule.DocumentKind.Procedure)))
            lst.Items.Add(New ComboItem(AddInModule.MessageCatalog.GetCaption(AddInModule.CommandId.Options, ResourceLoader.GetString(48216)), CStr(AddInModule.DocumentKind.ExcludedText)))
            lst.Items.Add(New ComboItem(AddInModule.MessageCatalog.GetCaption(AddInModule.CommandId.Options, ResourceLoader.GetString(48241)), CStr(AddInModule.DocumentKind.Line)))

            ' Row 0 is selected before the AddHandler calls below attach
            ' lstDividerItem_SelectionChanged, so ShowDividerSettings is called directly for this
            ' row a few lines further on.
            lst.SelectedIndex = 0

            lst = Nothing

            ' Row 0 is selected at this point, so the thickness samples use the Page divider's
            ' colour and its stored thickness picks the combo index.
            RefreshThicknessOptions()

            Dim oDividerItem As ComboItem
            oDividerItem = DirectCast(Me.lstDividerItem.Items(0), ComboItem)
            ' After the controls show the Page divider's settings, the handlers are attached, so
            ' later user changes go to the options.
            ShowDividerSettings(CType(CInt(oDividerItem.Value), AddInModule.DocumentKind))

            ' message handlers
            AddHandler Me.clrDividerLineColor.ColorChanged, AddressOf OnDividerColorChanged
            AddHandler Me.rbtnDividerKindNone.Checked, AddressOf rbtnDividerKind_Changed
            AddHandler Me.rbtnDividerKindPageBreak.Checked, AddressOf rbtnDividerKind_Changed
            AddHandler Me.rbtnDividerKindDrawLine.Checked, AddressOf rbtnDividerKind_Changed
            AddHandler Me.lstDividerItem.SelectionChanged, AddressOf lstDividerItem_SelectionChanged
            AddHandler Me.cboDividerLineThickness.SelectionChanged, AddressOf cboDividerLineThickness_SelectionChanged

            Me.lstDisplayItems.Focus()

        Catch ex As Exception
            AddInModule.FireErr(ex, strProcName)
        End Try

    End Sub


    ' <summary>
    ' shows the settings of the divider at position "divider"
    ' </summary>
    ' <remarks>
    '   May 29,2012 pnlDivider was hidden, now it is collapsed
    ' </remarks>
    '
    Private Sub ShowDividerSettings(ByVal divider As AddInModule.DocumentKind)
        Dim strProcName As String

        strProcName = ""

        Try
            ' A progress entry is written each time a divider's settings are shown.
            AddInModule.ProgressItem.Write(ResourceLoader.GetString(24970), ResourceLoader.GetString(48270), "")

            ' m_ShowingDividerSettings is True while the controls below are set from the stored options.
            m_ShowingDividerSettings = True

            ' The panel is collapsed first and made visible only in the DrawLine branch, so the
            ' line controls appear only for drawn-line dividers.
            Me.pnlDividerLine.Visibility = System.Windows.Visibility.Collapsed

            With AddInModule.ActiveCommandHandler.DividerDisplay(divider)
                If .Kind = AddInModule.DividerKind.DrawLine Then
                    Me.rbtnDividerKindDrawLine.IsChecked = True
                    Me.rbtnDividerKindPageBreak.IsChecked = False
                    Me.rbtnDividerKindNone.IsChecked = False

                    Me.pnlDividerLine.Visibility = System.Windows.Visibility.Visible

                    ' LineThickness 1 to 6 maps to combo index 0 to 5. For example, thickness 3
                    ' selects index 2, the entry built from "3". A stored 0 gives index -1, which
                    ' leaves nothing selected.
                    Me.cboDividerLineThickness.SelectedIndex = .LineItem.LineThickness - 1
                    Me.clrDividerLineColor.Color = .LineItem.LineColor

                ElseIf .Kind = AddInModule.DividerKind.PageBreak Then
                    Me.rbtnDividerKindDrawLine.IsChecked = False
                    Me.rbtnDividerKindPageBreak.IsChecked = True
                    Me.rbtnDividerKindNone.IsChecked = False
                Else
                    Me.rbtnDividerKindDrawLine.IsChecked = False
                    Me.rbtnDividerKindPageBreak.IsChecked = False
                    Me.rbtnDividerKindNone.IsChecked = True
                End If
            End With

            m_ShowingDividerSettings = False

        Catch ex As Exception
            AddInModule.FireErr(ex, strProcName)
        End Try

    End Sub


    ' <summary>
    ' set the colorlist of combobox
    ' </summary>
    ' <remarks>
    ' </remarks>
    Private Sub RefreshThicknessOptions()
        Dim oItem As ComboItem
        Dim cl As System.Drawing.Color
        Dim mc As System.Windows.Media.Color
        Dim oThicknesses As LineThicknessCollection

        ' Returns without changing the combo when no divider row is selected. DirectCast of
        ' Nothing yields Nothing.
        oItem = DirectCast(Me.lstDividerItem.SelectedItem, ComboItem)
        If oItem Is Nothing Then
            Exit Sub
        End If

        cl = AddInModule.ActiveCommandHandler.DividerDisplay(CInt(oItem.Value)).LineItem.LineColor
        ' The System.Drawing colour is copied component by component, alpha included, into a WPF
        ' colour for the WPF brushes below.
        mc = System.Windows.Media.Color.FromArgb(cl.A, cl.R, cl.G, cl.B)

        ' Six entries for thicknesses 1 to 6, each painted with the selected divider's colour. The
        ' combo index runs from 0 to 5, one less than the thickness.
        oThicknesses = New LineThicknessCollection
        With oThicknesses.Source
            .Add(New ColorEntry(CStr(1), New System.Windows.Media.SolidColorBrush(mc)))
            .Add(New ColorEntry(CStr(2), New System.Windows.Media.SolidColorBrush(mc)))
            .Add(New ColorEntry(CStr(3), New System.Windows.Media.SolidColorBrush(mc)))
            .Add(New ColorEntry(CStr(4), New System.Windows.Media.SolidColorBrush(mc)))
            .Add(New ColorEntry(CStr(5), New System.Windows.Media.SolidColorBrush(mc)))
            .Add(New ColorEntry(CStr(6), New System.Windows.Media.SolidColorBrush(mc)))
        End With

        ' Both the window's DataContext and the combo's ItemsSource are replaced by the new
        ' collection, which drops the old selection. The index is therefore set again from the
        ' stored thickness. Once cboDividerLineThickness_SelectionChanged is attached, that
        ' selection change runs it. Unless SuppressOptionEvents is set, it writes the same
        ' thickness back to the divider and to DividerLines.LineItem.
        MyBase.DataContext = oThicknesses
        cboDividerLineThickness.ItemsSource = oThicknesses.Source
        cboDividerLineThickness.SelectedIndex = AddInModule.ActiveCommandHandler.DividerDisplay(CInt(oItem.Value)).LineItem.LineThickness - 1

    End Sub

    ' items to exclude on print changed....
    Private Sub txtExcludeFilesAndFolders_TextChanged(ByVal sender As Object, ByVal e As EventArgs)
        If AddInModule.SuppressOptionEvents Then
            Exit Sub
        End If

        Dim s As String

        ' Only leading and trailing white space is removed. Each change of the text writes the
        ' option straight away, and no refresh is queued.
        s = txtExcludeFilesAndFolders.Text.Trim

        ' to options
        AddInModule.ActiveCommandHandler.ExcludeFilesAndFolders = s
    End Sub

    ' set textbox for items to exclude
    Private Sub InitializeExcludeBox()
        Dim strProcName As String

        strProcName = ""

        Try
            AddInModule.MessageCatalog.SetCaption(Me, lblExcludeFilesAndFolders, tbExcludeFilesAndFolders)

            ' The stored value is put in the box before the TextChanged handler is attached below.
            txtExcludeFilesAndFolders.Text = AddInModule.ActiveCommandHandler.ExcludeFilesAndFolders
            AddHandler Me.txtExcludeFilesAndFolders.TextChanged, AddressOf txtExcludeFilesAndFolders_TextChanged

            Me.txtExcludeFilesAndFolders.Focus()

        Catch ex As Exception
            AddInModule.FireErr(ex, strProcName)
        End Try

    End Sub

#End Region


#Region "Color Events"

    'the colour - type
    Private Sub cboColorUsing_SelectionChanged(ByVal sender As Object, ByVal e As EventArgs)
        If AddInModule.SuppressOptionEvents Then
            Exit Sub
        End If

        Dim oItem As ComboItem

        ' Value holds the enColorUsing number as text, as added in InitializeColorTab.
        oItem = DirectCast(Me.cboColorUsing.SelectedItem, ComboItem)

        AddInModule.ActiveCommandHandler.FontOptions.ColorUsing = CType(CInt(oItem.Value), enColorUsing)

        Dim oItemFound As System.Windows.Controls.ListBoxItem

        ' Each colour mode resets a different set of fonts on the command handler before the list
        ' is rebuilt from the current font items.
        Select Case AddInModule.ActiveCommandHandler.FontOptions.ColorUsing
            Case enColorUsing.WinWordSourceCodeEditor
                AddInModule.ActiveCommandHandler.ResetEditorFonts()

                Dim oEnum As IDictionaryEnumerator
                Dim oFont As clsFontItem
                Dim intI As Integer

                ' Counts the editor font items whose Background matches neither of two resource
                ' strings. When more than one matches, the count is shown to the user as an
                ' information message. For example, three such items show the message with 3.
                oEnum = AddInModule.ActiveCommandHandler.FontOptions.EditorFontItems.GetEnumerator()
                intI = 0
                While oEnum.MoveNext
                    oFont = DirectCast(oEnum.Value, clsFontItem)
                    If oFont.Background = ResourceLoader.GetString(48307) Or oFont.Background = ResourceLoader.GetString(48330) Then
                    Else
                        intI += 1
                    End If
                    ' DoEvents lets pending window messages run during the loop.
                    AddInModule.DoEvents()
                End While

                If intI > 1 Then
                    AddInModule.FireErr(String.Format(AddInModule.MessageCatalog.GetCaption(ResourceLoader.GetString(48341)), intI), "", MsgBoxStyle.Information)
                End If

            Case enColorUsing.NoColor
                AddInModule.ActiveCommandHandler.ResetNoColor()
            Case Else
                AddInModule.ActiveCommandHandler.ResetCustomColors()
        End Select
        ' Rebuilt after the reset so that the rows and _fontItemKeys match the font items of the
        ' new mode.
        RebuildDisplayItems()

        ' The controls are then loaded from the first row, with True as the second argument to
        ' ApplyFontSettings.
        oItemFound = CType(Me.lstDisplayItems.Items(0), System.Windows.Controls.ListBoxItem)
        oItem = CType(oItemFound.Content, ComboItem)
        If oItem Is Nothing Then
        Else
            ApplyFontSettings(oItem.Value, True)
        End If

    End Sub

    ' <summary>
    ' the font name for the item printed in color
    ' </summary>
    ' <remarks>
    '
    ' </remarks>
    ' 
    Private Sub cboFontNames_SelectionChanged(ByVal sender As Object, ByVal e As EventArgs)
        Dim oItem As clsFontItem = Nothing
        Dim oItemChange As clsFontItem
        Dim oData As ComboItem
        Dim oSelectedItem As System.Windows.Controls.ListBoxItem

        If AddInModule.SuppressOptionEvents Then
            Exit Sub
        End If

        ' Also returns while AddInModule.IsLoadingFontItem is True, so filling the font controls
        ' from a stored item changes no option through this handler.
        If AddInModule.IsLoadingFontItem Then
            Exit Sub
        End If

        ' Outside CustomColors only the single selected row changes. Its name goes to both the
        ' editor and the custom font item with that key. In CustomColors every selected row
        ' changes, in the custom set only.
        If Not AddInModule.ActiveCommandHandler.FontOptions.ColorUsing = enColorUsing.CustomColors Then
            oSelectedItem = CType(Me.lstDisplayItems.SelectedItem, System.Windows.Controls.ListBoxItem)
            If oSelectedItem IsNot Nothing Then oData = CType(oSelectedItem.Content, ComboItem)
            If oData Is Nothing Then
            Else
                oItem = AddInModule.ActiveCommandHandler.FontOptions.EditorFontItems.Font(oData.Value)
                oItem.Name = CStr(cboFontNames.SelectedValue)

                oItem = AddInModule.ActiveCommandHandler.FontOptions.CustomFontItems.Font(oData.Value)
                oItem.Name = CStr(cboFontNames.SelectedValue)
            End If
        Else
            For Each oListboxItem As System.Windows.Controls.ListBoxItem In lstDisplayItems.SelectedItems
                oData = CType(oListboxItem.Content, ComboItem)
                oItem = AddInModule.ActiveCommandHandler.FontOptions.CustomFontItems.Font(oData.Value)
                oItem.Name = CStr(cboFontNames.SelectedValue)
            Next

            ' Only the last item changed in the loop decides whether code fonts are kept in step.
            ' If it is a code font, every item named in _fontItemKeys that is also a code
            ' font gets the same name.
            If oItem IsNot Nothing AndAlso oItem.isCodeFont Then
                ' Indexes run from 1 to Count, matching the way RebuildDisplayItems empties the
                ' collection by removing item 1. Each key fetches a custom font item through a
                ' late-bound call to a member whose name comes from resources.
                For intI As Integer = 1 To _fontItemKeys.Count
                    oItemChange = CType(CallByName(AddInModule.ActiveCommandHandler.FontOptions.CustomFontItems, ResourceLoader.GetString(34351), CallType.Get, _fontItemKeys(intI)), clsFontItem)
                    If oItemChange.isCodeFont Then
                        oItemChange.Name = CStr(cboFontNames.SelectedValue)
                    End If
                Next
            End If
        End If

        If Not AddInModule.IsLoadingFontItem Then
            QueueRefresh()
        End If
    End Sub

    ' <summary>
    ' the font size for the item printed in color
    ' </summary>
    ' <remarks>
    ' </remarks>
    ' 
    Private Sub cboFontSizes_SelectionChanged(ByVal sender As Object, ByVal e As EventArgs)
        Dim strProcName As String

        strProcName = ""

        Try
            ' The progress text is written before the SuppressOptionEvents and IsLoadingFontItem checks, so it
            ' appears even when the handler then exits.
            AddInModule.ProgressItem.Write(ResourceLoader.GetString(24970), ResourceLoader.GetString(48350), "")
            Dim intI As Integer
            Dim oEnum As IDictionaryEnumerator
            Dim oItem As ComboItem
            Dim oSelectedItem As System.Windows.Controls.ListBoxItem
            Dim oFont As clsFontItem
            Dim oItemChange As clsFontItem

            If AddInModule.SuppressOptionEvents Then
                Exit Sub
            End If

            If AddInModule.IsLoadingFontItem Then
                Exit Sub
            End If

            oFont = Nothing
            ' Routing matches cboFontNames_SelectionChanged: outside CustomColors one row changes
            ' in both font sets, otherwise every selected row changes in the custom set.
            If Not AddInModule.ActiveCommandHandler.FontOptions.ColorUsing = enColorUsing.CustomColors Then
                oSelectedItem = CType(Me.lstDisplayItems.SelectedItem, System.Windows.Controls.ListBoxItem)
                If oSelectedItem IsNot Nothing Then oItem = CType(oSelectedItem.Content, ComboItem)
                If oItem Is Nothing Then
                Else
                    oFont = AddInModule.ActiveCommandHandler.FontOptions.EditorFontItems.Font(oItem.Value)
                    ' The selected value is one of the strings "2" to "32" added in
                    ' InitializeColorTab, so CInt gives that size.
                    oFont.Size = CInt(cboFontSizes.SelectedValue)

                    oFont = AddInModule.ActiveCommandHandler.FontOptions.CustomFontItems.Font(oItem.Value)
                    oFont.Size = CInt(cboFontSizes.SelectedValue)
                End If
            Else
                oEnum = AddInModule.ActiveCommandHandler.FontOptions.CustomFontItems.GetEnumerator()
                For Each oListboxItem As System.Windows.Controls.ListBoxItem In lstDisplayItems.SelectedItems

                    oItem = CType(oListboxItem.Content, ComboItem)
                    oFont = AddInModule.ActiveCommandHandler.FontOptions.CustomFontItems.Font(oItem.Value)
                    oFont.Size = CInt(cboFontSizes.SelectedValue)
                Next

                ' As with font names, only the last item changed decides whether the size is
                ' copied to every code-font item named in _fontItemKeys.
                If oFont IsNot Nothing AndAlso oFont.isCodeFont Then
                    ' A code-font size change is copied to every code-font item, whether or not it
                    ' is selected. For example, size 12 on one code font sets 12 on all of them.
                    For intI = 1 To _fontItemKeys.Count
                        oItemChange = CType(CallByName(AddInModule.ActiveCommandHandler.FontOptions.CustomFontItems, ResourceLoader.GetString(34351), CallType.Get, _fontItemKeys(intI)), clsFontItem)
                        If oItemChange.isCodeFont Then
                            oItemChange.Size = CInt(cboFontSizes.SelectedValue)
                        End If
                    Next
                End If
            End If

            If Not AddInModule.IsLoadingFontItem Then
                QueueRefresh()
            End If

        Catch ex As Exception
            AddInModule.FireErr(ex, strProcName)
        End Try

    End Sub

    ' <summary>
    ' the font bold for the item printed in color
    ' </summary>
    ' <remarks>
    ' </remarks>
    ' 
    Private Sub chkFontBold_CheckedChanged(ByVal sender As Object, ByVal e As EventArgs)

        Dim strProcName As String

        strProcName = ""

        Try

            Dim oFont As clsFontItem
            Dim oData As ComboItem

            If AddInModule.SuppressOptionEvents Then
                Exit Sub
            End If

            ' Applies to every selected row. With nothing selected no font changes, but a refresh
            ' is still queued.
            For Each oItem As System.Windows.Controls.ListBoxItem In lstDisplayItems.SelectedItems
                oData = CType(oItem.Content, ComboItem)

                If Not AddInModule.ActiveCommandHandler.FontOptions.ColorUsing = enColorUsing.CustomColors Then
                    oFont = AddInModule.ActiveCommandHandler.FontOptions.EditorFontItems.Font(oData.Value)
                    ' IsChecked is a nullable Boolean. Value throws when it holds no value, and
                    ' the Catch sends that to FireErr.
                    oFont.Bold = chkFontBold.IsChecked.Value

                    oFont = AddInModule.ActiveCommandHandler.FontOptions.CustomFontItems.Font(oData.Value)
                    oFont.Bold = chkFontBold.IsChecked.Value
                Else
                    ' Here the custom set is read through its default member rather than Font,
                    ' keyed the same way by the row's Value.
                    oFont = AddInModule.ActiveCommandHandler.FontOptions.CustomFontItems(oData.Value)
                    oFont.Bold = chkFontBold.IsChecked.Value
                End If
            Next

            QueueRefresh()

        Catch ex As Exception
            AddInModule.FireErr(ex, strProcName)
        End Try

    End Sub

    'turn on printing in color
    Private Sub chkOutputInColor_Changed(ByVal sender As Object, ByVal e As EventArgs)
        If AddInModule.SuppressOptionEvents Then
            Exit Sub
        End If

        ' InitializeColorTab attaches this to both Checked and Unchecked, so the option follows
        ' the box either way. The colour panel is visible only while output in colour is on.
        AddInModule.ActiveCommandHandler.FontOptions.OutputInColor = Me.chkOutputInColor.IsChecked.Value

        If AddInModule.ActiveCommandHandler.FontOptions.OutputInColor Then
            Me.pnlOutputInColor.Visibility = System.Windows.Visibility.Visible
        Else
            Me.pnlOutputInColor.Visibility = System.Windows.Visibility.Collapsed
        End If

        QueueRefresh()
    End Sub

    Private Sub chkOutputInColor_CheckedChanged(ByVal sender As Object, ByVal e As EventArgs)
        If AddInModule.SuppressOptionEvents Then
            Exit Sub
        End If

        ' Takes the same steps as chkOutputInColor_Changed: store the option, set the panel's
        ' visibility, then queue a refresh.
        AddInModule.ActiveCommandHandler.FontOptions.OutputInColor = Me.chkOutputInColor.IsChecked.Value

        If AddInModule.ActiveCommandHandler.FontOptions.OutputInColor Then
            Me.pnlOutputInColor.Visibility = System.Windows.Visibility.Visible
        Else
            Me.pnlOutputInColor.Visibility = System.Windows.Visibility.Collapsed
        End If

        QueueRefresh()
    End Sub

    ' <summary>
    ' sets background color for color printing into options
    ' </summary>
    ' <remarks>
    ' </remarks>
    ' 
    Private Sub ApplyFontBackground(ByVal color As System.Drawing.Color)
        Dim strProcName As String

        strProcName = ""

        Try
            If AddInModule.SuppressOptionEvents Then
                Exit Sub
            End If

            Dim oData As ComboItem
            Dim oFont As clsFontItem

            For Each oItem As System.Windows.Controls.ListBoxItem In lstDisplayItems.SelectedItems
                oData = CType(oItem.Content, ComboItem)

                ' Outside CustomColors the colour is written to both the editor and the custom
                ' font item of each selected row. In CustomColors it goes to the custom item only.
                If Not AddInModule.ActiveCommandHandler.FontOptions.ColorUsing = enColorUsing.CustomColors Then
                    oFont = AddInModule.ActiveCommandHandler.FontOptions.EditorFontItems(oData.Value)
                    ' ColorTranslator.ToHtml stores the colour as text. A colour built from RGB
                    ' values becomes "#RRGGBB", for example red 255, green 128 and blue 0 give
                    ' "#FF8000". Alpha is not kept.
                    oFont.Background = System.Drawing.ColorTranslator.ToHtml(color)

                    oFont = AddInModule.ActiveCommandHandler.FontOptions.CustomFontItems.Font(oData.Value)
                    oFont.Background = System.Drawing.ColorTranslator.ToHtml(color)
                Else
                    oFont = AddInModule.ActiveCommandHandler.FontOptions.CustomFontItems.Font(oData.Value)
                    oFont.Background = System.Drawing.ColorTranslator.ToHtml(color)
                End If
            Next

            ' IsLoadingFontItem is checked only here, so while it is set the option is still
            ' written but no refresh is queued.
            If Not AddInModule.IsLoadingFontItem Then
                QueueRefresh()
            End If

        Catch ex As Exception
            AddInModule.FireErr(ex, strProcName)
        End Try


    End Sub


    ' <summary>
    ' sets foreground color for color printing into options
    ' </summary>
    ' <remarks>
    ' </remarks>
    ' 
    Private Sub ApplyFontForeground(ByVal color As System.Drawing.Color)

        Dim strProcName As String

        strProcName = ""

        Try
            If AddInModule.SuppressOptionEvents Then
                Exit Sub
            End If

            Dim oData As ComboItem
            Dim oFont As clsFontItem

            For Each oItem As System.Windows.Controls.ListBoxItem In lstDisplayItems.SelectedItems
                oData = CType(oItem.Content, ComboItem)

                ' Routes the colour the same way as ApplyFontBackground and stores it as ToHtml
                ' text.
                If Not AddInModule.ActiveCommandHandler.FontOptions.ColorUsing = enColorUsing.CustomColors Then
                    oFont = AddInModule.ActiveCommandHandler.FontOptions.EditorFontItems(oData.Value)
                    oFont.Foreground = System.Drawing.ColorTranslator.ToHtml(color)

                    oFont = AddInModule.ActiveCommandHandler.FontOptions.CustomFontItems.Font(oData.Value)
                    oFont.Foreground = System.Drawing.ColorTranslator.ToHtml(color)
                Else
                    oFont = AddInModule.ActiveCommandHandler.FontOptions.CustomFontItems.Font(oData.Value)
                    oFont.Foreground = System.Drawing.ColorTranslator.ToHtml(color)
                End If
            Next

            If Not AddInModule.IsLoadingFontItem Then
                QueueRefresh()
            End If
        Catch ex As Exception
            AddInModule.FireErr(ex, strProcName)
        End Try

    End Sub


    ' a new display element 
    Private Sub lstDisplayItems_SelectionChanged(ByVal sender As Object, ByVal e As EventArgs)
        Dim oDisplayItem As ComboItem = Nothing
        Dim oItem As System.Windows.Controls.ListBoxItem

        ' Has no SuppressOptionEvents check. It passes the selected row's key to ApplyFontSettings
        ' with False, and does nothing when no row is selected.
        oItem = CType(Me.lstDisplayItems.SelectedItem, System.Windows.Controls.ListBoxItem)
        If oItem IsNot Nothing Then
            oDisplayItem = CType(oItem.Content, ComboItem)
        End If

        If oDisplayItem Is Nothing Then
        Else
            ApplyFontSettings(oDisplayItem.Value, False)
        End If

    End Sub


    ' <summary>
    ' set the options to output in color
    '               the list of items to color print too !!
    ' </summary>
    ' <remarks>
    ' </remarks>
    ' 
    Private Sub InitializeColorTab()

        Dim strProcName As String

        strProcName = ""

        Try

            AddInModule.MessageCatalog.SetCaption(Me, lblColorUsing, lblDisplayItems, lblFontName, lblFontSize, chkFontBold _
                                       , chkOutputInColor, lblFontForeground, lblFontBackground)

            ' Font names and display rows are loaded before the colour modes are listed and before
            ' SelectColorUsing is given the stored mode.
            LoadFontNames()
            RebuildDisplayItems()

            Dim oFirstItem As System.Windows.Controls.ListBoxItem
            Dim cbo As System.Windows.Controls.ComboBox
            Dim oItem As ComboItem
            Dim intSize As Integer

            cbo = Me.cboColorUsing
            cbo.Items.Clear()

            cbo.Items.Add(New ComboItem(AddInModule.MessageCatalog.GetCaption(AddInModule.CommandId.Options, ResourceLoader.GetString(15598)), CStr(enColorUsing.WinWordSourceCodeEditor)))
            cbo.Items.Add(New ComboItem(AddInModule.MessageCatalog.GetCaption(AddInModule.CommandId.Options, ResourceLoader.GetString(30601)), CStr(enColorUsing.NoColor)))
            cbo.Items.Add(New ComboItem(AddInModule.MessageCatalog.GetCaption(AddInModule.CommandId.Options, ResourceLoader.GetString(48409)), CStr(enColorUsing.CustomColors)))

            ' Index 2 is CustomColors, the third row added. SelectColorUsing is then given the
            ' mode stored in the options.
            cbo.SelectedIndex = 2
            cbo = Nothing

            cbo = Me.cboFontSizes
            cbo.Items.Clear()

            ' fill fontsize list
            For intSize = 2 To 32
                cbo.Items.Add(CStr(intSize))
            Next
            ' Sizes 2 to 32 are listed, so index 7 selects size 9 (2 + 7) until a font's settings
            ' are applied.
            cbo.SelectedIndex = 7

            ' select default printing 
            cbo = Nothing

            SelectColorUsing(AddInModule.ActiveCommandHandler.FontOptions.ColorUsing)

            ' set display select
            oFirstItem = CType(Me.lstDisplayItems.Items(0), System.Windows.Controls.ListBoxItem)
            ' This reads the first row that RebuildDisplayItems added when it was called above.
            oItem = CType(oFirstItem.Content, ComboItem)
            ' The second argument is True unless AddInModule.SuppressOptionEvents is set. Selecting a row
            ' passes False, and changing the colour mode passes True.
            ApplyFontSettings(oItem.Value, Not AddInModule.SuppressOptionEvents)
            ' Set before the Checked and Unchecked handlers are attached, so the panel's
            ' visibility is set directly below instead of by chkOutputInColor_Changed.
            Me.chkOutputInColor.IsChecked = AddInModule.ActiveCommandHandler.FontOptions.OutputInColor

            If AddInModule.ActiveCommandHandler.FontOptions.OutputInColor Then
                Me.pnlOutputInColor.Visibility = System.Windows.Visibility.Visible
            Else
                Me.pnlOutputInColor.Visibility = System.Windows.Visibility.Collapsed
            End If

            ' messages
            'Font
            AddHandler Me.cboColorUsing.SelectionChanged, AddressOf cboColorUsing_SelectionChanged
            AddHandler Me.cboFontNames.SelectionChanged, AddressOf cboFontNames_SelectionChanged
            AddHandler Me.cboFontSizes.SelectionChanged, AddressOf cboFontSizes_SelectionChanged
            AddHandler Me.chkFontBold.Checked, AddressOf chkFontBold_CheckedChanged
            AddHandler Me.chkFontBold.Unchecked, AddressOf chkFontBold_CheckedChanged
            AddHandler Me.clrFontBackground.ColorChanged, AddressOf ApplyFontBackground
            AddHandler Me.clrFontForeground.ColorChanged, AddressOf ApplyFontForeground

            AddHandler Me.lstDisplayItems.SelectionChanged, AddressOf lstDisplayItems_SelectionChanged
            AddHandler Me.chkOutputInColor.Checked, AddressOf chkOutputInColor_Changed
            AddHandler Me.chkOutputInColor.Unchecked, AddressOf chkOutputInColor_Changed

            Me.cboColorUsing.Focus()

        Catch ex As Exception
            AddInModule.FireErr(ex, strProcName)
        End Try
    End Sub

    'lists the display elements 
    Private Sub RebuildDisplayItems()
        Dim lstFonts As New SortedList
        Dim oItem As clsFontItem
        Dim oListboxItem As System.Windows.Controls.ListBoxItem
        Dim intI As Integer
        Dim intX As Integer
        Dim oD As IDictionaryEnumerator

        ' The rows and _fontItemKeys are both rebuilt from the command handler's current font
        ' items.
        Me.lstDisplayItems.Items.Clear()

        oD = AddInModule.ActiveCommandHandler.FontOptions.CurrentFontItems.GetEnumerator()

        ' Removing item 1 Count times empties the keyed collection from the front.
        intX = _fontItemKeys.Count
        For intI = 1 To intX
            _fontItemKeys.Remove(1)
            AddInModule.DoEvents()
        Next

        While oD.MoveNext()
            oItem = DirectCast(oD.Value, clsFontItem)

            ' Keys are FontFor values and the SortedList is keyed by ID. A repeated FontFor or ID
            ' makes Add throw, and nothing here catches it.
            _fontItemKeys.Add(oItem.FontFor, oItem.FontFor, Nothing, Nothing)
            ' The SortedList orders the font items by ID, and that order sets the order of the
            ' rows added below.
            lstFonts.Add(oItem.ID, oItem)
            AddInModule.DoEvents()
        End While

        ' the colour item by colour item
        intX = lstFonts.Count - 1
        ' The first pass adds enabled rows and the second adds ShowDisabled rows in dark gray
        ' after them, each in ID order. For example, IDs 1 (disabled), 2 and 3 give rows 2, 3, 1.
        ' Items without AllowColorMaintenance get no row but still have a key.
        For intI = 0 To intX
            oItem = DirectCast(lstFonts.GetByIndex(intI), clsFontItem)
            If oItem.AllowColorMaintenance Then
                If oItem.ShowDisabled Then
                Else
                    oListboxItem = New System.Windows.Controls.ListBoxItem
                    ' Each row pairs the display name with FontFor, the key the font handlers use
                    ' to look up font items.
                    oListboxItem.Content = New ComboItem(oItem.DisplayName, oItem.FontFor)
                    Me.lstDisplayItems.Items.Add(oListboxItem)
                End If
            End If
            AddInModule.DoEvents()
        Next

        intX = lstFonts.Count - 1
        For intI = 0 To intX
            oItem = DirectCast(lstFonts.GetByIndex(intI), clsFontItem)
            If oItem.AllowColorMaintenance Then
                If oItem.ShowDisabled Then
                    oListboxItem = New System.Windows.Controls.ListBoxItem
                    oListboxItem.Foreground = System.Windows.Media.Brushes.DarkGray
                    oListboxItem.Content = New ComboItem(oItem.DisplayName, oItem.FontFor)
                    Me.lstDisplayItems.Items.Add(oListboxItem)
                Else
                End If
            End If
            AddInModule.DoEvents()
        Next

        ' With no rows nothing is selected. Once lstDisplayItems_SelectionChanged is attached,
        ' selecting row 0 loads that row's font settings.
        If Me.lstDisplayItems.Items.Count > 0 Then
            Me.lstDisplayItems.SelectedIndex = 0
        End If
    End Sub

    'sets the possible font names 
    Private Sub LoadFontNames()
        Dim fc As New System.Drawing.Text.InstalledFontCollection
        Dim intI As Integer

        With fc
            ' the font names !!
            Me.cboFontNames.Items.Clear()

            ' Every installed family name is added in the collection's order. A family whose name
            ' cannot be read is skipped by the empty Catch.
            For intI = 0 To .Families.Length - 1
                Try
                    Me.cboFontNames.Items.Add(.Families(intI).Name)
                Catch ex As Exception

                End Try
            Next
        End With
        ' The names are copied as strings, so the disposable font collection is released once the
        ' loop ends.
        fc.Dispose()
    End Sub

#End Region

End Class

End Namespace
