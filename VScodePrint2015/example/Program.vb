Imports System.ComponentModel.Design
Imports Microsoft.VisualStudio
Imports Microsoft.VisualStudio.Shell
Imports Microsoft.VisualStudio.Shell.Interop

''' <summary>
''' Does the host's part and no more: creates the package, sites it with the host stand-in over a
''' folder of files, shows each command's status, invokes the commands named on the command line
''' (hex ids such as 801) and closes the package.
''' Usage: StartExample solution-folder [active-file] [command-id ...]
''' </summary>
Module Program
  Function Main(args() As String) As Integer
    Dim folder As String = If(args.Length > 0, args(0), Environment.CurrentDirectory)
    Dim activeFile As String = If(args.Length > 1 AndAlso IO.File.Exists(args(1)), args(1), Nothing)
    Dim host As New VisualStudio.Host.HostServiceProvider(folder, activeFile)
    Dim package As New VScodePrint2015.VScodePrintPkg()
    Try
      ErrorHandler.ThrowOnFailure(CType(package, IVsPackage).SetSite(host))
      ShowAndInvoke(DirectCast(CType(package, IServiceProvider).GetService(GetType(IMenuCommandService)), OleMenuCommandService),
                    args.Skip(If(activeFile Is Nothing, 1, 2)))
      CType(package, IVsPackage).Close()
      Return 0
    Catch ex As Exception
      Console.WriteLine(ex.ToString())
      Return 1
    End Try
  End Function

  ''' <summary>
  ''' Shows the status of each command the package registered and invokes the named ones. As the
  ''' host does, it queries a command's status (OleStatus raises BeforeQueryStatus) before it shows
  ''' the command and before it invokes it, and invokes only an enabled command.
  ''' </summary>
  Private Sub ShowAndInvoke(commands As OleMenuCommandService, names As IEnumerable(Of String))
    For Each id As Integer In CommandIds()
      Dim command = TryCast(commands.FindCommand(New CommandID(VScodePrint2015.VScodePrintCommands.MenuGroup, id)), OleMenuCommand)
      If command IsNot Nothing Then
        Dim status As Integer = command.OleStatus
        Console.WriteLine("{0:X3} supported={1} enabled={2} visible={3} {4}", id, command.Supported, command.Enabled, command.Visible, command.Text)
      End If
    Next
    For Each name As String In names
      Dim id As Integer = Convert.ToInt32(name, 16)
      Dim command = commands.FindCommand(New CommandID(VScodePrint2015.VScodePrintCommands.MenuGroup, id))
      Dim enabled As Boolean = command IsNot Nothing AndAlso (command.OleStatus And OLE.Interop.OLECMDF.OLECMDF_ENABLED) <> 0
      Console.WriteLine("invoke {0:X3}: {1}", id, enabled AndAlso commands.GlobalInvoke(command.CommandID))
    Next
  End Sub

  ''' <summary>
  ''' The command ids: 101 to 104, then for each layout group 4 to C the scopes 1 to 4, then D01 to D06.
  ''' </summary>
  Private Function CommandIds() As IEnumerable(Of Integer)
    Dim ids As New List(Of Integer) From {&H101, &H102, &H103, &H104}
    For group As Integer = 4 To 12
      For scope As Integer = 1 To 4
        ids.Add(group * &H100 + scope)
      Next
    Next
    For id As Integer = &HD01 To &HD06
      ids.Add(id)
    Next
    Return ids
  End Function
End Module
