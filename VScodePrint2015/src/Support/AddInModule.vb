Imports System.Globalization
Imports System.IO
Imports Microsoft.Win32

Namespace Support

  ''' <summary>
  ''' The state the package shares: the host objects, the active handlers, the flags and counters,
  ''' and the helpers every part calls.
  ''' </summary>
  Friend Module AddInModule

#Region " Host "
    Friend HostDte As EnvDTE80.DTE2
    Friend HostApplication As EnvDTE80.DTE2
    Friend m_ApplicationObject As EnvDTE80.DTE2
    Friend SolutionDte As EnvDTE80.DTE2
    Friend ActiveDte As EnvDTE80.DTE2
    Friend ActiveProjectItem As EnvDTE.ProjectItem
#End Region

#Region " Active objects and services "
    Friend ActiveCommandHandler As Global.Support.PrintSettings
    Friend MessageCatalog As Global.VScodePrint2015.clsMessages
    Friend ActiveCulture As Global.VScodePrint2015.clsCulture
    Friend ExtensionsHelper As Global.VScodePrint2015.clsFileExtensions
    Friend HostFeatures As New HostFeatureFlags
    Friend Logger As New TraceLogger
    Friend ProgressItem As New ProgressLog
    Friend ControlBinder As New ControlLocalizer

    ''' <summary>
    ''' The printing options are those of the active command handler: one object under two names.
    ''' </summary>
    Friend ReadOnly Property PrintSettings As Global.Support.PrintSettings
      Get
        Return ActiveCommandHandler
      End Get
    End Property
#End Region

#Region " Flags, counters and texts "
    Friend IsCollated As Boolean
    Friend IsRecording As Boolean
    Friend IsCancelled As Boolean
    Friend IsInitialized As Boolean
    Friend IsPreviewing As Boolean
    Friend ForceRefresh As Boolean
    Friend SettingsSaved As Boolean
    Friend SolutionChanged As Boolean
    Friend ParseOptionsValue As Boolean
    Friend SuppressOptionEvents As Boolean
    Friend IsLoadingFontItem As Boolean
    Friend PageCount As Integer
    Friend CurrentLine As Integer
    Friend VersionText As String
    Friend FooterText As String
    Friend HeaderText As String
    Friend DebugTraceFile As String
    Friend InvariantCultureInfo As CultureInfo = CultureInfo.InvariantCulture

    Friend ReadOnly Property IsDeveloper As Boolean
      Get
        Return IsDebugMode()
      End Get
    End Property
#End Region

#Region " Registration and trial "
    ''' <summary>
    ''' The lists of rejected keys and of accepted serials, and the keys that decrypt them, are not
    ''' in the project. They stay empty: no key is rejected by a list and no serial is accepted.
    ''' </summary>
    Friend ChecksumBytes As Byte() = New Byte() {}
    Friend TextKeyOne As String = ""
    Friend TextKeyTwo As String = ""
    Friend MessageCodes As Long() = New Long() {}

    ''' <summary>
    ''' The user name that the last key applied in the registration window was issued to.
    ''' </summary>
    Friend amr As String = ""

    Friend Function DecryptedFormat() As String()
      Return New String() {}
    End Function

    Friend Function GetKeyList() As String()
      Return New String() {}
    End Function

    Friend Function DemoTimeoutKeyName() As String
      Return "DemoTimeout"
    End Function

    Friend Function TimeoutKeyName() As String
      Return "Timeout"
    End Function

    Friend Function StoredKeyName() As String
      Return "Stored"
    End Function

    ''' <summary>
    ''' The registry key under HKEY_CURRENT_USER that holds the registration and trial values.
    ''' </summary>
    Friend Function RegistryPath() As String
      Return "Software\" & My.Application.Info.AssemblyName
    End Function

    ''' <summary>
    ''' Whether the store that ReadValue and UpdateVariable use holds a value under keyName.
    ''' </summary>
    Friend Function KeyExists(keyName As String) As Boolean
      Return New XmlAttributeStore().ReadValue(keyName) <> ""
    End Function

    ''' <summary>
    ''' Reads value keyName from the subkey storedKeyName; "" when either is missing.
    ''' </summary>
    Friend Function ReadProtectedValue(keyName As String, storedKeyName As String) As String
      Using key As RegistryKey = Registry.CurrentUser.OpenSubKey(RegistryPath() & "\" & storedKeyName, False)
        If key Is Nothing Then Return ""
        Return CStr(key.GetValue(keyName, ""))
      End Using
    End Function

    ''' <summary>
    ''' True only while today is not past the date stored under TimeoutKeyName; no stored date, or
    ''' one that does not read as a date, gives False.
    ''' </summary>
    Friend Function IsAppDateOk() As Boolean
      Dim stored As String
      Using key As RegistryKey = Registry.CurrentUser.OpenSubKey(RegistryPath(), False)
        If key Is Nothing Then Return False
        stored = CStr(key.GetValue(TimeoutKeyName(), ""))
      End Using
      Dim lastDay As Date
      If Not Date.TryParse(stored, InvariantCultureInfo, DateTimeStyles.RoundtripKind, lastDay) Then Return False
      Return Date.Now <= lastDay
    End Function

    ''' <summary>
    ''' A key that validated still needs the date to be good, as in Connect's check.
    ''' </summary>
    Friend Function CheckActivation() As Boolean
      Return IsAppDateOk()
    End Function
#End Region

#Region " Paths and versions "
    Friend Function AppFolderPath() As String
      Return Path.GetDirectoryName(Reflection.Assembly.GetExecutingAssembly().Location)
    End Function

    Friend Function GetAppFolder() As String
      Return AppFolderPath() & Path.DirectorySeparatorChar
    End Function

    Friend Function IsDebugMode() As Boolean
      Return Debugger.IsAttached
    End Function

    ''' <summary>
    ''' The major version of the host, 0 without a host.
    ''' </summary>
    Friend Function GetVsVersion() As Integer
      If HostApplication Is Nothing Then Return 0
      Return Integer.Parse(HostApplication.Version.Split("."c)(0), InvariantCultureInfo)
    End Function

    ''' <summary>
    ''' The user's options file of this host version, in the application data folder.
    ''' </summary>
    Friend Function GetVsIniName() As String
      Dim name As String = My.Application.Info.AssemblyName
      Return Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.ApplicationData), name, name & GetVsVersion() & ".xml")
    End Function

    ''' <summary>
    ''' The options file that ships beside the assembly.
    ''' </summary>
    Friend Function GetDefaultOptionsFile() As String
      Return Path.Combine(AppFolderPath(), My.Application.Info.AssemblyName & ".xml")
    End Function

    Friend Function GetOptions() As Object
      Return ActiveCommandHandler.OptionsFileGroups()
    End Function

    Friend Function GetOptionsRoot() As Object
      Return ActiveCommandHandler.OptionsFileGroups()
    End Function
#End Region

#Region " Text helpers "
    ''' <summary>
    ''' Cuts s at the last occurrence of marker; s itself when marker is not in it.
    ''' </summary>
    Friend Function RemoveText(s As String, marker As String) As String
      Dim pos As Integer = s.LastIndexOf(marker, StringComparison.Ordinal)
      If pos < 0 Then Return s
      Return s.Substring(0, pos)
    End Function

    Friend Function fnRemovePrefix(text As String, prefix As String) As String
      If text.StartsWith(prefix, StringComparison.Ordinal) Then Return text.Substring(prefix.Length)
      Return text
    End Function

    ''' <summary>
    ''' The first of the stored values that is not blank, "" when all are.
    ''' </summary>
    Friend Function FirstStored(ParamArray values As String()) As String
      For Each value As String In values
        If Not String.IsNullOrWhiteSpace(value) Then Return value.Trim()
      Next
      Return ""
    End Function
#End Region

#Region " Host helpers "
    Friend Function fnProjectOfItem(item As EnvDTE.ProjectItem) As EnvDTE.Project
      Return item.ContainingProject
    End Function

    ''' <summary>
    ''' The language of element, or of the project's code model when element is Nothing.
    ''' </summary>
    Friend Function fnCodeLanguage(project As EnvDTE.Project, element As EnvDTE.CodeElement) As LanguageKind
      Dim language As String = If(element IsNot Nothing, element.Language, project.CodeModel.Language)
      Select Case language
        Case EnvDTE.CodeModelLanguageConstants.vsCMLanguageVB
          Return LanguageKind.VisualBasic
        Case EnvDTE.CodeModelLanguageConstants.vsCMLanguageCSharp
          Return LanguageKind.CSharp
        Case EnvDTE.CodeModelLanguageConstants.vsCMLanguageVC, EnvDTE.CodeModelLanguageConstants.vsCMLanguageMC
          Return LanguageKind.Cpp
        Case Else
          Return LanguageKind.Unknown
      End Select
    End Function

    Friend Function fnProjectItemIsAnOpenDoc(item As EnvDTE.ProjectItem) As Boolean
      Return item IsNot Nothing AndAlso item.IsOpen(EnvDTE.Constants.vsViewKindAny)
    End Function

    ''' <summary>
    ''' Opens the code view of item; wasOpen tells whether it was open before.
    ''' </summary>
    Friend Function ProjectItemOpenWindow(item As EnvDTE.ProjectItem, ByRef wasOpen As Boolean) As EnvDTE.Window
      wasOpen = item.IsOpen(EnvDTE.Constants.vsViewKindCode)
      Return item.Open(EnvDTE.Constants.vsViewKindCode)
    End Function

    Friend Function MemberStorageName(item As EnvDTE.ProjectItem) As String
      Return item.FileNames(1)
    End Function

    ''' <summary>
    ''' Line number line of the document; from column offset on when offset is 1 or more.
    ''' </summary>
    Friend Function GetALine(point As EnvDTE.EditPoint, line As Integer, offset As Integer) As String
      Dim text As String = point.GetLines(line, line + 1)
      If offset >= 1 AndAlso offset <= text.Length Then Return text.Substring(offset - 1)
      Return text
    End Function

    Friend Sub DoEvents()
      System.Windows.Forms.Application.DoEvents()
    End Sub
#End Region

#Region " Errors and messages "
    ''' <summary>
    ''' Logs the error and shows it.
    ''' </summary>
    Friend Sub HandleError(ex As Exception, info As String)
      Logger.WriteLog(String.Format(InvariantCultureInfo, "{0}: {1}", info, ex))
      MsgBox(ex.Message, MsgBoxStyle.Critical, info)
    End Sub

    Friend Sub ReportError(ex As Exception, info As String)
      HandleError(ex, info)
    End Sub

    Friend Sub LogError(ex As Exception, info As String)
      Logger.WriteLog(String.Format(InvariantCultureInfo, "{0}: {1}", info, ex))
    End Sub

    Friend Sub LogError(text As String, info As String)
      Logger.WriteLog(String.Format(InvariantCultureInfo, "{0}: {1}", info, text))
    End Sub

    Friend Function ShowMessage(text As String, caption As String, style As MsgBoxStyle) As MsgBoxResult
      Return MsgBox(text, style, caption)
    End Function

    Friend Function DoMsgBox(text As String, caption As String, style As MsgBoxStyle) As MsgBoxResult
      Return ShowMessage(text, caption, style)
    End Function

    Friend Sub DoMsgBox(ex As Exception, info As String)
      HandleError(ex, info)
    End Sub

    Friend Function MessageBox(text As String, caption As String, style As MsgBoxStyle) As MsgBoxResult
      Return ShowMessage(text, caption, style)
    End Function
#End Region

#Region " Types "
    Friend Enum MessageCode
      NOVALUE = 0
      SUCCESS = Global.VScodePrint2015.clsChabiWala.en_PRODUCT_CODES.PRODUCT_CODE_VSCODEPRINT_2015
      SUCCESS_EXT_TRIAL = Global.VScodePrint2015.clsChabiWala.en_PRODUCT_CODES.PRODUCT_CODE_VSCODEPRINT_2015_UPGRADE
      WORTHLESS = Global.VScodePrint2015.clsChabiWala.en_PRODUCT_CODES.PRODUCT_CODE_NONE
      CPC_ProductCode_Level_9010_fre = Global.VScodePrint2015.clsChabiWala.en_PRODUCT_CODES.PRODUCT_CODE_VSCODEPRINT_2015
      CPC_ProductCode_Level_9011_AiSDo = Global.VScodePrint2015.clsChabiWala.en_PRODUCT_CODES.PRODUCT_CODE_VSCODEPRINT_2015_UPGRADE
      CPC_PrdCoCheck_FatalError_1_9999 = Global.VScodePrint2015.clsChabiWala.en_PRODUCT_CODES.PRODUCT_CODE_NONE
    End Enum

    Friend Enum LanguageKind
      Unknown
      Basic
      VisualBasic
      VBScript
      CSharp
      JScript
      TypeScript
      Sql
      Cpp
      Xml
      FSharp
      Haskell
    End Enum

    Friend Enum DocumentKind
      Page
      Procedure
      ExcludedText
      Line
    End Enum

    Friend Enum ElementTag
      None
    End Enum

    Friend Enum CommandId
      Alphanumerical
      Export
      MessageBoxCodesRegistration
      MessageErrorCaptureEmail
      Options
      PrintOptions
      VBCLASSES
      clsPublikErrEn
      clsPublicMakFileEn
      clsGlobalStringsEN
      clsGlobalStringMsgEn
      frmEPTraceEn
      clsConstantsEn
      clsMessagesEn
      clsErrorHandlerEn
      EnvProviderEn
      clsErrHandlingEn
      clsTimerEn
      clsObjectEn
      clsSitePModeEn
      modPublicEn
      frmEPEnvironBOFFn
      frmEPCopyReportBOFFn
      frmEPAddReportEn
      frmEPDeleteReportEn
      frmEPComparePicturesEn
    End Enum

    Friend Enum PrintQuality
      Export
      Preview
      Print
      High
      Normal
      Low
    End Enum

    Friend Enum ZoomLevel
      FitWidth
      Settings
      Borderless
      Preview
      Draft
      Grayscale
      Landscape
      Standard
      Duplex
      FitToPage
      Color
    End Enum

    Friend Enum Orientation
      Portrait
      Landscape
    End Enum

    Friend Enum IndexPlacement
      EndOfProjectItem
      EndOfProject
      EndOfSolution
      EndOfOutput
    End Enum

    Friend Enum DividerKind
      DivideHeadingKindNone
      PageBreak
      DrawLine
    End Enum

    Friend Enum Alignment
      Left
    End Enum

    Friend Enum HeaderStyle
      Left
      Center
      Right
    End Enum

    Friend Enum LineNumberResetScope
      Never
      StartOfProcedure
      StartOfProjectItem
    End Enum

    Friend Class NodeTag
      Friend Item As Object
      Friend Anchor As Object
    End Class

    Friend Class OutlineItem
      Friend Name As String
      Friend StartLine As Integer
      Friend EndLine As Integer
      Friend DefinitionStartLine As Integer
      Friend HeaderStartLine As Integer
      Friend Kind As EnvDTE.vsCMElement
      Friend LanguageKind As LanguageKind
      Friend Codeelement As Object
    End Class

    Friend Class SearchState
      Friend Language As ParseContext.ContextStyle
      Friend Alignment As Alignment
      Friend bki As Boolean
      Friend bkm As Boolean
    End Class

    Friend Class HeaderFooterText
      Friend sText As String
      Friend sID As String
    End Class

    Friend Class HeaderTexts
      Friend oLeft As New HeaderFooterText
      Friend oCenter As New HeaderFooterText
      Friend oRight As New HeaderFooterText
    End Class

    Friend Class FooterTexts
      Friend oLeft As New HeaderFooterText
      Friend oCenter As New HeaderFooterText
      Friend oRight As New HeaderFooterText
    End Class

    Friend Class FileNames
      Friend ProductKey As String = ""
      Friend MaskedKey As String = ""
      Friend DemoKey As String = ""
    End Class

    Friend Class ColorSpec
    End Class

    Friend Class Header
    End Class

    Friend Class FooterSpec
    End Class

    Friend Class Caption
    End Class

    Friend Class PairDescriptor
    End Class

    Friend Class ReportOptions
    End Class

    Friend Class ExportOption
    End Class

    Friend Class ViewSettings
    End Class

    Friend Class LayoutSet
    End Class

    Friend Class PrintOptions
    End Class

    Friend Class Quota
    End Class

    Friend Class PageSetup
    End Class

    Friend Class ZoomSetting
    End Class

    Friend Class NoteText
    End Class

    Friend Class EdgeFlags
    End Class

    Friend Class SafeString
    End Class

    Friend Class ToggleState
    End Class
#End Region

#Region " Options window "
    ' The error and message helpers the options window calls, under the names its files use.
    Friend Sub FireErr(ex As Exception, info As String)
      HandleError(ex, info)
    End Sub

    ''' <summary>
    ''' Shows text as a message, as ShowMessage does.
    ''' </summary>
    Friend Function FireErr(text As String, caption As String, style As MsgBoxStyle) As MsgBoxResult
      Return ShowMessage(text, caption, style)
    End Function

    Friend Sub GeneralExceptionHandler(ex As Exception, info As String)
      HandleError(ex, info)
    End Sub

    Friend Sub ShowError(ex As Exception, info As String)
      HandleError(ex, info)
    End Sub
#End Region

  End Module

  ''' <summary>
  ''' Which project kinds the host knows and which printer features are supported.
  ''' </summary>
  Friend Class HostFeatureFlags
    Friend m_CSharp_sproj_present As Boolean
    Friend m_CSharp_csproj_present As Boolean
    Friend m_VB_sproj_present As Boolean
    Friend m_VB_vbproj_present As Boolean
    Friend m_VDX_vdproj_present As Boolean
    Friend m_VJS_jsproj_present As Boolean
    Friend m_VJS_njsproj_present As Boolean
    Friend m_VJS_sjsproj_present As Boolean
    Friend m_VJS_sljsproj_present As Boolean
    Friend PaperSizeSupported As Boolean
    Friend DuplexSupported As Boolean
    Friend CollateSupported As Boolean
    Friend QualitySupported As Boolean
    Friend ResolutionSupported As Boolean
  End Class

  ''' <summary>
  ''' Progress of a command: entries go to the log, MsgBarStat to the host's status bar.
  ''' </summary>
  Friend Class ProgressLog
    Friend Sub LogEvent(className As String, funcName As String, info As String)
      AddInModule.Logger.EnterFunction(className, funcName, info)
    End Sub

    Friend Sub UnLogEvent()
      AddInModule.Logger.WriteStatus()
    End Sub

    Friend Sub UnLogEvent(className As String, funcName As String, info As String)
      AddInModule.Logger.WriteStatus(className, funcName, info)
    End Sub

    Friend Sub Log(className As String, funcName As String, info As String)
      AddInModule.Logger.Write(className, funcName, info)
    End Sub

    Friend Sub Write(className As String, funcName As String, info As String)
      AddInModule.Logger.Write(className, funcName, info)
    End Sub

    Friend Sub MsgBarStat(text As String)
      If AddInModule.HostApplication IsNot Nothing Then AddInModule.HostApplication.StatusBar.Text = text
    End Sub
  End Class

  ''' <summary>
  ''' Puts the message catalogue's texts on a window's controls.
  ''' </summary>
  Friend Class ControlLocalizer
    Friend Sub Localize(owner As Object, ParamArray controls As Object())
      AddInModule.MessageCatalog.LocalizeControls(owner, controls)
    End Sub

    Friend Function Localize(kind As AddInModule.CommandId, key As String) As String
      Return AddInModule.MessageCatalog.GetTextForKind(kind, key)
    End Function

    Friend Sub Translate(owner As Object, ParamArray controls As Object())
      Localize(owner, controls)
    End Sub

    Friend Function Translate(kind As AddInModule.CommandId, key As String) As String
      Return Localize(kind, key)
    End Function

    Friend Sub PrepareLabels(owner As Object, ParamArray controls As Object())
      Localize(owner, controls)
    End Sub
  End Class

End Namespace
