' Registers a Visual Studio menu command set for a code-printing extension and sends each click to
' a print, settings or dialog action. Initialize creates the single instance. Its private
' constructor wires up the connection object, the print session, the project item tracker and the
' manager window, validates the license, and then adds one OleMenuCommand per command ID under
' MenuGroup. On each command's BeforeQueryStatus, CommandStatusChanged sets the text and the
' enabled and visible state, and then CheckSolutionContext refreshes m_isSolutionLoaded from the
' solution UI context. MenuItemCallback maps the clicked ID to a kind and a layout, sets the page
' zoom, and runs print actions only when m_isSolutionLoaded is set. License checks fill
' m_regStatus and m_currentKey through CheckRegistration events, and the result sets
' AddInModule.IsCollated, which decides which menu items are enabled or visible.
Option Explicit On
Imports System.ComponentModel.Design
Imports System.Globalization
Imports System.IO
Imports System.Threading
Imports Microsoft.VisualStudio
Imports Microsoft.VisualStudio.Shell
Imports Microsoft.VisualStudio.Shell.Interop
Imports Support

Namespace VScodePrint2015

    ''' <summary>
    ''' Command handler
    ''' </summary>
    Public NotInheritable Class VScodePrintCommands
        Implements IDisposable

        Private Const ClassName As String = "VScodePrintCommands"

        ''' <summary>
        ''' These four IDs are registered with no click handler. They only receive captions from
        ''' SetCommandText, which reuses the resource keys that MenuItemCallback uses as error
        ''' context for the Current, All, Selected and Range kinds.
        ''' </summary>
        Private Const PrintSelect As UInteger = &H101UI
        Private Const PrintCurrFileAll As UInteger = &H102UI
        Private Const PrintCurrFileHighlighted As UInteger = &H103UI
        Private Const PrintSolutionAll As UInteger = &H104UI

        Private Const CmdMenuRoot As UInteger = &H100UI
        ''' <summary>
        ''' In each layout group the high digits pick the layout and the low two digits pick the
        ''' scope: 01 is current, 02 is all, 03 is selected and 04 is range. For example, &amp;H503
        ''' is DraftSelected, which MenuItemCallback maps to kind Selected and layout Draft.
        ''' Landscape and the groups after it have no range variant.
        ''' </summary>
        Private Const BorderlessCurrent As UInteger = &H401UI
        Private Const BorderlessAll As UInteger = &H402UI
        Private Const BorderlessSelected As UInteger = &H403UI
        Private Const BorderlessRange As UInteger = &H404UI
        Private Const DraftCurrent As UInteger = &H501UI
        Private Const DraftAll As UInteger = &H502UI
        Private Const DraftSelected As UInteger = &H503UI
        Private Const DraftRange As UInteger = &H504UI
        Private Const GrayscaleCurrent As UInteger = &H601UI
        Private Const GrayscaleAll As UInteger = &H602UI
        Private Const GrayscaleSelected As UInteger = &H603UI
        Private Const GrayscaleRange As UInteger = &H604UI
        Private Const LandscapeCurrent As UInteger = &H701UI
        Private Const LandscapeAll As UInteger = &H702UI
        Private Const LandscapeSelected As UInteger = &H703UI
        Private Const StandardCurrent As UInteger = &H801UI
        Private Const StandardAll As UInteger = &H802UI
        Private Const StandardSelected As UInteger = &H803UI
        Private Const DuplexCurrent As UInteger = &H901UI
        Private Const DuplexAll As UInteger = &H902UI
        Private Const DuplexSelected As UInteger = &H903UI
        Private Const PreviewCurrent As UInteger = &HA01UI
        Private Const PreviewAll As UInteger = &HA02UI
        Private Const PreviewSelected As UInteger = &HA03UI
        Private Const FitToPageCurrent As UInteger = &HB01UI
        Private Const FitToPageAll As UInteger = &HB02UI
        Private Const FitToPageSelected As UInteger = &HB03UI
        Private Const ColorCurrent As UInteger = &HC01UI
        Private Const ColorAll As UInteger = &HC02UI
        Private Const ColorSelected As UInteger = &HC03UI

        ''' <summary>
        ''' The D0x IDs are the non-print commands. None of them sets a layout, so the page zoom
        ''' keeps its previous value, except for CmdRegister, which sets its own zoom.
        ''' </summary>
        Private Const CmdRegister As UInteger = &HD01UI
        Private Const CmdHelp As UInteger = &HD02UI

        Private Const CmdWebsite As UInteger = &HD03UI
        Private Const CmdUpdate As UInteger = &HD04UI
        Private Const CmdAbout As UInteger = &HD05UI
        Private Const CmdOptions As UInteger = &HD06UI

        ''' <summary>
        ''' Zero means the UI context cookie has not been fetched yet. CheckSolutionContext fetches
        ''' it on the first status query and reuses it afterwards.
        ''' </summary>
        Private m_solutionCookie As Integer = 0

        ''' <summary>
        ''' Declared WithEvents so that the Registered* handlers at the end of the class receive
        ''' events from whichever instance is assigned. CheckLicense assigns an instance only around
        ''' its single ChabiWala call.
        ''' </summary>
        Private WithEvents CheckRegistration As clsChabiWala
        ''' <summary>
        ''' Reset to NOVALUE by CheckLicenseKey before each check and filled by RegisteredStatus. It
        ''' is returned as the license result only when the key's version field matches the assembly
        ''' version.
        ''' </summary>
        Private m_regStatus As AddInModule.MessageCode  'Set by Wrapper class
        ''' <summary>
        ''' Reset to empty before each check and filled by RegisteredKey. CheckLicenseKey splits it
        ''' on dashes and expects five fields.
        ''' </summary>
        Private m_currentKey As String = ""  'Set by Wrapper class
        ''' <summary>
        ''' Filled by the RegisteredUser and RegisteredVersion event handlers.
        ''' </summary>
        Private m_userName As String = ""
        Private m_version As Double

        Private m_commandService As OleMenuCommandService
        ''' <summary>
        ''' OnConnection runs in the constructor and OnDisconnection runs in Dispose.
        ''' </summary>
        Private m_connect As Connect
        ''' <summary>
        ''' Manager window that is passed to every print call and shown by LoadSettingsManager. Its
        ''' CodeProcessor is m_printSession.
        ''' </summary>
        Private m_printManager As SolutionExplorerWindow
        ''' <summary>
        ''' Performs the actual printing. It shares m_itemMembers with this class, which clears that
        ''' list in Dispose.
        ''' </summary>
        Private m_printSession As CodePrintSession


        'Item changed event handler variables
        Private m_itemMembers As clsProjectItemMembers
        ''' <summary>
        ''' Written only by CheckSolutionContext during status queries and read by MenuItemCallback.
        ''' A click therefore sees the value from the latest status query for a solution-dependent
        ''' command.
        ''' </summary>
        Private m_isSolutionLoaded As Boolean = False

        ''' <summary>
        ''' Serves as the service provider for looking up the menu command service.
        ''' </summary>
        Private ReadOnly m_package As Package

        ''' <summary>
        ''' Set by Dispose(Boolean) so that the release steps run only once.
        ''' </summary>
        Private disposedValue As Boolean

        'Guids
        Public Shared ReadOnly MenuGroup As Guid = New Guid("{21273426-7d51-4cf5-a8e5-8477cf83c4f7}")

        ''' <summary>
        ''' Gets the instance of the command.
        ''' </summary>
        Public Shared Property Instance As VScodePrintCommands

        ''' <summary>
        ''' Initializes the singleton instance of the command.
        ''' </summary>
        ''' <param name="ownerPackage">Owner package, not null.</param>
        ''' 
        Private Sub New(ownerPackage As Package)
            ' A null package is rejected before any state is created, so no half-built instance is
            ' left behind.
            If ownerPackage Is Nothing Then
                Throw New ArgumentNullException(ResourceLoader.GetString(37279))
            End If

            Me.m_package = ownerPackage

            m_isSolutionLoaded = False
            ' The connection is opened first, before the print objects and the license check that
            ' follow.
            m_connect = New Connect
            m_connect.OnConnection()

            ' The wiring order matters: the session receives the item tracker, and then the
            ' manager receives the session as its code processor, so all three share the same
            ' objects.
            m_printSession = New CodePrintSession
            m_itemMembers = New clsProjectItemMembers
            m_printSession.ProjectItemMembers = m_itemMembers
            m_printManager = New SolutionExplorerWindow
            m_printManager.CodeProcessor = m_printSession

            ' Runs before any command is added, so AddInModule.IsCollated already holds the
            ' license result when the first status query reads it.
            ValidateLicense()

            ' If the menu command service is not available, no commands are registered and the
            ' instance exists without menu entries.
            Dim commandService = DirectCast(PackageServiceProvider.GetService(GetType(IMenuCommandService)), OleMenuCommandService)
            If commandService IsNot Nothing Then
                'create the command for each button/menu and a handler for click event
                AddMenuButton(commandService, PrintSelect, Nothing)
                ' The print IDs get captions and status handling only. Clicking them does nothing
                ' in this class.
                AddMenuButton(commandService, PrintCurrFileAll, Nothing)
                AddMenuButton(commandService, PrintCurrFileHighlighted, Nothing)
                AddMenuButton(commandService, PrintSolutionAll, Nothing)

                ' Every layout and non-print command goes through MenuItemCallback, which tells
                ' them apart by command ID.
                AddMenuButton(commandService, BorderlessCurrent, AddressOf MenuItemCallback)
                AddMenuButton(commandService, BorderlessAll, AddressOf MenuItemCallback)
                AddMenuButton(commandService, BorderlessSelected, AddressOf MenuItemCallback)
                AddMenuButton(commandService, BorderlessRange, AddressOf MenuItemCallback)
                AddMenuButton(commandService, DraftCurrent, AddressOf MenuItemCallback)
                AddMenuButton(commandService, DraftAll, AddressOf MenuItemCallback)
                AddMenuButton(commandService, DraftSelected, AddressOf MenuItemCallback)
                AddMenuButton(commandService, DraftRange, AddressOf MenuItemCallback)
                AddMenuButton(commandService, GrayscaleCurrent, AddressOf MenuItemCallback)
                AddMenuButton(commandService, GrayscaleAll, AddressOf MenuItemCallback)
                AddMenuButton(commandService, GrayscaleSelected, AddressOf MenuItemCallback)
                AddMenuButton(commandService, GrayscaleRange, AddressOf MenuItemCallback)
                AddMenuButton(commandService, LandscapeCurrent, AddressOf MenuItemCallback)
                AddMenuButton(commandService, LandscapeAll, AddressOf MenuItemCallback)
                AddMenuButton(commandService, LandscapeSelected, AddressOf MenuItemCallback)
                AddMenuButton(commandService, StandardCurrent, AddressOf MenuItemCallback)
                AddMenuButton(commandService, StandardAll, AddressOf MenuItemCallback)
                AddMenuButton(commandService, StandardSelected, AddressOf MenuItemCallback)
                AddMenuButton(commandService, DuplexCurrent, AddressOf MenuItemCallback)
                AddMenuButton(commandService, DuplexAll, AddressOf MenuItemCallback)
                AddMenuButton(commandService, DuplexSelected, AddressOf MenuItemCallback)
                AddMenuButton(commandService, PreviewCurrent, AddressOf MenuItemCallback)
                AddMenuButton(commandService, PreviewAll, AddressOf MenuItemCallback)
                AddMenuButton(commandService, PreviewSelected, AddressOf MenuItemCallback)
                AddMenuButton(commandService, FitToPageCurrent, AddressOf MenuItemCallback)
                AddMenuButton(commandService, FitToPageAll, AddressOf MenuItemCallback)
                AddMenuButton(commandService, FitToPageSelected, AddressOf MenuItemCallback)
                AddMenuButton(commandService, ColorCurrent, AddressOf MenuItemCallback)
                AddMenuButton(commandService, ColorAll, AddressOf MenuItemCallback)
                AddMenuButton(commandService, ColorSelected, AddressOf MenuItemCallback)
                AddMenuButton(commandService, CmdRegister, AddressOf MenuItemCallback)
                AddMenuButton(commandService, CmdHelp, AddressOf MenuItemCallback)
                AddMenuButton(commandService, CmdWebsite, AddressOf MenuItemCallback)
                AddMenuButton(commandService, CmdUpdate, AddressOf MenuItemCallback)
                AddMenuButton(commandService, CmdAbout, AddressOf MenuItemCallback)
                AddMenuButton(commandService, CmdOptions, AddressOf MenuItemCallback)
            End If

        End Sub

        ''' <summary>
        ''' Second BeforeQueryStatus handler. It asks the shell selection monitor whether the
        ''' SolutionExistsAndFullyLoaded UI context is active and stores the answer for the next
        ''' click.
        ''' </summary>
        Private Sub CheckSolutionContext(ByVal sender As Object, ByVal e As EventArgs)
            Dim mc = CType(sender, OleMenuCommand)
            Dim monitorObject As Object
            Dim monitorSelection As IVsMonitorSelection
            Dim isActive As Integer
            Dim contextGuid As Guid
            Dim cmdId As UInteger

            monitorObject = Package.GetGlobalService(GetType(SVsShellMonitorSelection))
            monitorSelection = CType(monitorObject, IVsMonitorSelection)

            ' The cookie is looked up only once and then cached in m_solutionCookie for all later
            ' queries.
            If m_solutionCookie = 0 Then
                '* Get the UI context cookie for the solution existing and fully loaded UI context.
                contextGuid = VSConstants.UICONTEXT.SolutionExistsAndFullyLoaded_guid
                monitorSelection.GetCmdUIContextCookie(contextGuid, m_solutionCookie)
            End If
            ' Starts at zero so that the solution counts as not loaded unless the monitor reports
            ' the context as active.
            isActive = 0
            '* Is the UI context active (e.g. the current solution has loaded)?
            monitorSelection.IsCmdUIContextActive(CUInt(m_solutionCookie), isActive)

            ' The ID is compared as unsigned to match the UInteger command constants.
            cmdId = CUInt(mc.CommandID.ID)
            ' These five commands do not depend on a loaded solution, so their status queries
            ' leave m_isSolutionLoaded unchanged.
            If cmdId = CmdOptions Or cmdId = CmdUpdate Or cmdId = CmdAbout Or cmdId = CmdHelp Or cmdId = CmdWebsite Then
            Else
                ' Any nonzero result counts as loaded. For example, isActive = 1 sets
                ' m_isSolutionLoaded to True.
                m_isSolutionLoaded = isActive <> 0
            End If
        End Sub

        ''' <summary>
        ''' Builds a CommandID in MenuGroup for the given ID and attaches both status handlers. The
        ''' UInteger constants are passed to the Integer parameter.
        ''' </summary>
        Private Sub AddMenuButton(ByVal service As OleMenuCommandService, ByVal id As Integer, ByVal handler As EventHandler)
            Dim newCmdId = New CommandID(MenuGroup, id)

            Dim oleCommand = New OleMenuCommand(handler, newCmdId)
            ' Handlers on the same event run in the order added, so text and enabled state are set
            ' before CheckSolutionContext updates m_isSolutionLoaded.
            AddHandler oleCommand.BeforeQueryStatus, AddressOf CommandStatusChanged
            ' Adding the command to the service makes Visual Studio route clicks and status
            ' queries for this ID here.
            service.AddCommand(oleCommand)
            AddHandler oleCommand.BeforeQueryStatus, AddressOf CheckSolutionContext

        End Sub


        ''' <summary>
        ''' Exposes the owner package as an IServiceProvider so that the constructor can look up
        ''' services through it.
        ''' </summary>
        Private ReadOnly Property PackageServiceProvider() As System.IServiceProvider
            Get
                Return Me.m_package
            End Get
        End Property

        ''' <summary>
        ''' Initializes the singleton instance of the command.
        ''' </summary>
        ''' <param name="package">Owner package, not null.</param>
        Public Shared Sub Initialize(ByVal package As Package)
            ' Each call builds a new handler and replaces the value in Instance.
            Instance = New VScodePrintCommands(package)
        End Sub

        ''' <summary>
        ''' Determines which command handler to run
        ''' </summary>
        ''' <param name="sender"></param>
        ''' <param name="e"></param>
        Private Sub MenuItemCallback(ByVal sender As Object, ByVal e As EventArgs)
            ' If the ID matches no case, kind keeps its default of 0, which is
            ' CommandKind.Selected. Layout starts as Custom, and ApplyLayout ignores Custom, so
            ' the current zoom is kept.
            Dim kind As CommandKind
            ' Holds the context text passed to ReportError. It is updated as the run proceeds, so
            ' an error names the last step that was reached.
            Dim sMsg = ""

            Try
                ' Opens a log entry, which is always closed by UnLogEvent in the Finally block.
                AddInModule.ProgressItem.LogEvent(ResourceLoader.GetString(35663), ResourceLoader.GetString(35702), "")

                Dim uiShell As IVsUIShell = CType(Package.GetGlobalService(GetType(SVsUIShell)), IVsUIShell)
                Dim command As OleMenuCommand = CType(sender, OleMenuCommand)
                Dim cmdId As Integer = command.CommandID.ID
                Dim layout As PrintLayout = PrintLayout.Custom
                sMsg = ResourceLoader.GetString(35733)

                ' Shared print state is reset before every command: the page count becomes 1, the
                ' current line becomes that page count (also 1), and the command handler restarts.
                AddInModule.ActiveCulture.Refresh()
                AddInModule.PageCount = 1
                AddInModule.CurrentLine = AddInModule.PageCount
                AddInModule.ActiveCommandHandler.Restart()

                Select Case cmdId
                    Case BorderlessCurrent
                        kind = CommandKind.Current
                        layout = PrintLayout.Borderless
                    Case BorderlessAll
                        kind = CommandKind.All
                        layout = PrintLayout.Borderless
                    Case BorderlessSelected
                        kind = CommandKind.Selected
                        layout = PrintLayout.Borderless
                    Case BorderlessRange
                        kind = CommandKind.Range
                        layout = PrintLayout.Borderless
                    Case DraftCurrent
                        kind = CommandKind.Current
                        layout = PrintLayout.Draft
                    Case DraftAll
                        kind = CommandKind.All
                        layout = PrintLayout.Draft
                    Case DraftSelected
                        kind = CommandKind.Selected
                        layout = PrintLayout.Draft
                    Case DraftRange
                        kind = CommandKind.Range
                        layout = PrintLayout.Draft
                    Case GrayscaleCurrent
                        kind = CommandKind.Current
                        layout = PrintLayout.Grayscale
                    Case GrayscaleAll
                        kind = CommandKind.All
                        layout = PrintLayout.Grayscale
                    Case GrayscaleSelected
                        kind = CommandKind.Selected
                        layout = PrintLayout.Grayscale
                    Case GrayscaleRange
                        kind = CommandKind.Range
                        layout = PrintLayout.Grayscale
                    Case LandscapeCurrent
                        kind = CommandKind.Current
                        layout = PrintLayout.Landscape
                    Case LandscapeAll
                        kind = CommandKind.All
                        layout = PrintLayout.Landscape
                    Case LandscapeSelected
                        kind = CommandKind.Selected
                        layout = PrintLayout.Landscape
                    Case StandardCurrent
                        kind = CommandKind.Current
                        layout = PrintLayout.Standard
                    Case StandardAll
                        kind = CommandKind.All
                        layout = PrintLayout.Standard
                    Case StandardSelected
                        kind = CommandKind.Selected
                        layout = PrintLayout.Standard
                    Case DuplexCurrent
                        kind = CommandKind.Current
                        layout = PrintLayout.Duplex
                    Case DuplexAll
                        kind = CommandKind.All
                        layout = PrintLayout.Duplex
                    Case DuplexSelected
                        kind = CommandKind.Selected
                        layout = PrintLayout.Duplex
                    Case PreviewCurrent
                        kind = CommandKind.Current
                        layout = PrintLayout.Preview
                    Case PreviewAll
                        kind = CommandKind.All
                        layout = PrintLayout.Preview
                    Case PreviewSelected
                        kind = CommandKind.Selected
                        layout = PrintLayout.Preview
                    Case FitToPageCurrent
                        kind = CommandKind.Current
                        layout = PrintLayout.FitToPage
                    Case FitToPageAll
                        kind = CommandKind.All
                        layout = PrintLayout.FitToPage
                    Case FitToPageSelected
                        kind = CommandKind.Selected
                        layout = PrintLayout.FitToPage
                    Case ColorCurrent
                        kind = CommandKind.Current
                        layout = PrintLayout.Color
                    Case ColorAll
                        kind = CommandKind.All
                        layout = PrintLayout.Color
                    Case ColorSelected
                        kind = CommandKind.Selected
                        layout = PrintLayout.Color
                    Case CmdRegister
                        kind = CommandKind.Register
                        ' CmdRegister sets its own zoom here. The later ApplyLayout call receives
                        ' Custom and leaves that zoom in place.
                        AddInModule.ActiveCommandHandler.PageSetup.Zoom = AddInModule.ZoomLevel.Settings
                    Case CmdHelp
                        kind = CommandKind.Help
                    Case CmdWebsite
                        kind = CommandKind.Website
                    Case CmdUpdate
                        kind = CommandKind.Update
                    Case CmdAbout
                        kind = CommandKind.About
                    Case CmdOptions
                        kind = CommandKind.Options
                End Select

                ' The zoom is set before any printing, so the print calls below read the chosen
                ' layout.
                ApplyLayout(layout)
                ' For print kinds, the scope picks the print quality: All prints at High, Current
                ' at Normal and Selected at Low. Range prints files from project settings instead.
                Select Case kind
                    Case CommandKind.All
                        sMsg = ResourceLoader.GetString(35829)
                        AddInModule.ProgressItem.MsgBarStat(ResourceLoader.GetString(35840))
                        ' Printing needs a fully loaded solution. Otherwise a warning box is shown
                        ' and nothing is printed.
                        If m_isSolutionLoaded Then
                            ' The manager is initialized right before it is handed to the session.
                            m_printManager.EnsureInitialized()
                            m_printSession.PrintCodeToPrinter(AddInModule.PrintQuality.High, m_printManager)
                        Else
                            MsgBox(String.Format(ResourceLoader.GetString(35867)), MsgBoxStyle.Exclamation)
                        End If

                    Case CommandKind.Current
                        sMsg = ResourceLoader.GetString(36011)
                        AddInModule.ProgressItem.MsgBarStat(ResourceLoader.GetString(36026))
                        If m_isSolutionLoaded Then
                            m_printManager.EnsureInitialized()
                            m_printSession.PrintCodeToPrinter(AddInModule.PrintQuality.Normal, m_printManager)
                        Else
                            MsgBox(String.Format(ResourceLoader.GetString(35867)), MsgBoxStyle.Exclamation)
                        End If

                    Case CommandKind.Selected
                        sMsg = ResourceLoader.GetString(36057)
                        AddInModule.ProgressItem.MsgBarStat(ResourceLoader.GetString(36070))
                        If m_isSolutionLoaded Then
                            m_printManager.EnsureInitialized()
                            m_printSession.PrintCodeToPrinter(AddInModule.PrintQuality.Low, m_printManager)
                        Else
                            MsgBox(String.Format(ResourceLoader.GetString(35867)), MsgBoxStyle.Exclamation)
                        End If

                    Case CommandKind.Range
                        sMsg = ResourceLoader.GetString(36099)
                        If m_isSolutionLoaded Then
                            ' Range builds project settings with SmartFormatter and passes them to
                            ' PrintFiles together with True and the manager.
                            Dim formatter As New SmartFormatter
                            m_printManager.EnsureInitialized()
                            m_printSession.PrintFiles(formatter.InitPrjSettings(), True, m_printManager)

                        Else
                            MsgBox(String.Format(ResourceLoader.GetString(35867)), MsgBoxStyle.Exclamation)
                        End If

                    Case CommandKind.Register
                        ' Opening the settings manager also requires a loaded solution.
                        If m_isSolutionLoaded Then
                            LoadSettingsManager()
                        Else
                            MsgBox(String.Format(ResourceLoader.GetString(35867)), MsgBoxStyle.Exclamation)
                        End If


                    ' The non-print kinds are routed as follows, whatever their names: Help opens
                    ' the print options dialog, Update opens the second registration window,
                    ' Website opens the help URL, About opens the user guide, and Options opens
                    ' the registration window. None of them checks m_isSolutionLoaded.
                    Case CommandKind.Help
                        ShowPrintOptions()


                    Case CommandKind.Update
                        ShowSecondRegistration()


                    Case CommandKind.Website
                        ShowHelp()


                    Case CommandKind.About
                        ShowUserGuide()

                    Case CommandKind.Options
                        ShowRegistration()

                End Select

            Catch ex As Exception
                ' Any exception from the branches above ends up here, including those from the
                ' dialog helpers that have no Try of their own. It is reported with the latest
                ' sMsg.
                AddInModule.ReportError(ex, sMsg)

            Finally
                ' Closes the log entry opened at the start, whether the command succeeded or
                ' failed.
                AddInModule.ProgressItem.UnLogEvent()
            End Try
        End Sub

        ''' <summary>
        ''' Used to enable, disable and show the VS buttons
        ''' </summary>
        ''' <param name="sender"></param>
        ''' <param name="e"></param>
        Private Sub CommandStatusChanged(ByVal sender As Object, ByVal e As EventArgs)
            ' TryCast ignores a sender that is not an OleMenuCommand instead of throwing.
            Dim mc = TryCast(sender, OleMenuCommand)

            If mc Is Nothing Then
            Else
                'Change the toolbar names
                SetCommandText(mc)

                ' The All and Selected variants of Borderless, Draft, Grayscale, Landscape,
                ' Standard, Duplex and Preview are enabled only when AddInModule.IsCollated is
                ' True. The Current and Range variants, FitToPage, Color and the remaining
                ' commands are always enabled and visible.
                Select Case CUInt(mc.CommandID.ID)
                    Case BorderlessAll, BorderlessSelected, DraftAll, DraftSelected
                        mc.Enabled = AddInModule.IsCollated
                        mc.Visible = True
                    Case GrayscaleAll, GrayscaleSelected, LandscapeAll, LandscapeSelected
                        mc.Enabled = AddInModule.IsCollated
                        mc.Visible = True
                    Case StandardAll, StandardSelected, DuplexAll, DuplexSelected
                        mc.Enabled = AddInModule.IsCollated
                        mc.Visible = True
                    Case PreviewAll, PreviewSelected
                        mc.Enabled = AddInModule.IsCollated
                        mc.Visible = True
                    Case CmdUpdate
                        ' CmdUpdate is hidden once IsCollated is True. Its Enabled state is never
                        ' changed here.
                        mc.Visible = Not AddInModule.IsCollated
                    Case Else
                        mc.Enabled = True
                        mc.Visible = True
                End Select
            End If
        End Sub

        ''' <summary>
        ''' Sets the menu item text
        ''' </summary>
        ''' <param name="oSender"></param>
        Private Sub SetCommandText(ByVal oSender As OleMenuCommand)
            ' All scope variants of a layout share one caption. Every caption goes through
            ' XlateToolBarName, so the menu follows the translation the message catalog returns.
            Select Case CUInt(oSender.CommandID.ID)
                Case PrintSelect
                    oSender.Text = AddInModule.MessageCatalog.XlateToolBarName(ResourceLoader.GetString(36011))
                Case PrintCurrFileAll
                    oSender.Text = AddInModule.MessageCatalog.XlateToolBarName(ResourceLoader.GetString(35829))
                Case PrintCurrFileHighlighted
                    oSender.Text = AddInModule.MessageCatalog.XlateToolBarName(ResourceLoader.GetString(36057))
                Case PrintSolutionAll
                    oSender.Text = AddInModule.MessageCatalog.XlateToolBarName(ResourceLoader.GetString(36099))

                Case BorderlessCurrent, BorderlessAll, BorderlessSelected, BorderlessRange
                    oSender.Text = AddInModule.MessageCatalog.XlateToolBarName(ResourceLoader.GetString(36122))

                Case DraftCurrent, DraftAll, DraftSelected, DraftRange
                    oSender.Text = AddInModule.MessageCatalog.XlateToolBarName(ResourceLoader.GetString(36153))

                Case GrayscaleCurrent, GrayscaleAll, GrayscaleSelected, GrayscaleRange
                    oSender.Text = AddInModule.MessageCatalog.XlateToolBarName(ResourceLoader.GetString(36182))

                Case LandscapeCurrent, LandscapeAll, LandscapeSelected
                    oSender.Text = AddInModule.MessageCatalog.XlateToolBarName(ResourceLoader.GetString(36219))

                Case StandardCurrent, StandardAll, StandardSelected
                    oSender.Text = AddInModule.MessageCatalog.XlateToolBarName(ResourceLoader.GetString(36252))

                Case DuplexCurrent, DuplexAll, DuplexSelected
                    oSender.Text = AddInModule.MessageCatalog.XlateToolBarName(ResourceLoader.GetString(36277))

                Case PreviewCurrent, PreviewAll, PreviewSelected
                    oSender.Text = AddInModule.MessageCatalog.XlateToolBarName(ResourceLoader.GetString(36310))

                Case FitToPageCurrent, FitToPageAll, FitToPageSelected
                    oSender.Text = AddInModule.MessageCatalog.XlateToolBarName(ResourceLoader.GetString(36343))

                Case ColorCurrent, ColorAll, ColorSelected
                    oSender.Text = AddInModule.MessageCatalog.XlateToolBarName(ResourceLoader.GetString(36388))

                Case CmdRegister
                    oSender.Text = AddInModule.MessageCatalog.XlateToolBarName(ResourceLoader.GetString(36431))

                Case CmdHelp
                    oSender.Text = AddInModule.MessageCatalog.XlateToolBarName(ResourceLoader.GetString(26024))

                Case CmdWebsite
                    oSender.Text = AddInModule.MessageCatalog.XlateToolBarName(ResourceLoader.GetString(36462))

                Case CmdUpdate
                    oSender.Text = AddInModule.MessageCatalog.XlateToolBarName(ResourceLoader.GetString(36475))

                Case CmdAbout
                    oSender.Text = AddInModule.MessageCatalog.XlateToolBarName(ResourceLoader.GetString(36492))

                Case CmdOptions
                    oSender.Text = AddInModule.MessageCatalog.XlateToolBarName(ResourceLoader.GetString(36501))

            End Select
        End Sub

        ''' <summary>
        ''' Set the owner of a new window
        ''' </summary>
        ''' <param name="window"></param>
        Friend Shared Sub SetOwnerWindow(ByVal window As System.Windows.Window)
            ' Making the Visual Studio main window the WPF owner keeps the dialog above the IDE
            ' and ties it to the IDE's minimize and close.
            Dim iHwnd = AddInModule.HostApplication.MainWindow.HWnd
            Dim oHelper = New System.Windows.Interop.WindowInteropHelper(window)
            oHelper.Owner = iHwnd
        End Sub

        ''' <summary>
        ''' Detaches a window from its owner by setting the handle to IntPtr.Zero. Dispose calls
        ''' this for the manager window before releasing it.
        ''' </summary>
        Friend Shared Sub ClearOwnerWindow(ByVal window As System.Windows.Window)
            Dim hwnd_VSHOST As Integer
            hwnd_VSHOST = AddInModule.HostApplication.MainWindow.HWnd
            Dim ofrmHelper = New System.Windows.Interop.WindowInteropHelper(window)
            ofrmHelper.Owner = IntPtr.Zero
        End Sub
#Region "EVENTHANDLERS"

        ''' <summary>
        ''' Shows the registration window modally. Errors are only logged and do not reach the user.
        ''' </summary>
        Private Sub ShowRegistration()
            Try
                Dim regWindow As New RegistrationWindow
                SetOwnerWindow(regWindow)
                regWindow.ShowDialog()
            Catch ex As Exception
                AddInModule.LogError(ex.ToString(), "")
            End Try
        End Sub

        ''' <summary>
        ''' Opens the URL stored in resources with its default handler. Errors are caught by
        ''' MenuItemCallback.
        ''' </summary>
        Private Sub ShowHelp()

            Dim sHelpURL = ResourceLoader.GetString(36512)

            Dim startInfo = New ProcessStartInfo(sHelpURL)
            System.Diagnostics.Process.Start(startInfo)

        End Sub

        Private Sub LoadSettingsManager()
            ' A minimized manager is only restored. Settings are reloaded and the window shown
            ' only when it was not minimized; a loaded window reads the solution again only when it
            ' changed.
            If m_printManager.WindowState = System.Windows.WindowState.Minimized Then
                m_printManager.WindowState = System.Windows.WindowState.Normal
            Else
                ' A window that is already loaded and whose solution has not changed skips
                ' reinitialization.
                If m_printManager.IsLoaded AndAlso Not AddInModule.SolutionChanged Then
                Else
                    m_printManager.EnsureInitialized()
                End If
                ' Settings are reloaded each time the manager is shown, even when no
                ' reinitialization happened.
                m_printManager.Init_Settings()
                m_printManager.ShowManager()
            End If
        End Sub

        Private Sub ShowUserGuide()
            ' The guide's path combines the application folder with a file name from resources. In
            ' debug mode a fixed file name under AppFolderPath is used instead.
            Dim sFile = String.Concat(AddInModule.GetAppFolder(), ResourceLoader.GetString(36621))
            If AddInModule.IsDebugMode() Then sFile = Path.Combine(AddInModule.AppFolderPath(), "VScodePrintUserGuide2015.pdf")
            ' Process.Start opens the file with its associated viewer. A missing file throws to
            ' MenuItemCallback.
            System.Diagnostics.Process.Start(sFile)

        End Sub


        Private Sub ShowPrintOptions()
            ' sCheckFunction stays empty, so errors here are reported without context text.
            Dim sCheckFunction As String = ""
            Dim oWin As PrintOptionsWindow = Nothing

            Try
                ' Opens a log entry that the Finally block closes. The UnLogEvent calls with
                ' arguments in between record individual steps.
                AddInModule.ProgressItem.LogEvent(ResourceLoader.GetString(35663), ResourceLoader.GetString(36695), "")

                Dim tempPath As String = ""


                oWin = New PrintOptionsWindow
                SetOwnerWindow(oWin) 'set the parent form
                ' The temp path is built from the assembly name and stored in the command handler
                ' before the dialog opens, with a snapshot of the options there for Cancel.
                tempPath = Path.Combine(Path.GetTempPath(), String.Concat(My.Application.Info.AssemblyName, ResourceLoader.GetString(19489)))
                AddInModule.ActiveCommandHandler.SetValue(ResourceLoader.GetString(36722), tempPath)
                AddInModule.ActiveCommandHandler.SaveOptions("", tempPath)

                ' The dialog is modal, so the snapshot stays valid until the user closes it.
                oWin.ShowDialog()

                AddInModule.ProgressItem.UnLogEvent(ResourceLoader.GetString(35663), ResourceLoader.GetString(36695), ResourceLoader.GetString(36825))
                ' The confirm branch runs only when DialogResult holds True.
                If oWin.DialogResult.HasValue And oWin.DialogResult.Value Then
                    AddInModule.ProgressItem.UnLogEvent(ResourceLoader.GetString(35663), ResourceLoader.GetString(36695), ResourceLoader.GetString(36868))
                    ' Before the options are applied, the value under this resource key is
                    ' cleared.
                    AddInModule.ActiveCommandHandler.SetValue(ResourceLoader.GetString(36967), "")
                    AddInModule.ProgressItem.UnLogEvent(ResourceLoader.GetString(35663), ResourceLoader.GetString(36695), ResourceLoader.GetString(37068))
                    ' Only a confirmed dialog stores the settings and marks them as saved.
                    AddInModule.SettingsSaved = AddInModule.ActiveCommandHandler.ApplyOptions()
                Else
                    ' On cancel, the snapshot written before the dialog is merged back into the
                    ' Visual Studio settings file, which undoes any edits made in the dialog.
                    Dim settingsStore = New XmlAttributeStore
                    AddInModule.ProgressItem.UnLogEvent(ResourceLoader.GetString(35663), ResourceLoader.GetString(36695), ResourceLoader.GetString(37101))
                    settingsStore.MergeFile(tempPath, AddInModule.GetVsIniName())
                    AddInModule.ProgressItem.UnLogEvent(ResourceLoader.GetString(35663), ResourceLoader.GetString(36695), ResourceLoader.GetString(37068))
                End If

                ' The reference is released on success and again in Finally, so it is cleared on
                ' every path.
                oWin = Nothing

            Catch ex As Exception
                AddInModule.ReportError(ex, sCheckFunction)

            Finally
                AddInModule.ProgressItem.UnLogEvent()

                oWin = Nothing
            End Try

        End Sub

        ''' <summary>
        ''' Shows the second registration window modally. Errors are caught by MenuItemCallback.
        ''' </summary>
        Private Sub ShowSecondRegistration()
            Dim oWin = New RegistrationWindow2()
            SetOwnerWindow(oWin)
            oWin.ShowDialog()
        End Sub


        ''' <summary>
        ''' Sets the page zoom for the chosen layout. Compact, Wide and Custom have no case, so the
        ''' zoom keeps its previous value for them.
        ''' </summary>
        Private Sub ApplyLayout(ByVal layout As PrintLayout)
            Select Case layout
                Case PrintLayout.Borderless
                    AddInModule.ActiveCommandHandler.PageSetup.Zoom = AddInModule.ZoomLevel.Borderless
                Case PrintLayout.Preview
                    AddInModule.ActiveCommandHandler.PageSetup.Zoom = AddInModule.ZoomLevel.Preview
                Case PrintLayout.Draft
                    AddInModule.ActiveCommandHandler.PageSetup.Zoom = AddInModule.ZoomLevel.Draft
                Case PrintLayout.Grayscale
                    AddInModule.ActiveCommandHandler.PageSetup.Zoom = AddInModule.ZoomLevel.Grayscale
                Case PrintLayout.Landscape
                    AddInModule.ActiveCommandHandler.PageSetup.Zoom = AddInModule.ZoomLevel.Landscape
                Case PrintLayout.Standard
                    AddInModule.ActiveCommandHandler.PageSetup.Zoom = AddInModule.ZoomLevel.Standard
                Case PrintLayout.Duplex
                    AddInModule.ActiveCommandHandler.PageSetup.Zoom = AddInModule.ZoomLevel.Duplex
                Case PrintLayout.FitToPage
                    AddInModule.ActiveCommandHandler.PageSetup.Zoom = AddInModule.ZoomLevel.FitToPage
                Case PrintLayout.Color
                    AddInModule.ActiveCommandHandler.PageSetup.Zoom = AddInModule.ZoomLevel.Color
            End Select
        End Sub

        ''' <summary>
        ''' Assigns a new CheckRegistration, calls ChabiWala with both keys, and then clears it.
        ''' Values raised during that call reach m_currentKey, m_regStatus, m_userName and m_version
        ''' through the handlers below.
        ''' </summary>
        Private Sub CheckLicense(ByVal clientKey As String, ByVal licenseKey As String)
            Dim licFile As New clsLicenseKey

            CheckRegistration = New clsChabiWala
            CheckRegistration.ChabiWala(clientKey, licenseKey)

            CheckRegistration = Nothing
        End Sub

        ''' <summary>
        ''' Reads the trimmed keys from the command handler's license and updates
        ''' AddInModule.IsCollated from the result of CheckLicenseKey.
        ''' </summary>
        Private Sub ValidateLicense()

            Dim sClntKey = ""
            Dim sLicKey = ""


            sClntKey = Trim(AddInModule.ActiveCommandHandler.License.ClientKey)
            sLicKey = Trim(AddInModule.ActiveCommandHandler.License.LicenseKey)

            Dim sExpirationDate = Trim(AddInModule.ActiveCommandHandler.License.ExtensionKey)

            Dim regStat As AddInModule.MessageCode

            ' With an empty license key, IsCollated is left unchanged.
            If sLicKey <> "" Then
                ' SUCCESS checks activation. SUCCESS_EXT_TRIAL checks activation only if a
                ' non-empty extension key passes CheckExtensionKey. Any other code sets IsCollated
                ' to False.
                Select Case CheckLicenseKey(sClntKey, sLicKey)
                    Case AddInModule.MessageCode.SUCCESS
                        AddInModule.IsCollated = AddInModule.CheckActivation()

                    Case AddInModule.MessageCode.SUCCESS_EXT_TRIAL
                        If sExpirationDate = "" Then
                        Else
                            If CheckExtensionKey(sClntKey, Trim(sExpirationDate), regStat) Then AddInModule.IsCollated = AddInModule.CheckActivation()
                        End If

                    Case Else
                        AddInModule.IsCollated = False
                End Select
            End If
        End Sub

        ''' <summary>
        ''' Resets the event-filled state, runs CheckLicense, and then tests the client key against
        ''' the key list and the version field of the reported key.
        ''' </summary>
        Private Function CheckLicenseKey(ByVal clientKey As String, ByVal licenseKey As String) As AddInModule.MessageCode
            m_regStatus = AddInModule.MessageCode.NOVALUE  'when checking, the object bRetn is not intialized
            m_currentKey = ""
            CheckLicense(clientKey, licenseKey)

            Dim subcheck = False
            Dim lp As Integer
            Dim lt As Integer
            Dim keyBytes As Byte() = AddInModule.ChecksumBytes
            Dim keyList As String() = AddInModule.GetKeyList()
            Dim decryptedKey As Char()
            Dim clientChars As Char() = clientKey.ToCharArray()

            ' Each key-list entry is decrypted with the checksum bytes and both text keys. An
            ' entry whose length equals the client key's sets subcheck to True, and any character
            ' mismatch sets it back to False, so the final value comes from the last entry with
            ' the same length.
            For lp = 0 To keyList.Length - 1
                decryptedKey = clsEandD.Decrypt(keyList(lp), keyBytes, AddInModule.TextKeyTwo, AddInModule.TextKeyOne).ToCharArray()

                If decryptedKey.Length = clientKey.Length Then
                    subcheck = True
                    For lt = 0 To decryptedKey.Length - 1
                        If clientChars(lt) <> decryptedKey(lt) Then
                            subcheck = False
                        End If
                    Next
                End If
            Next lp
            ' A client key that matches a decrypted entry is rejected.
            If subcheck Then
                Return AddInModule.MessageCode.WORTHLESS
            Else
                ' m_currentKey was reset to an empty string above, so it is Nothing only if
                ' RegisteredKey set it that way.
                If m_currentKey Is Nothing Then
                    Return AddInModule.MessageCode.WORTHLESS
                Else
                    'X-xxxx-Number-Number-Number
                    Dim s1 As String() = m_currentKey.Split("-"c)
                    ' The reported key must have exactly five dash-separated fields. Otherwise it
                    ' is rejected.
                    If s1.Length <> 5 Then
                        Return AddInModule.MessageCode.WORTHLESS
                    Else
                        'The third 
                        Dim v2 = s1(2)
                        'the lenght of the third field is expected to be 4
                        If v2.Length <> 4 Then
                            ' The version is encoded in the third field, which must be exactly
                            ' four characters long.
                            Return AddInModule.MessageCode.WORTHLESS
                        Else
                            ' Each pair of hex digits is divided by 8 and rounded by CInt. For
                            ' example, "7810" gives &H78 = 120, 120 / 8 = 15 and &H10 = 16, 16 / 8
                            ' = 2, so version 15.2. A non-hex character makes Integer.Parse throw,
                            ' and nothing in this class catches it.
                            Dim xMajor = CInt(Integer.Parse(v2.Substring(0, 2), NumberStyles.HexNumber) / 8)
                            Dim xMinor = CInt(Integer.Parse(v2.Substring(2), NumberStyles.HexNumber) / 8)
                            ' Only a key whose version matches the assembly's major and minor
                            ' version returns the status reported by RegisteredStatus.
                            If xMajor = My.Application.Info.Version.Major And xMinor = My.Application.Info.Version.Minor Then
                                Return m_regStatus
                            Else
                                Return AddInModule.MessageCode.WORTHLESS
                            End If

                        End If
                    End If
                End If

            End If
        End Function

        ''' <summary>
        ''' Accepts an extension key whose first field, read as hex, equals any entry of
        ''' AddInModule.MessageCodes and that has non-empty second, third and fourth fields. The
        ''' result is also written to status.
        ''' </summary>
        Private Function CheckExtensionKey(ByVal clientKey As String, ByVal extensionKey As String, ByRef status As AddInModule.MessageCode) As Boolean
            Dim licFileTestDesc As New clsLicenseKey
            Dim laS2 As String() = Nothing
            Dim dtX As Long
            Dim sX As Boolean = False
            Dim lV As Integer
            Dim lT As Exception

            Try
                laS2 = extensionKey.Split("-"c)
                ' CLng with an "&H" prefix reads the first field as hex. For example, "1A" gives
                ' 26. If parsing fails, the exception is caught and dtX stays 0.
                dtX = CLng("&H" & laS2(0))


            Catch sr As Exception
                lT = sr
            End Try

            For lV = 0 To AddInModule.MessageCodes.Length - 1
                ' laS2 may be Nothing if Split failed. The condition checks that first and
                ' requires at least four fields before it indexes them.
                If laS2 IsNot Nothing AndAlso laS2.Length > 3 AndAlso
                            dtX = AddInModule.MessageCodes(lV) AndAlso
                            laS2(1) <> "" AndAlso
                            laS2(2) <> "" AndAlso
                            laS2(3) <> "" Then
                    sX = True
                    Exit For
                End If
            Next

            If sX Then
                ' A match is reported as SUCCESS_EXT_TRIAL. Anything else is reported as NOVALUE.
                status = AddInModule.MessageCode.SUCCESS_EXT_TRIAL
            Else
                status = AddInModule.MessageCode.NOVALUE
            End If

            Return sX
        End Function

        ''' <summary>
        ''' Releases the manager window after detaching its owner, closes the connection, and drops
        ''' the print session and the item tracker.
        ''' </summary>
        Protected Sub Dispose(ByVal disposing As Boolean)
            If Not disposedValue Then
                If m_printManager IsNot Nothing Then
                    ClearOwnerWindow(m_printManager)
                    m_printManager = Nothing
                End If

                If m_connect IsNot Nothing Then
                    m_connect.OnDisconnection()
                    m_connect = Nothing
                End If

                AddInModule.m_ApplicationObject = Nothing
                AddInModule.m_ApplicationObject = Nothing
                m_printSession = Nothing
                ' The shared item list is cleared before the tracker reference is dropped.
                m_itemMembers.Items.Clear()
                m_itemMembers = Nothing

            End If
            ' Set outside the If, so later calls skip all release steps.
            disposedValue = True
        End Sub

        ''' <summary>
        ''' Destroy this.
        ''' </summary>
        Public Sub Dispose() Implements IDisposable.Dispose
            ' Calls the release routine with True. The Boolean parameter is never read.
            Dispose(True)
        End Sub


        ''' <summary>
        ''' Receives the key raised during ChabiWala. CheckLicenseKey parses it after CheckLicense
        ''' returns.
        ''' </summary>
        Private Sub RegisteredKey(ByRef m As String) Handles CheckRegistration.RegisteredKey
            m_currentKey = m
        End Sub

        Private Sub RegisteredStatus(ByRef m As clsChabiWala.en_PRODUCT_CODES) Handles CheckRegistration.RegisteredProductCode
            ' The product code is converted by numeric value, so each
            ' clsChabiWala.en_PRODUCT_CODES value must have the same number as its counterpart in
            ' AddInModule.MessageCode.
            m_regStatus = CType(m, AddInModule.MessageCode)
        End Sub


        Private Sub RegisteredUser(ByRef m As String) Handles CheckRegistration.RegisteredUser
            m_userName = m
        End Sub

        'Gets the version number for all that request it
        Private Sub RegisteredVersion(ByRef m As Short) Handles CheckRegistration.RegisteredVersion
            ' The Short value is widened and stored in the Double field.
            m_version = m
        End Sub

#End Region
        ''' <summary>
        ''' Selected has the value 0, which an unassigned kind variable holds by default. An
        ''' unrecognized command ID therefore behaves as Selected.
        ''' </summary>
        Private Enum CommandKind As Integer
            Selected = 0
            Current = 1
            All = 2
            Range = 3
            Options = 4
            Help = 5
            Website = 6
            Register = 7
            Update = 8
            About = 9
        End Enum


        ''' <summary>
        ''' Custom is the starting layout in MenuItemCallback. Custom, Compact and Wide have no zoom
        ''' mapping in ApplyLayout.
        ''' </summary>
        Private Enum PrintLayout As Integer
            Standard = 0
            Compact = 1
            Wide = 2
            Landscape = 3
            Duplex = 4
            Draft = 5
            Color = 6
            Grayscale = 7
            Preview = 8
            Borderless = 9
            FitToPage = 10
            Custom = 11
        End Enum

    End Class

End Namespace
