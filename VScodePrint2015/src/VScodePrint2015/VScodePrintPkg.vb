' Registers a Visual Studio package that loads automatically in two UI contexts, given as GUIDs,
' and supplies the menu resource Menus.ctmenu. Initialize stores the host's DTE2 automation object
' in the shared AddInModule.HostDte field and then sets up VScodePrintCommands with this package.
' Disposal hands cleanup to that command singleton. The solution-load callbacks return S_OK and do
' no work.
Imports System.ComponentModel.Design
Imports System.Runtime.InteropServices
Imports EnvDTE
Imports EnvDTE80
Imports Microsoft.VisualStudio
Imports Microsoft.VisualStudio.Shell
Imports Microsoft.VisualStudio.Shell.Interop
Imports Support

Namespace VScodePrint2015
<Guid("908bad52-5a9e-4537-b241-4c489c45b71e"), PackageRegistration(UseManagedResourcesOnly:=True), ProvideMenuResource("Menus.ctmenu", 1), InstalledProductRegistration("#110", "#112", "1.0", IconResourceID:=400), ProvideAutoLoad("{ADFC4E64-0397-11D1-9F4E-00A0C911004F}"), ProvideAutoLoad("{F1536EF8-92EC-443C-9ED7-FDADF150DA82}")>
Public NotInheritable Class VScodePrintPkg
    Inherits Package
    Implements IVsSolutionLoadEvents
    Public Const PackageGuidString As String = "908bad52-5a9e-4537-b241-4c489c45b71e"

    Public Sub New()
    End Sub

    Protected Overrides Sub Initialize()
        ' The host object is stored before command setup, so it is already set when
        ' VScodePrintCommands.Initialize runs.
        AddInModule.HostDte = DirectCast(GetService(GetType(EnvDTE.DTE)), DTE2)
        VScodePrintCommands.Initialize(Me)
        MyBase.Initialize()
    End Sub

    ''' <summary>
    ''' Closing the package disposes the commands, which runs Connect.OnDisconnection.
    ''' </summary>
    Protected Overrides Sub Dispose(disposing As Boolean)
        ' The Instance check covers the case where no command object exists. The commands are
        ' touched only on managed disposal, when disposing is True.
        If disposing AndAlso VScodePrintCommands.Instance IsNot Nothing Then VScodePrintCommands.Instance.Dispose()
        MyBase.Dispose(disposing)
    End Sub

    ''' <summary>
    ''' Each IVsSolutionLoadEvents handler returns S_OK without acting, so solution loading goes on
    ''' unaffected.
    ''' </summary>
    Public Function OnAfterBackgroundSolutionLoadComplete() As Integer Implements IVsSolutionLoadEvents.OnAfterBackgroundSolutionLoadComplete
        Return VSConstants.S_OK
    End Function

    Public Function OnAfterLoadProjectBatch(ByVal fIsBackgroundIdleBatch As Boolean) As Integer Implements IVsSolutionLoadEvents.OnAfterLoadProjectBatch
        Return VSConstants.S_OK
    End Function

    Public Function OnBeforeBackgroundSolutionLoadBegins() As Integer Implements IVsSolutionLoadEvents.OnBeforeBackgroundSolutionLoadBegins
        Return VSConstants.S_OK
    End Function

    Public Function OnBeforeLoadProjectBatch(ByVal fIsBackgroundIdleBatch As Boolean) As Integer Implements IVsSolutionLoadEvents.OnBeforeLoadProjectBatch
        Return VSConstants.S_OK
    End Function

    Public Function OnBeforeOpenSolution(ByVal pszSolutionFilename As String) As Integer Implements IVsSolutionLoadEvents.OnBeforeOpenSolution
        Return VSConstants.S_OK
    End Function


    ''' <summary>
    ''' The ByRef flag is never assigned, so whatever value the caller passed in stays unchanged.
    ''' </summary>
    Public Function OnQueryBackgroundLoadProjectBatch(ByRef pfShouldDelayLoadToNextIdle As Boolean) As Integer Implements IVsSolutionLoadEvents.OnQueryBackgroundLoadProjectBatch
        Return VSConstants.S_OK
    End Function
End Class
End Namespace
