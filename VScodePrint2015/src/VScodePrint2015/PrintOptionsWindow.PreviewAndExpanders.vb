' Builds the sample page shown in the print options window, and manages the window's expandable
' option sections. RefreshPreview reads the language chosen in cboPreviewLanguage and fills
' _previewLines with that language's sample text. It then lets BuildPageEntries put outline
' entries into _sortedItems and hands both to CodePrintSession.SampleDocument, whose result
' becomes the preview control's document. Expander_Expanded loads a section's controls the first
' time it opens, then walks its sibling expanders, while Expander_Collapsed keeps _activeExpander
' in step. _isBuildingPreview and _isExpandingSection are shared flags that stop nested calls from
' repeating the work of the call already running.
Imports C1.C1Report
Imports C1.Win.C1Preview
Imports System.Drawing.Printing
Imports BelveNex.Outlines
Imports System.Windows.Controls
Imports System.Windows.Input
Imports EnvDTE
Imports Support


Namespace VScodePrint2015
Partial Friend Class PrintOptionsWindow

#Region "Variables"

    ''' <summary>
    ''' Set by Expander_Expanded when it opens a section. Expander_Collapsed resets it to Nothing,
    ''' except for collapses that arrive while an expand is still being processed.
    ''' </summary>
    Private _activeExpander As Expander
#End Region

#Region "Other Routines"

    ''' <summary>
    ''' Rebuilds the sample preview from scratch. The language comes from the combo box selection,
    ''' and the text and outline entries built here are passed together to
    ''' CodePrintSession.SampleDocument. A call made while a build is already running returns at
    ''' once without touching the preview control.
    ''' </summary>
    Friend Sub RefreshPreview(Optional ByVal force As Boolean = False, Optional ByVal style As ParseContext.ContextStyle = ParseContext.ContextStyle.FSharp)
        ' This default is kept when the combo box has no item, or when its item is not a
        ' ComboItem.
        Dim language As ParseContext.ContextStyle = ParseContext.ContextStyle.VisualBasic

        ' A fresh session is made for each refresh. Only its SampleDocument is used, to turn the
        ' chosen language, outline entries and sample lines into the document shown.
        Dim session As New CodePrintSession()

        Dim selectedItem As ComboItem = Nothing
        Dim sProcName As String = ""

#Region "Setup variables"
        _sortedItems = New SortedList()
#End Region

        ' Re-entry guard: a refresh requested while another is building is dropped, not queued.
        If _isBuildingPreview Then
            Return
        End If

        ' The flag is set before any control is touched, and the Finally block below clears it
        ' again even if building the document throws.
        _isBuildingPreview = True

#Region "Handle the change in the selected item"
        ' DirectCast of Nothing yields Nothing, but a SelectedItem of another type throws
        ' InvalidCastException. The empty Catch swallows that, so selectedItem stays Nothing and
        ' the Visual Basic default is kept.
        Try
            selectedItem = DirectCast(cboPreviewLanguage.SelectedItem, ComboItem)
        Catch
        End Try
        If selectedItem IsNot Nothing Then
            ' CInt turns Value into an Integer that is then cast to ContextStyle. The combo items
            ' therefore need to carry the enum's numeric values, not member names or display text.
            language = CType(CInt(selectedItem.Value), ParseContext.ContextStyle)
        End If
#End Region

        Try
            Try
                ' The control is hidden while it is reconfigured and refilled, and shown again
                ' only after the new document is assigned. If anything below throws, it stays
                ' hidden until a later refresh succeeds.
                S1PrintPreviewControl.Visible = False

                With S1PrintPreviewControl
                    ' The permitted preview actions come from a fixed numeric flags value cast to
                    ' C1PreviewActionFlags, so changing them means changing that number rather
                    ' than combining named flags.
                    .AvailablePreviewActions = CType(40894496L, C1.Win.C1Preview.C1PreviewActionFlags)
                    .ShowNavigationPanel = False
                    .ShowPrintableArea = False
                    ' The control is disabled, so the sample can be looked at but not interacted
                    ' with.
                    .Enabled = False
                    .ZoomMode = C1.Win.C1Preview.ZoomModeEnum.Custom

#Region " Setup PreviewText collection "
                    ' The list is cleared first so each refresh holds only the chosen language's
                    ' sample. A ContextStyle value with no branch below leaves the list empty.
                    _previewLines.Clear()

                    ' Each branch adds the sample in display order, one entry per Add, with empty
                    ' strings giving blank entries between blocks. Keys repeat within and across
                    ' samples (12606 appears in several), so whatever stands behind one key shows
                    ' up in every place it is listed.
                    If language = ParseContext.ContextStyle.VisualBasic Then
                        With _previewLines
                            .Add(ResourceLoader.kr(48993))
                            .Add(ResourceLoader.kr(49026))
                            .Add(ResourceLoader.kr(49073))
                            .Add("")
                            .Add(ResourceLoader.kr(49132))
                            .Add(ResourceLoader.kr(20049))
                            .Add(ResourceLoader.kr(49227))
                            .Add(ResourceLoader.kr(49254))
                            .Add(ResourceLoader.kr(49297))
                            .Add(ResourceLoader.kr(49360))
                            .Add(ResourceLoader.kr(49377))
                            .Add(ResourceLoader.kr(49420))
                            .Add("")
                            .Add(ResourceLoader.kr(49503))
                            .Add(ResourceLoader.kr(49564))
                            .Add(ResourceLoader.kr(49649))
                            .Add(ResourceLoader.kr(49672))
                            .Add(ResourceLoader.kr(49763))

                            .Add(ResourceLoader.kr(49858))
                            .Add(ResourceLoader.kr(49891))
                            .Add("")
                            .Add(ResourceLoader.kr(49914))
                        End With

                    ElseIf language = ParseContext.ContextStyle.VBScript Then
                        With _previewLines
                            .Add(ResourceLoader.kr(49941))
                            .Add(ResourceLoader.kr(12598))
                            .Add(ResourceLoader.kr(50006))
                            .Add(ResourceLoader.kr(20849))
                            .Add(ResourceLoader.kr(50057))
                            .Add(ResourceLoader.kr(50136))
                            .Add(ResourceLoader.kr(50161))
                            .Add(ResourceLoader.kr(50250))
                            .Add(ResourceLoader.kr(50275))
                            .Add(ResourceLoader.kr(50320))
                            .Add("")
                            .Add(ResourceLoader.kr(50367))
                            .Add(ResourceLoader.kr(50519))
                            .Add(ResourceLoader.kr(50542))
                            .Add(ResourceLoader.kr(50593))
                            .Add(ResourceLoader.kr(50646))
                            .Add(ResourceLoader.kr(50782))
                            .Add(ResourceLoader.kr(12606))
                        End With
                    ElseIf language = ParseContext.ContextStyle.CSharp Then
                        ' The C# and JavaScript samples share most of their keys and have nineteen
                        ' entries each. Both get the same outline start lines, 9 and 15, below.
                        With _previewLines
                            .Add(ResourceLoader.kr(50918))
                            .Add(ResourceLoader.kr(50945))
                            .Add("")
                            .Add(ResourceLoader.kr(50994))
                            .Add(ResourceLoader.kr(51015))
                            .Add(ResourceLoader.kr(51074))
                            .Add(ResourceLoader.kr(51107))

                            .Add(ResourceLoader.kr(51128))
                            .Add(ResourceLoader.kr(51155))
                            .Add(ResourceLoader.kr(51218))
                            .Add(ResourceLoader.kr(51309))
                            .Add(ResourceLoader.kr(51342))
                            .Add(ResourceLoader.kr(51353))

                            .Add(ResourceLoader.kr(51128))
                            .Add(ResourceLoader.kr(51378))
                            .Add(ResourceLoader.kr(51461))
                            .Add(ResourceLoader.kr(51342))
                            .Add(ResourceLoader.kr(51534))
                            .Add(ResourceLoader.kr(12606))
                        End With
                    ElseIf language = ParseContext.ContextStyle.JavaScript Then
                        With _previewLines
                            .Add(ResourceLoader.kr(50918))
                            .Add(ResourceLoader.kr(50945))
                            .Add(ResourceLoader.kr(51541))
                            .Add(ResourceLoader.kr(51598))
                            .Add(ResourceLoader.kr(51015))
                            .Add(ResourceLoader.kr(51074))
                            .Add(ResourceLoader.kr(51107))
                            .Add(ResourceLoader.kr(51617))
                            .Add(ResourceLoader.kr(51155))
                            .Add(ResourceLoader.kr(51218))
                            .Add(ResourceLoader.kr(51309))
                            .Add(ResourceLoader.kr(51342))
                            .Add(ResourceLoader.kr(51353))
                            .Add(ResourceLoader.kr(51617))
                            .Add(ResourceLoader.kr(51378))
                            .Add(ResourceLoader.kr(51461))
                            .Add(ResourceLoader.kr(51342))
                            .Add(ResourceLoader.kr(51534))
                            .Add(ResourceLoader.kr(12606))
                        End With

                    ElseIf language = ParseContext.ContextStyle.FSharp Then

                        ' Like the C++, ASPX and HTML samples, this one gets no outline entries
                        ' below, so SampleDocument receives an empty _sortedItems for it.
                        With _previewLines
                            .Add(ResourceLoader.kr(51642))
                            .Add(ResourceLoader.kr(51838))
                            .Add(ResourceLoader.kr(51851))
                            .Add(ResourceLoader.kr(51918))
                            .Add("")
                            .Add(ResourceLoader.kr(51935))
                            .Add(ResourceLoader.kr(52018))
                            .Add(ResourceLoader.kr(52063))
                            .Add(ResourceLoader.kr(52084))


                            .Add(ResourceLoader.kr(52127))
                            .Add(ResourceLoader.kr(52204))
                            .Add(ResourceLoader.kr(52063))

                            .Add(ResourceLoader.kr(52227))
                            .Add(ResourceLoader.kr(52282))
                            .Add(ResourceLoader.kr(52337))
                            .Add(ResourceLoader.kr(52204))
                            .Add(ResourceLoader.kr(52392))
                            .Add("")
                            .Add(ResourceLoader.kr(52417))
                            .Add(ResourceLoader.kr(52018))
                            .Add(ResourceLoader.kr(52063))
                            .Add(ResourceLoader.kr(52494))
                            .Add(ResourceLoader.kr(52227))
                            .Add(ResourceLoader.kr(52204))
                            .Add(ResourceLoader.kr(52063))
                            .Add(ResourceLoader.kr(52551))
                            .Add(ResourceLoader.kr(52282))
                            .Add(ResourceLoader.kr(52204))
                            .Add(ResourceLoader.kr(52063))
                            .Add(ResourceLoader.kr(52337))
                            .Add(ResourceLoader.kr(52204))
                            .Add(ResourceLoader.kr(52392))
                            .Add("")
                            .Add(ResourceLoader.kr(52630))
                            .Add(ResourceLoader.kr(52645))
                            .Add(ResourceLoader.kr(52777))
                            .Add("")
                            .Add(ResourceLoader.kr(52794))
                            .Add(ResourceLoader.kr(52813))
                        End With
                    ElseIf language = ParseContext.ContextStyle.CPlusPlus Then
                        With _previewLines
                            .Add(ResourceLoader.kr(35223))
                            .Add(ResourceLoader.kr(52828))
                            .Add(ResourceLoader.kr(52877))
                            .Add(ResourceLoader.kr(52882))
                            .Add(ResourceLoader.kr(52933))
                            .Add(ResourceLoader.kr(52972))
                            .Add(ResourceLoader.kr(53017))
                            .Add(ResourceLoader.kr(12606))
                            .Add(ResourceLoader.kr(14139))
                            .Add(ResourceLoader.kr(53060))
                            .Add(ResourceLoader.kr(53077))
                            .Add(ResourceLoader.kr(12606))
                            .Add(ResourceLoader.kr(14139))
                            .Add(ResourceLoader.kr(53116))
                            .Add(ResourceLoader.kr(53127))
                            .Add(ResourceLoader.kr(53234))
                            .Add(ResourceLoader.kr(53277))
                            .Add(ResourceLoader.kr(53316))
                            .Add(ResourceLoader.kr(53363))
                            .Add(ResourceLoader.kr(12606))
                            .Add(ResourceLoader.kr(14139))
                            .Add(ResourceLoader.kr(53438))
                            .Add(ResourceLoader.kr(53475))
                            .Add(ResourceLoader.kr(12606))
                            .Add("")
                            .Add(ResourceLoader.kr(53528))
                            .Add(ResourceLoader.kr(53555))
                            .Add(ResourceLoader.kr(53586))
                            .Add(ResourceLoader.kr(53643))
                            .Add(ResourceLoader.kr(12606))
                            .Add(ResourceLoader.kr(14139))
                            .Add(ResourceLoader.kr(53678))
                            .Add(ResourceLoader.kr(53709))
                            .Add(ResourceLoader.kr(53738))
                            .Add(ResourceLoader.kr(12606))
                            .Add(ResourceLoader.kr(14139))
                            .Add(ResourceLoader.kr(53779))
                            .Add(ResourceLoader.kr(53798))
                            .Add(ResourceLoader.kr(53837))
                            .Add(ResourceLoader.kr(12606))
                            .Add(ResourceLoader.kr(14139))
                            .Add(ResourceLoader.kr(53878))
                            .Add(ResourceLoader.kr(53897))
                            .Add(ResourceLoader.kr(53992))
                            .Add(ResourceLoader.kr(54043))
                            .Add(ResourceLoader.kr(12606))
                        End With
                    ElseIf language = ParseContext.ContextStyle.Aspx Then
                        With _previewLines

                            .Add(ResourceLoader.kr(54102))
                            .Add(ResourceLoader.kr(54121))
                            .Add(ResourceLoader.kr(54156))
                            .Add(ResourceLoader.kr(54211))

                            .Add(ResourceLoader.kr(54276))
                            .Add(ResourceLoader.kr(54357))
                            .Add("")

                            .Add(ResourceLoader.kr(54416))
                            .Add("")
                            .Add(ResourceLoader.kr(54662))
                            .Add(ResourceLoader.kr(54751))
                            .Add(ResourceLoader.kr(54798))
                            .Add(ResourceLoader.kr(54911))
                            .Add(ResourceLoader.kr(54930))
                            .Add(ResourceLoader.kr(54947))
                            .Add(ResourceLoader.kr(55040))
                            .Add(ResourceLoader.kr(55063))
                            .Add(ResourceLoader.kr(55172))
                            .Add(ResourceLoader.kr(55197))
                            .Add(ResourceLoader.kr(55234))
                            .Add(ResourceLoader.kr(55277))
                            .Add(ResourceLoader.kr(55352))
                            .Add(ResourceLoader.kr(55427))
                            .Add(ResourceLoader.kr(55172))
                            .Add(ResourceLoader.kr(55454))
                            .Add(ResourceLoader.kr(55505))
                            .Add(ResourceLoader.kr(55546))
                            .Add(ResourceLoader.kr(55633))
                            .Add(ResourceLoader.kr(55427))
                            .Add(ResourceLoader.kr(55706))
                            .Add(ResourceLoader.kr(55749))
                            .Add(ResourceLoader.kr(55828))
                            .Add(ResourceLoader.kr(55895))
                            .Add(ResourceLoader.kr(55992))
                            .Add(ResourceLoader.kr(56017))

                            .Add(ResourceLoader.kr(56040))
                            .Add(ResourceLoader.kr(56059))

                        End With
                    ElseIf language = ParseContext.ContextStyle.Html Then
                        With _previewLines
                            .Add(ResourceLoader.kr(56074))
                            .Add(ResourceLoader.kr(56091))
                            .Add(ResourceLoader.kr(56144))


                            .Add(ResourceLoader.kr(56203))
                            .Add(ResourceLoader.kr(56268))

                            .Add(ResourceLoader.kr(56307))


                            .Add(ResourceLoader.kr(56376))
                            .Add(ResourceLoader.kr(56435))
                            .Add(ResourceLoader.kr(56504))
                            .Add(ResourceLoader.kr(56551))
                            .Add(ResourceLoader.kr(56638))
                            .Add(ResourceLoader.kr(56715))
                            .Add(ResourceLoader.kr(56764))
                            .Add(ResourceLoader.kr(56789))

                            .Add(ResourceLoader.kr(56818))
                            .Add(ResourceLoader.kr(57014))
                            .Add(ResourceLoader.kr(57051))
                            .Add(ResourceLoader.kr(57120))
                            .Add(ResourceLoader.kr(57177))
                            .Add(ResourceLoader.kr(57250))
                            .Add(ResourceLoader.kr(57319))
                            .Add(ResourceLoader.kr(57396))
                            .Add(ResourceLoader.kr(57471))

                            .Add(ResourceLoader.kr(57548))
                            .Add(ResourceLoader.kr(57682))
                            .Add(ResourceLoader.kr(57890))
                            .Add(ResourceLoader.kr(58102))
                            .Add(ResourceLoader.kr(58314))
                            .Add(ResourceLoader.kr(58357))
                            .Add(ResourceLoader.kr(58396))

                            .Add(ResourceLoader.kr(58431))
                            .Add(ResourceLoader.kr(58454))
                            .Add(ResourceLoader.kr(14139))

                        End With
                    End If

#End Region

#Region "Collapse all FV"
                    ' Entries are created only for Visual Basic, C#, JavaScript and VBScript; for
                    ' every other language _sortedItems keeps the empty list made at the top of
                    ' the method. These start numbers go into the same SampleDocument call as the
                    ' sample text, so adding or removing sample entries above them may mean
                    ' changing these numbers too.
                    If language = ParseContext.ContextStyle.VisualBasic Then
                        ' This gives one entry, from 17 through 27.
                        Call Me.BuildPageEntries(New Integer() {17})

                    ElseIf language = ParseContext.ContextStyle.CSharp Then
                        ' For example, {9, 15} adds two entries with keys 9 and 15, and their EndLine
                        ' values are 19 and 25.
                        Call Me.BuildPageEntries(New Integer() {9, 15})

                    ElseIf language = ParseContext.ContextStyle.JavaScript Then
                        ' These are the same two entries as for C#: 9 to 19 and 15 to 25.
                        Call Me.BuildPageEntries(New Integer() {9, 15})

                    ElseIf language = ParseContext.ContextStyle.VBScript Then
                        ' This gives one entry, from 1 through 11.
                        Call Me.BuildPageEntries(New Integer() {1})

                    End If
#End Region

                    ' The document is built from the language, the outline entries and the sample
                    ' lines together. Assigning it replaces whatever the preview showed before.
                    S1PrintPreviewControl.PrintDocument = session.SampleDocument(language, _sortedItems, _previewLines)

                    ' This is reached only when every step above succeeded.
                    .Visible = True
                End With
            Catch exc As Exception
                ' sProcName is always "" at this point.
                AddInModule.HandleError(exc, sProcName)
            End Try

        Finally
            ' The flag is cleared in Finally so that a failure anywhere in the build, including
            ' inside the error handler, cannot leave later refreshes blocked by the guard.
            _isBuildingPreview = False
        End Try
        _isBuildingPreview = False
    End Sub

    ''' <summary>
    ''' Replaces the contents of _sortedItems with one outline entry per number, keyed by that
    ''' number, so the SortedList keeps them in ascending order whatever order they are passed in.
    ''' An empty array clears the list and adds nothing. A repeated number makes SortedList.Add
    ''' throw ArgumentException on its second copy.
    ''' </summary>
    Friend Sub BuildPageEntries(ParamArray ByVal sectionNumbers() As Integer)
        ' Clearing first makes the method replace rather than append, so calling it twice with
        ' {17} still leaves a single entry.
        _sortedItems.Clear()

        Dim ItemCounter As Integer
        Dim entry As AddInModule.OutlineItem

        ' LBound and UBound cover the whole array. For {9, 15} the loop runs with ItemCounter 0
        ' and 1; for an empty array UBound is -1, so the body never runs.
        For ItemCounter = LBound(sectionNumbers) To UBound(sectionNumbers)

            entry = New AddInModule.OutlineItem

            ' With Name empty and Codeelement Nothing, these entries are not tied to any code
            ' model element.
            entry.Name = ""

            entry.StartLine = sectionNumbers(ItemCounter)

            ' EndLine is always 10 above StartLine; for section 17 that gives 27.
            entry.EndLine = sectionNumbers(ItemCounter) + 10

            ' Every entry is marked as a function in the EnvDTE code model, whatever the sample's
            ' language.
            entry.Kind = vsCMElement.vsCMElementFunction

            entry.Codeelement = Nothing

            ' The key is the same number stored in StartLine.
            _sortedItems.Add(sectionNumbers(ItemCounter), entry)

        Next ItemCounter
    End Sub

    ''' <summary>
    ''' RefreshPreview hides this preview control, configures it and gives it a new document on each
    ''' refresh.
    ''' </summary>
    Friend WithEvents S1PrintPreviewControl As BelveNex.PrintPreview.S1PrintPreviewControl

#Region "Handle the MouseDown event"

    ''' <summary>
    ''' Lets the user move the window by pressing the left button on any part of it that raises
    ''' MouseDown.
    ''' </summary>
    Private Sub Window_MouseDown(sender As Object, e As System.Windows.Input.MouseButtonEventArgs) Handles Me.MouseDown
        ' Only the left button starts a drag; other buttons do nothing here.
        If e.LeftButton = MouseButtonState.Pressed Then

            ' Mouse capture is released first, so the message sent next can hand the press over to
            ' the window's caption handling.
            ReleaseCapture()

            ' drag the window as if its title bar were held down
            Dim source As System.Windows.Interop.HwndSource = DirectCast(System.Windows.PresentationSource.FromVisual(Me), System.Windows.Interop.HwndSource)
            ' The message goes to this WPF window's native handle, taken from its HwndSource.
            Dim windowHandle As IntPtr = source.Handle
            ' WM_NCLBUTTONDOWN with HT_CAPTION reports a left press on the title bar, so the
            ' system starts its normal window-move loop.
            SendMessage(windowHandle, WM_NCLBUTTONDOWN, HT_CAPTION, 0)
        End If
    End Sub

#End Region

    ''' <summary>
    ''' Closes the window through the base class Close.
    ''' </summary>
    Private Sub CloseWindow()
        MyBase.Close()
    End Sub

    ''' <summary>
    ''' All expanders, the dialog buttons and three labels go to ControlBinder.Localize in one
    ''' array, together with the window. A new control that needs the same treatment has to be added
    ''' to this list.
    ''' </summary>
    Private Sub BindControls()
        AddInModule.ControlBinder.Localize(Me, New Object() {btnCancel, btnDone, btnRestore, btnSaveAs, expAlternativeLineColor, expBitmaps, expConnectingLines, expCoversheet, expDividers, expExcludeFilesAndFolders, expFontsAndColors, expGeneral, expIndex, expLineNumbers, expPageHeaderFooter, expPageLayout, expTOC, expWatermark, lblExpanderTitle, lblOutputDevice, lblPreviewLanguage})
    End Sub

#End Region

#Region "Form Handlers"

#Region "Generic Methods"

#Region "Sub Expander_Collapsed"

    ''' <summary>
    ''' Collapses started by Expander_Expanded arrive while _isExpandingSection is True. They must not
    ''' clear _activeExpander, which already points at the newly opened section.
    ''' </summary>
    Private Sub Expander_Collapsed(sender As Object, e As System.Windows.RoutedEventArgs)
        ' While Expander_Expanded is running, _isExpandingSection is True, and collapse events
        ' only have Handled set to False so they keep routing.
        If Me._isExpandingSection Then
            e.Handled = False
        Else
            ' Outside an expand, closing a section leaves no section active.
            Me._activeExpander = Nothing
        End If
    End Sub

#End Region

#Region "Sub Expander_Expanded"

    ''' <summary>
    ''' Handles a section opening. On its first expansion its controls are loaded, then every
    ''' sibling expander other than the sender gets a late-bound property set to False.
    ''' _isExpandingSection stays raised for the whole handler, so Expanded and Collapsed events
    ''' raised by that work leave _activeExpander alone.
    ''' </summary>
    Private Sub Expander_Expanded(sender As Object, e As System.Windows.RoutedEventArgs)
        ' A nested Expanded event is left unhandled so it keeps routing, and the outer call does
        ' all the work.
        If Me._isExpandingSection Then
            e.Handled = False
            Return
        End If
        ' The flag is set before loading or touching siblings, and cleared near the end of this
        ' method.
        Me._isExpandingSection = True

        ' The section is recorded before any load runs, so it is already active while its controls
        ' are being bound.
        Me._activeExpander = DirectCast(sender, Expander)

        ' Each section has its own one-shot flag, and once it is set, expanding that section again
        ' skips the load. SuppressOptionEvents is True only while the load runs.
        If sender Is Me.expAlternativeLineColor AndAlso Not Me._alternativeLineColorsLoaded Then
            AddInModule.SuppressOptionEvents = True
            Me.BindAlternativeLineColors()
            Me._alternativeLineColorsLoaded = True
            AddInModule.SuppressOptionEvents = False
        ElseIf sender Is Me.expBitmaps AndAlso Not Me._bitmapsLoaded Then
            AddInModule.SuppressOptionEvents = True
            Me.BindBitmapOptions()
            Me._bitmapsLoaded = True
            AddInModule.SuppressOptionEvents = False
        ElseIf sender Is Me.expConnectingLines AndAlso Not Me._connectingLinesLoaded Then
            AddInModule.SuppressOptionEvents = True
            Me.BindConnectingLines()
            Me._connectingLinesLoaded = True
            AddInModule.SuppressOptionEvents = False

        ElseIf sender Is Me.expCoversheet AndAlso Not Me._coversheetLoaded Then
            AddInModule.SuppressOptionEvents = True
            Me.BindCoversheetOptions()
            Me._coversheetLoaded = True
            AddInModule.SuppressOptionEvents = False

        ElseIf sender Is Me.expDividers AndAlso Not Me._dividersLoaded Then
            AddInModule.SuppressOptionEvents = True
            Me.InitializeDividerTab()
            Me._dividersLoaded = True
            AddInModule.SuppressOptionEvents = False
        ElseIf sender Is Me.expExcludeFilesAndFolders AndAlso Not Me._excludeFilesLoaded Then
            AddInModule.SuppressOptionEvents = True
            Me.InitializeExcludeBox()
            Me._excludeFilesLoaded = True
            AddInModule.SuppressOptionEvents = False

        ElseIf sender Is Me.expFontsAndColors AndAlso Not Me._fontsAndColorsLoaded Then
            AddInModule.SuppressOptionEvents = True
            Me.InitializeColorTab()
            Me._fontsAndColorsLoaded = True
            AddInModule.SuppressOptionEvents = False

        ElseIf sender Is Me.expGeneral AndAlso Not Me._generalLoaded Then
            AddInModule.SuppressOptionEvents = True
            Me.BindOutputOptions()
            Me._generalLoaded = True
            AddInModule.SuppressOptionEvents = False

        ElseIf sender Is Me.expIndex AndAlso Not Me._indexLoaded Then
            AddInModule.SuppressOptionEvents = True
            Me.InitializeIndexOptions()
            Me._indexLoaded = True
            AddInModule.SuppressOptionEvents = False
        ElseIf sender Is Me.expLineNumbers AndAlso Not Me._lineNumbersLoaded Then
            AddInModule.SuppressOptionEvents = True
            Me.BindLineNumberOptions()
            Me._lineNumbersLoaded = True
            AddInModule.SuppressOptionEvents = False

        ElseIf sender Is Me.expPageHeaderFooter AndAlso Not Me._pageHeaderFooterLoaded Then
            AddInModule.SuppressOptionEvents = True
            Me.LoadHeaderFooterItems()
            Me._pageHeaderFooterLoaded = True
            AddInModule.SuppressOptionEvents = False

        ElseIf sender Is Me.expPageLayout AndAlso Not Me._pageLayoutLoaded Then
            AddInModule.SuppressOptionEvents = True
            Me.InitializePageSetup()
            Me._pageLayoutLoaded = True
            AddInModule.SuppressOptionEvents = False

        ElseIf sender Is Me.expTOC AndAlso Not Me._tocLoaded Then
            AddInModule.SuppressOptionEvents = True
            Me.LoadTocOptions()
            Me._tocLoaded = True
            AddInModule.SuppressOptionEvents = False

        ElseIf sender Is Me.expWatermark AndAlso Not Me._watermarkLoaded Then
            AddInModule.SuppressOptionEvents = True
            Me.LoadWatermarkOptions()
            Me._watermarkLoaded = True
            AddInModule.SuppressOptionEvents = False

        End If

        ' The sender must be an Expander here, as the cast above already requires.
        Dim senderExpander As Expander = DirectCast(sender, Expander)
        ' Parent is typed Object, and all access below is late-bound through CallByName. Any
        ' container type works if it has the member named by ResourceLoader.kr(58473) and that
        ' member can be enumerated.
        Dim parentPanel As Object = senderExpander.Parent
        ' CallByName with CallType.Get reads that member, and For Each walks every child it
        ' returns, including non-expanders, which the next check skips.
        For Each sibling As Object In CallByName(parentPanel, ResourceLoader.kr(58473), CallType.Get)
            If TypeOf sibling Is Expander Then
                ' Siblings are matched by comparing the value of the member named by
                ' ResourceLoader.kr(23937), not by reference. The sender has an equal value and is
                ' skipped. Every other expander whose value differs has the member named by
                ' ResourceLoader.kr(58484) set to False through CallType.Let.
                If CallByName(sibling, ResourceLoader.kr(23937), CallType.Get) <> CallByName(sender, ResourceLoader.kr(23937), CallType.Get) Then CallByName(sibling, ResourceLoader.kr(58484), CallType.Let, False)
            End If
        Next

        ' The flag is cleared once the siblings are handled, so later clicks on other sections are
        ' processed normally.
        Me._isExpandingSection = False

        ' Marking the event handled stops this Expanded event from bubbling up to parent elements.
        e.Handled = True

    End Sub

#End Region

#End Region

#Region "Properties"

    ''' <summary>
    ''' Builds a fresh VB Collection of installed printer names on each read.
    ''' </summary>
    Private ReadOnly Property Printers As Collection
        Get
            Dim myCollection As New Collection
            Dim strItem As String
            ' InstalledPrinters is indexed from 0 to Count - 1. With no printers installed the
            ' loop does not run and the collection comes back empty.
            For i As Integer = 0 To System.Drawing.Printing.PrinterSettings.InstalledPrinters.Count - 1
                strItem = System.Drawing.Printing.PrinterSettings.InstalledPrinters.Item(i)
                ' Each name is also its key, so a printer can be looked up by name. Collection.Add
                ' throws ArgumentException if a key is already present.
                myCollection.Add(strItem, strItem)
            Next

            Return myCollection
        End Get
    End Property

#End Region

#End Region

End Class
End Namespace
