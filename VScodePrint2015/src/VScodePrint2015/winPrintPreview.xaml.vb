' Hosts a print-preview window around an S1PrintPreviewControl and its C1PreviewPane, restoring
' and saving window geometry and zoom through AddInModule.PrintSettings.Settings. When content
' renders, the window reads the saved geometry, wires the control and pane, fills the zoom combo
' box and selects the saved zoom. Picks in the combo flow back to the control and into the
' settings. Zoom and page changes reported by the pane are copied into the settings and shown
' again by UpdateStatus, with m_FixUpdating stopping that redisplay from re-applying the zoom.
' Once the control is wired, closing is refused while the pane is busy or before
' AddInModule.IsInitialized is true.
Imports System.Windows.Controls
Imports C1.Win.C1Preview
Imports BelveNex.PrintPreview
Imports Support

Namespace VScodePrint2015
Friend Class winPrintPreview
    Inherits MyCustomControls.CustomWindow
    Friend Delegate Sub ReadyCallback()
    ''' <summary>
    ''' Raised at the end of PreviewReady, after IsInitialized is set and the page buttons reflect
    ''' the loaded document.
    ''' </summary>
    Friend Event Ready As ReadyCallback

    Const COMPONENT_NAME As String = "winPrintPreview"

    Public Sub New()

        ' This call is required by the designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.
        Caption = ResourceLoader.GetString(61253)

        '初期化はここにかいてください
    End Sub

    ''' <summary>
    ''' Both fields are WithEvents, so PreviewReady and the PropertyChanged handler are only
    ''' connected once ContentRendered assigns them; until then they stay Nothing and the Closing
    ''' handler saves nothing.
    ''' </summary>
    Private WithEvents m_S1PrintPreviewControl As S1PrintPreviewControl
    Private WithEvents m_PrintPreviewPane As C1PreviewPane
    Private m_IsStartActivated As Boolean  '読み込みオブジェクトの初期化処理しました場合
    Private m_PreviewControl As ucPrintPreviewControl
    ''' <summary>
    ''' Set True while the pane's PropertyChanged handler runs, so the combo selection UpdateStatus
    ''' makes there is ignored by cboZoom_SelectionChanged instead of being applied back to the
    ''' control.
    ''' </summary>
    Private m_FixUpdating As Boolean  'NativeWindowの場合、何故かウィンドウActivatedとDeActivatedが２回実行する場合、
    '２番目のが無視するため、これを使います。
    Private Sub winPrintPreview_ContentRendered(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.ContentRendered
        Dim strHint As String = ""


        Try

            AddInModule.Logger.SetStatusText(ResourceLoader.GetString(60678), ResourceLoader.GetString(60709), "")

            AddInModule.IsCancelled = False
            m_IsStartActivated = False
            ' The separator is appended before splitting, so a saved string of Left, Top, Height
            ' and Width yields five parts; fewer than four parts leaves the window at its designed
            ' position and size.
            Dim sPositions() As String = Split(AddInModule.PrintSettings.Settings.LastWindowPositions + ResourceLoader.GetString(12590), ResourceLoader.GetString(12590))
            If sPositions.Length > 3 Then
                ' Parsed with the invariant culture to match the Closing handler, which writes the
                ' same four values in this order.
                Me.Left = Double.Parse(sPositions(0), System.Globalization.CultureInfo.InvariantCulture)
                Me.Top = Double.Parse(sPositions(1), System.Globalization.CultureInfo.InvariantCulture)
                Me.Height = Double.Parse(sPositions(2), System.Globalization.CultureInfo.InvariantCulture)
                Me.Width = Double.Parse(sPositions(3), System.Globalization.CultureInfo.InvariantCulture)

                If Me.Left < 0 Then Me.Left = 0
                If Me.Top < 0 Then Me.Top = 0
                ' Small sizes fall back to a fixed default rather than to the minimum, e.g. a
                ' stored height of 150 becomes 400 and a stored width of 150 becomes 500.
                If Me.Height < 200 Then Me.Height = 400
                If Me.Width < 200 Then Me.Width = 500
            End If

            ' Assigning these WithEvents fields connects PreviewReady and the pane's
            ' PropertyChanged handler.
            m_S1PrintPreviewControl = PrintPreviewControl.S1PrintPreviewControl
            m_PrintPreviewPane = m_S1PrintPreviewControl.PreviewPane
            Dim boxCollections As ComboBoxItem '各プロジェクトで更新できる制御オブジェクトは別な変数を使用し、
            '他のプロジェクトのコードは直接制御オブジェクト使用できない。
            With cboZoom  '後他のやり方に変えて
                ' .Items具合使用しますよ。
                boxCollections = New ComboBoxItem
                ' Tags hold either a numeric factor, 4 down to 0.25, or a ZoomModeEnum;
                ' cboZoom_SelectionChanged and UpdateStatus tell the two kinds apart by testing
                ' for ZoomModeEnum.
                boxCollections.Tag = 4
                boxCollections.Content = ResourceLoader.GetString(60772)
                .Items.Add(boxCollections)

                boxCollections = New ComboBoxItem
                boxCollections.Tag = 2
                boxCollections.Content = ResourceLoader.GetString(60781)
                .Items.Add(boxCollections)

                boxCollections = New ComboBoxItem
                boxCollections.Tag = 1
                boxCollections.Content = ResourceLoader.GetString(9015)
                .Items.Add(boxCollections)

                boxCollections = New ComboBoxItem
                boxCollections.Tag = 0.75
                boxCollections.Content = ResourceLoader.GetString(60790)
                .Items.Add(boxCollections)

                boxCollections = New ComboBoxItem
                boxCollections.Tag = 0.5
                boxCollections.Content = ResourceLoader.GetString(8977)
                .Items.Add(boxCollections)

                boxCollections = New ComboBoxItem
                boxCollections.Tag = 0.25
                boxCollections.Content = ResourceLoader.GetString(60797)
                .Items.Add(boxCollections)

                boxCollections = New ComboBoxItem
                boxCollections.Tag = ZoomModeEnum.ActualSize
                boxCollections.Content = ResourceLoader.GetString(60804)
                .Items.Add(boxCollections)

                boxCollections = New ComboBoxItem
                boxCollections.Tag = ZoomModeEnum.PageWidth
                boxCollections.Content = ResourceLoader.GetString(60827)
                .Items.Add(boxCollections)

                boxCollections = New ComboBoxItem
                boxCollections.Tag = ZoomModeEnum.TextWidth
                boxCollections.Content = ResourceLoader.GetString(60848)
                .Items.Add(boxCollections)

                boxCollections = New ComboBoxItem
                boxCollections.Tag = ZoomModeEnum.WholePage
                boxCollections.Content = ResourceLoader.GetString(60869)
                .Items.Add(boxCollections)
            End With
            Me.AllowResize = True
            Caption = AddInModule.FooterText
            ' Saving and printing are only offered when AddInModule.IsCollated is true.
            Me.tbSave.IsEnabled = AddInModule.IsCollated

            Me.tbPrint.IsEnabled = AddInModule.IsCollated
            ' m_FixUpdating is still False here, so the item UpdateStatus selects passes through
            ' cboZoom_SelectionChanged and applies the saved zoom to the control.
            UpdateStatus()
            m_FixUpdating = False

        Catch ex As System.Exception
            AddInModule.HandleError(ex, strHint)

        End Try
    End Sub

    ''' <summary>
    ''' Items.Clear in UpdateStatus leaves no selected item, so selectedZoomItem can be Nothing when this
    ''' handler fires.
    ''' </summary>
    Private Sub cboZoom_SelectionChanged(ByVal sender As Object, ByVal e As System.Windows.Controls.SelectionChangedEventArgs) Handles cboZoom.SelectionChanged
        Dim selectedZoomItem As ComboBoxItem = CType(cboZoom.SelectedItem, ComboBoxItem)

        ' Selections made by UpdateStatus inside the pane's PropertyChanged handler are skipped
        ' here, because the pane already holds that zoom.
        If Not m_FixUpdating Then
            ' A ZoomModeEnum tag converts to its numeric value, and a factor such as 0.75 goes
            ' through the same conversion as CStr(0.75), so the string comparisons below can
            ' match.
            Dim strToCompare1 As String = CType(selectedZoomItem.Tag, String)
            ' The type test comes first because mode numbers and factors share strings such as "1"
            ' and "2"; without it a mode whose number is 2 would be taken as a 200% factor.
            If TypeOf selectedZoomItem.Tag Is ZoomModeEnum Then
                If strToCompare1 = CStr(0) Then
                    m_S1PrintPreviewControl.ZoomMode = ZoomModeEnum.ActualSize

                ElseIf strToCompare1 = CStr(1) Then
                    m_S1PrintPreviewControl.ZoomMode = ZoomModeEnum.PageWidth

                ElseIf strToCompare1 = CStr(2) Then
                    m_S1PrintPreviewControl.ZoomMode = ZoomModeEnum.TextWidth

                ElseIf strToCompare1 = CStr(3) Then
                    m_S1PrintPreviewControl.ZoomMode = ZoomModeEnum.WholePage
                End If

            ElseIf strToCompare1 = CStr(4) Then
                m_S1PrintPreviewControl.ZoomMode = ZoomModeEnum.Custom
                m_S1PrintPreviewControl.ZoomFactor = 4

            ElseIf strToCompare1 = CStr(2) Then
                m_S1PrintPreviewControl.ZoomMode = ZoomModeEnum.Custom
                m_S1PrintPreviewControl.ZoomFactor = 2

            ElseIf strToCompare1 = CStr(1) Then
                m_S1PrintPreviewControl.ZoomMode = ZoomModeEnum.Custom
                m_S1PrintPreviewControl.ZoomFactor = 1

            ElseIf strToCompare1 = CStr(0.75) Then
                m_S1PrintPreviewControl.ZoomMode = ZoomModeEnum.Custom
                m_S1PrintPreviewControl.ZoomFactor = 0.75

            ElseIf strToCompare1 = CStr(0.5) Then
                m_S1PrintPreviewControl.ZoomMode = ZoomModeEnum.Custom
                m_S1PrintPreviewControl.ZoomFactor = 0.5

            ElseIf strToCompare1 = CStr(0.25) Then
                m_S1PrintPreviewControl.ZoomMode = ZoomModeEnum.Custom
                m_S1PrintPreviewControl.ZoomFactor = 0.25
            End If

            ' Both branches store the control's current factor and mode, so later UpdateStatus
            ' calls reselect this item.
            If m_S1PrintPreviewControl.ZoomMode = ZoomModeEnum.Custom Then
                AddInModule.PrintSettings.Settings.LastZoomFactor = m_S1PrintPreviewControl.ZoomFactor
                AddInModule.PrintSettings.Settings.LastZoomMode = ZoomModeEnum.Custom
            Else
                AddInModule.PrintSettings.Settings.LastZoomFactor = m_S1PrintPreviewControl.ZoomFactor
                AddInModule.PrintSettings.Settings.LastZoomMode = m_S1PrintPreviewControl.ZoomMode
            End If
        End If
    End Sub

    ''' <summary>
    ''' Saves geometry, zoom and outline tab width only when closing is allowed; if the control was
    ''' never wired, the window closes without saving anything.
    ''' </summary>
    Private Sub winPrintPreview_Closing(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles Me.Closing
        If Not IsNothing(m_S1PrintPreviewControl) Then
            If m_S1PrintPreviewControl.PreviewPane.Busy Then
                e.Cancel = True
            ElseIf AddInModule.IsInitialized Then
                ' Written as Left, Top, Height, Width with the invariant culture and the same
                ' separator resource, which is the format the ContentRendered handler parses.
                AddInModule.PrintSettings.Settings.LastWindowPositions = Me.Left.ToString(System.Globalization.CultureInfo.InvariantCulture) + ResourceLoader.GetString(12590) + Me.Top.ToString(System.Globalization.CultureInfo.InvariantCulture) + ResourceLoader.GetString(12590) + Me.Height.ToString(System.Globalization.CultureInfo.InvariantCulture) + ResourceLoader.GetString(12590) + Me.Width.ToString(System.Globalization.CultureInfo.InvariantCulture)

                AddInModule.PrintSettings.Settings.LastZoomMode = m_S1PrintPreviewControl.ZoomMode
                AddInModule.PrintSettings.Settings.LastZoomFactor = m_S1PrintPreviewControl.ZoomFactor

                AddInModule.PrintSettings.Settings.LastTabWidth = m_S1PrintPreviewControl.PreviewOutlineTabWidth
                ' The document is detached from the control before ClearHistory runs, with status
                ' text shown before and after it.
                m_S1PrintPreviewControl.Document = Nothing
                AddInModule.Logger.ShowStatusText(ResourceLoader.GetString(60678), ResourceLoader.GetString(60890), ResourceLoader.GetString(60937))
                AddInModule.PrintSettings.ClearHistory("", "")
                AddInModule.Logger.ShowStatusText(ResourceLoader.GetString(60678), ResourceLoader.GetString(60890), ResourceLoader.GetString(61000))
            Else
                ' Until PreviewReady or other code sets AddInModule.IsInitialized, closing is
                ' refused with a beep.
                Beep()
                e.Cancel = True
            End If
        End If
    End Sub

    Private Sub tbPageLayoutFacing_click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs)
        m_S1PrintPreviewControl.PreviewPane.PageLayout = PageLayoutEnum.TwoUp
        m_S1PrintPreviewControl.PreviewPane.Continuous = True
    End Sub

    Private Sub tbPageLayoutContinous_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs)
        ' Only Continuous is switched on, so the current page layout, single or two-up, is kept.
        m_S1PrintPreviewControl.PreviewPane.Continuous = True
    End Sub

    Private Sub tbPageLayoutNormal_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs)
        m_S1PrintPreviewControl.PreviewPane.PageLayout = PageLayoutEnum.SinglePage
        m_S1PrintPreviewControl.PreviewPane.Continuous = False
    End Sub

    ''' <summary>
    ''' Setting IsInitialized here is what later lets the Closing handler save settings and close.
    ''' </summary>
    Private Sub PreviewReady() Handles m_S1PrintPreviewControl.PreviewReady
        AddInModule.IsInitialized = True
        ' StartPageIdx is zero-based, so one is added; e.g. index 0 of 5 pages disables First and
        ' Previous and enables Next and Last, while a single page disables all four.
        Dim intFirstPage As Integer = m_PrintPreviewPane.StartPageIdx + 1
        Dim intPageCount As Integer = m_PrintPreviewPane.Pages.Count


        tbFirstPage.IsEnabled = intFirstPage > 1
        tbPreviousPage.IsEnabled = intFirstPage > 1
        tbNextPage.IsEnabled = intFirstPage < intPageCount
        tbLastPage.IsEnabled = intFirstPage < intPageCount
        RaiseEvent Ready()
    End Sub

    Private Sub tbZoomIn_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs)
        ' UpdateStatus reselects the combo item from the zoom saved in the settings, which the
        ' pane's PropertyChanged handler keeps current.
        m_S1PrintPreviewControl.PreviewPane.DoZoomIn()

        UpdateStatus()
    End Sub

    Private Sub tbZoomOut_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs)
        m_S1PrintPreviewControl.PreviewPane.DoZoomOut()

        UpdateStatus()
    End Sub

    Private Sub tbSave_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs)
        m_S1PrintPreviewControl.Save("")
    End Sub

    Private Sub tbPrint_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs)
        m_S1PrintPreviewControl.Print(True)
    End Sub

    Private Sub tbFirstPage_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs)
        m_S1PrintPreviewControl.PreviewPane.DoScrollTop()
    End Sub

    Private Sub tbPreviousPage_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs)
        m_S1PrintPreviewControl.PreviewPane.DoGoPreviousPage()

        UpdateStatus()

    End Sub
    Private Sub tbNextPage_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs)
        m_S1PrintPreviewControl.PreviewPane.DoGoNextPage()

        UpdateStatus()
    End Sub

    Private Sub tbLastPage_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs)
        m_S1PrintPreviewControl.PreviewPane.DoScrollBottom()

        UpdateStatus()
    End Sub
    ''' <summary>
    ''' Selects the combo item matching the zoom saved in AddInModule.PrintSettings.Settings, adding
    ''' an item and re-sorting the list when a custom factor has no entry. Each selection raises
    ''' cboZoom_SelectionChanged, which applies the zoom only while m_FixUpdating is False.
    ''' </summary>
    Private Sub UpdateStatus()
        Dim blnIsExist As Boolean = False
        Dim boxItem As ComboBoxItem
        If AddInModule.PrintSettings.Settings.LastZoomMode = ZoomModeEnum.Custom Then
            For Each boxItem In cboZoom.Items
                ' Late-bound comparison of the factor entries only, as a mode's number can equal a
                ' factor; the first matching item wins.
                If Not TypeOf boxItem.Tag Is ZoomModeEnum AndAlso boxItem.Tag = AddInModule.PrintSettings.Settings.LastZoomFactor Then
                    cboZoom.SelectedItem = boxItem
                    blnIsExist = True
                    Exit For
                End If
            Next
            ' When the saved factor has no item, e.g. 1.5, an item labelled 150 followed by the
            ' suffix resource is added and the whole list is rebuilt in key order.
            If Not blnIsExist Then

                ' Keys are compared as strings: mode items are keyed by their labels and factors
                ' by Tag.ToString, so 1.5 lands between "1" and "2" while the labels fall wherever
                ' their text sorts; Add throws if a key appears twice.
                Dim sortedItems As New System.Collections.Generic.SortedList(Of String, ComboBoxItem)  '順番符き
                boxItem = New ComboBoxItem
                boxItem.Tag = AddInModule.PrintSettings.Settings.LastZoomFactor
                boxItem.Content = AddInModule.PrintSettings.Settings.LastZoomFactor * 100 & ResourceLoader.GetString(17437)
                cboZoom.Items.Add(boxItem)
                For Each boxItem In cboZoom.Items

                    If TypeOf boxItem.Tag Is ZoomModeEnum Then
                        If boxItem.Tag = ZoomModeEnum.ActualSize Then
                            sortedItems.Add(ResourceLoader.GetString(60804), boxItem)
                        ElseIf boxItem.Tag = ZoomModeEnum.PageWidth Then
                            sortedItems.Add(ResourceLoader.GetString(60827), boxItem)
                        ElseIf boxItem.Tag = ZoomModeEnum.TextWidth Then
                            sortedItems.Add(ResourceLoader.GetString(60848), boxItem)
                        ElseIf boxItem.Tag = ZoomModeEnum.WholePage Then
                            sortedItems.Add(ResourceLoader.GetString(60869), boxItem)
                        End If
                    Else
                        sortedItems.Add(boxItem.Tag.ToString, boxItem)
                    End If

                Next

                cboZoom.Items.Clear()  '更新

                For irow As Integer = 0 To sortedItems.Count - 1

                    boxItem = sortedItems(sortedItems.Keys.Item(irow))
                    If TypeOf boxItem.Tag Is ZoomModeEnum Then
                        If boxItem.Tag = ZoomModeEnum.ActualSize Then
                            boxItem.Content = ResourceLoader.GetString(60804)
                        ElseIf boxItem.Tag = ZoomModeEnum.PageWidth Then
                            boxItem.Content = ResourceLoader.GetString(60827)
                        ElseIf boxItem.Tag = ZoomModeEnum.TextWidth Then
                            boxItem.Content = ResourceLoader.GetString(60848)
                        ElseIf boxItem.Tag = ZoomModeEnum.WholePage Then
                            boxItem.Content = ResourceLoader.GetString(60869)
                        End If
                    Else
                        ' Labels are recomputed from the tag, e.g. 0.25 becomes 25 followed by the
                        ' suffix resource.
                        boxItem.Content = boxItem.Tag * 100 & ResourceLoader.GetString(17437)
                    End If
                    cboZoom.Items.Add(boxItem)

                Next

            End If

        Else
            ' In any other mode only the mode items are checked; if none matches the saved mode,
            ' the selection is left as it was.
            For Each boxItem In cboZoom.Items
                If TypeOf boxItem.Tag Is ZoomModeEnum AndAlso boxItem.Tag = AddInModule.PrintSettings.Settings.LastZoomMode Then
                    cboZoom.SelectedItem = boxItem
                    blnIsExist = True
                    Exit For
                End If
            Next

        End If


    End Sub


    Private Sub m_PrintPreviewPane_PropertyChanged(ByVal sender As Object, ByVal e As System.ComponentModel.PropertyChangedEventArgs) Handles m_PrintPreviewPane.PropertyChanged
        ' The flag covers the whole handler so the combo selections made through UpdateStatus do
        ' not feed back into the control's zoom.
        m_FixUpdating = True
        Select Case e.PropertyName

            ' These two property names refresh the page text, formatted from the one-based first
            ' visible page and the page count, and set the navigation buttons by the same rules as
            ' PreviewReady.
            Case ResourceLoader.GetString(61027), ResourceLoader.GetString(61052)

                Dim intFrstPgNd As Integer = m_PrintPreviewPane.StartPageIdx + 1
                Dim intLastPgNd As Integer = m_PrintPreviewPane.Pages.Count
                txtPage.Text = String.Format(ResourceLoader.GetString(61095), intFrstPgNd, intLastPgNd)
                tbFirstPage.IsEnabled = intFrstPgNd > 1
                tbPreviousPage.IsEnabled = intFrstPgNd > 1
                tbNextPage.IsEnabled = intFrstPgNd < intLastPgNd
                tbLastPage.IsEnabled = intFrstPgNd < intLastPgNd


            Case ResourceLoader.GetString(29717)
                ' Zoom changes from any source, such as the zoom in and out buttons, are copied
                ' into the settings so UpdateStatus can show them in the combo.
                AddInModule.PrintSettings.Settings.LastZoomMode = m_PrintPreviewPane.ZoomMode
                AddInModule.PrintSettings.Settings.LastZoomFactor = m_PrintPreviewPane.ZoomFactor
                UpdateStatus()


            Case ResourceLoader.GetString(29734)
                AddInModule.PrintSettings.Settings.LastZoomMode = m_PrintPreviewPane.ZoomMode
                AddInModule.PrintSettings.Settings.LastZoomFactor = m_PrintPreviewPane.ZoomFactor
                UpdateStatus()

        End Select
        m_FixUpdating = False
    End Sub
End Class
End Namespace
