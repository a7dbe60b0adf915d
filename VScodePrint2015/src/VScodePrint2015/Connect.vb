Option Compare Text
Option Strict On
Option Explicit On

Imports EnvDTE

Imports Microsoft.VisualStudio.CommandBars
Imports Microsoft.Win32

Imports System.Threading

Imports System.Windows.Input

Imports System.Reflection

Imports Microsoft.VisualBasic.ApplicationServices
Imports System.IO

Imports EnvDTE80
Imports Support

Namespace VScodePrint2015
	Public Class Connect
		Implements IDisposable

#Region "Declarations"
		Const ClassName As String = "clsConnect"

		Private WithEvents m_VBProjectItemsEvents As EnvDTE.ProjectItemsEvents
		Private WithEvents m_CSharpProjectItemsEvents As EnvDTE.ProjectItemsEvents

		Private WithEvents m_VBProjectsEvents As EnvDTE.ProjectsEvents
		Private WithEvents m_CSharpProjectsEvents As EnvDTE.ProjectsEvents

		Private m_PreviousLicenseKey As AddInModule.MessageCode
		Private m_AssemName As String
		Private m_AssemText As String
		Private m_CurrMenu As String

		Private cmdPrintParseTreeNode As CommandBarButton
		Private mnuPrintParseTreeNodes As CommandBarPopup = Nothing

		Private m_PrintSession As CodePrintSession
		Private m_ItemMembers As clsProjectItemMembers
		Private m_ThisProjectLoaded As Boolean

		Private WithEvents m_CodeModelEvents As EnvDTE80.CodeModelEvents

		Private WithEvents m_CheckRegistration As clsChabiWala
#End Region

		'------------------------------------------------------------------------------------------------------------------------
		'the code model handlers
		Private Sub CodeModel_ElementAdded(ByVal Element As EnvDTE.CodeElement)
			AddInModule.SolutionChanged = True
		End Sub
		Private Sub m_CodeModelEvents_ElementDeleted(ByVal Parent As Object, ByVal Element As EnvDTE.CodeElement)
			AddInModule.SolutionChanged = True
		End Sub
		Private Sub m_CodeModelEvents_ElementChanged(ByVal Element As EnvDTE.CodeElement, ByVal ChangeKind As EnvDTE80.vsCMChangeKind)
			AddInModule.SolutionChanged = True
		End Sub
		'------------------------------------------------------------------------------------------------------------------------
		'Now for the project item events
		Private Sub m_VBProjectItemsEvents_ItemAdded(ByVal ProjectItem As EnvDTE.ProjectItem) Handles m_VBProjectItemsEvents.ItemAdded
			AddInModule.SolutionChanged = True
		End Sub
		Private Sub m_VBProjectItemsEvents_ItemRemoved(ByVal ProjectItem As EnvDTE.ProjectItem) Handles m_VBProjectItemsEvents.ItemRemoved
			AddInModule.SolutionChanged = True
		End Sub
		Private Sub m_VBProjectItemsEvents_ItemRenamed(ByVal ProjectItem As EnvDTE.ProjectItem, ByVal OldName As String) Handles m_VBProjectItemsEvents.ItemRenamed
			AddInModule.SolutionChanged = True
		End Sub
		'And now for the solution
		Private Sub ProjectEvents_ItemAdded(ByVal Project As EnvDTE.Project) Handles m_VBProjectsEvents.ItemAdded
			AddInModule.SolutionChanged = True
		End Sub
		Private Sub ProjectEvents_ItemRenamed(ByVal Project As EnvDTE.Project, ByVal OldName As String)
			AddInModule.SolutionChanged = True
		End Sub
		'------------------------------------------------------------------------------------------------------------------------
#Region "The Registration Sub"
		'The registration code (not the license checking code)
		Private Function Registration_RegisteredKey(ByVal Chabi As String, ByVal MaskChabi As String) As AddInModule.MessageCode
			Dim bMatched As Boolean
			Dim intLoop1 As Integer
			Dim intLoop2 As Integer
			Dim byteReservedChars() As Byte

			Dim strEval1() As String
			Dim charEval As Char()

			Dim charData As Char()

			' Reset first because the RegisteredProductCode handler fills this during the
			' ChabiWala call; the value returned further down then comes from this call alone.
			m_PreviousLicenseKey = Nothing
			'We MUST reset the Previous License Key object

			m_AssemName = ""
			'And the AssemName variable

			'Now we start checking the Product Code in this next bit of code here
			Call ChabiWala(Chabi, MaskChabi)

			bMatched = False
			byteReservedChars = AddInModule.ChecksumBytes
			strEval1 = AddInModule.DecryptedFormat()

			charData = Chabi.ToCharArray
			For intLoop1 = 0 To strEval1.Length - 1
				'We loop through the entire DECRYPTED array
				'First decrypt the current loop entry
				charEval = clsEandD.Decrypt(strEval1(intLoop1), byteReservedChars, AddInModule.TextKeyTwo, AddInModule.TextKeyOne).ToCharArray
				' The per-character loop only runs when the lengths are equal, so indexing
				' charData by intLoop2 stays in range.
				If (charEval.Length = Chabi.Length) Then
					bMatched = True

					'And we loop through each and every character comparing it with the one from the license key
					For intLoop2 = 0 To charEval.Length - 1
						If (charData(intLoop2) = charEval(intLoop2)) Then
							'We found the characters in the decrypted array
						Else
							bMatched = False
							Exit For
						End If
					Next
				End If
			Next

			' A key found in the decrypted list returns Nothing, which matches no product level in
			' the caller.
			If (bMatched = True) Then
				Return Nothing
			End If
			If (MaskChabi Is Nothing) Then
				'Then we do nothing... all functionality disabled..
				Return Nothing
			Else
				'Lets split the key
				Dim S_MaskedKey_Parts() As String = MaskChabi.Split("-"c)
				' The masked key must split on "-" into exactly five parts, and the third must be
				' four characters long; anything else yields Nothing.
				If (S_MaskedKey_Parts.Length <> 5) Then
					Return Nothing
				End If
				Dim S_This_Part As String = S_MaskedKey_Parts(2)
				If (S_This_Part.Length <> 4) Then
					Return Nothing
				End If
				'Now lets see the version..
				Dim S_Version_Major As Integer
				Dim S_Version_Minor As Integer

				' The third key part holds four hex digits: two for the major version and two for
				' the minor, each divided by 8. For example, "1038" gives 0x10 = 16 / 8 = 2 and
				' 0x38 = 56 / 8 = 7, so version 2.7. CInt rounds values that are not multiples of
				' 8, so 0x0C = 1.5 becomes 2. Non-hex digits throw here, and nothing in this
				' function catches that.
				S_Version_Major = CInt(Int32.Parse(S_This_Part.Substring(0, 2), Globalization.NumberStyles.HexNumber) / 8)
				S_Version_Minor = CInt(Int32.Parse(S_This_Part.Substring(2), Globalization.NumberStyles.HexNumber) / 8)
				' The product code raised by the checker is returned only when the key's major and
				' minor equal this assembly's; otherwise Nothing.
				If (S_Version_Major = My.Application.Info.Version.Major And S_Version_Minor = My.Application.Info.Version.Minor) Then
					Return m_PreviousLicenseKey
				Else
					Return Nothing
				End If
			End If
		End Function

		'And the key checking
		Private Function Registration_RegisteredProductCode(ByVal Chabi As String, ByVal masked_product_code As String, ByRef PC As AddInModule.MessageCode) As Boolean
			Dim k As clsLicenseKey = New clsLicenseKey
			Dim S_MaskedKey_Parts() As String
			Dim serial As Long 'We are reusing this for our own purposes here...
			Dim valid As Boolean = False
			Dim parsed As Boolean = False
			Dim intLoop2 As Integer
			Try
				S_MaskedKey_Parts = masked_product_code.Split("-"c)
				' Any failure here (a null masked code, a non-numeric part, or a Long overflow)
				' leaves parsed False, so the code is reported invalid.
				serial = CLng(ResourceLoader.GetString(9905) & S_MaskedKey_Parts(0))
				parsed = True
			Catch ex As Exception

			End Try
			For intLoop2 = 0 To AddInModule.MessageCodes.Length - 1
				If (parsed AndAlso serial = AddInModule.MessageCodes(intLoop2)) Then
					valid = True
					Exit For
				End If
			Next
			' PC is set on both paths, so the caller never sees the value it passed in.
			If (valid) Then
				PC = AddInModule.MessageCode.CPC_ProductCode_Level_9011_AiSDo
			Else
				PC = AddInModule.MessageCode.CPC_PrdCoCheck_FatalError_1_9999
			End If
			Return valid
		End Function
		''' <summary>
		''' The checker raises its events only while assigned to this WithEvents field, so the field
		''' is set before the call and cleared after it, which also detaches the handlers.
		''' </summary>
		Private Sub ChabiWala(ByVal Chabi As String, ByVal MaskChabi As String)
			m_CheckRegistration = New clsChabiWala
			m_CheckRegistration.ChabiWala(Chabi, MaskChabi)
			m_CheckRegistration = Nothing
		End Sub
#End Region
#Region "The function to check if the registration stuff is fine in this function here"
		''' <summary>
		''' IsCollated starts False, so every path that does not assign it, including an empty
		''' masked key or an unmatched level, leaves it False.
		''' </summary>
		Friend Sub CheckIfRegistrationIsFine()
			Dim sCKey As String = ""
			Dim sMKey As String = ""
			AddInModule.IsCollated = False
			' This reads keys that ReadSettings loaded, so it must run after the settings are
			' read.
			sCKey = Trim(AddInModule.ActiveCommandHandler._outline.ProductKey)
			sMKey = Trim(AddInModule.ActiveCommandHandler._outline.MaskedKey)
			Dim sDKey As String = Trim(AddInModule.ActiveCommandHandler._outline.DemoKey)
			Dim mode As AddInModule.MessageCode
			' Option Compare Text makes these string comparisons case-insensitive.
			If (sMKey <> "") Then
				Select Case Registration_RegisteredKey(sCKey, sMKey)
					Case AddInModule.MessageCode.CPC_ProductCode_Level_9010_fre
						AddInModule.IsCollated = AddInModule.IsAppDateOk()
					Case AddInModule.MessageCode.CPC_ProductCode_Level_9011_AiSDo
						If (sDKey = "") Then
						Else
							If (Registration_RegisteredProductCode(sCKey, Trim(sDKey), mode)) Then
								'OK, its fine... we make it true here...
								AddInModule.IsCollated = True
							End If
						End If
				End Select
			End If
		End Sub
#End Region

		Private Sub m_CheckRegistration_RegisteredKey(ByRef sKey As String) Handles m_CheckRegistration.RegisteredKey
			m_AssemName = sKey
		End Sub

		Private Sub m_CheckRegistration_RegisteredProductCode(ByRef ProductCode As clsChabiWala.en_PRODUCT_CODES) Handles m_CheckRegistration.RegisteredProductCode
			m_PreviousLicenseKey = CType(ProductCode, AddInModule.MessageCode)
		End Sub

		Private Sub m_CheckRegistration_RegisteredVersion(ByRef Version As Short) Handles m_CheckRegistration.RegisteredVersion
		End Sub

		Private Sub M_VBProjectsEvents_ItemRemoved(Project As Project) Handles m_VBProjectsEvents.ItemRemoved
			AddInModule.SolutionChanged = True
		End Sub


		Private Sub M_VBProjectsEvents_ItemRenamed(Project As Project, OldName As String) Handles m_VBProjectsEvents.ItemRenamed
			AddInModule.SolutionChanged = True
		End Sub


		Private Sub M_CSharpProjectsEvents_ItemAdded(Project As Project) Handles m_CSharpProjectsEvents.ItemAdded
			AddInModule.SolutionChanged = True
		End Sub


		Private Sub M_CSharpProjectsEvents_ItemRemoved(Project As Project) Handles m_CSharpProjectsEvents.ItemRemoved
			AddInModule.SolutionChanged = True
		End Sub


		Private Sub M_CSharpProjectsEvents_ItemRenamed(Project As Project, OldName As String) Handles m_CSharpProjectsEvents.ItemRenamed
			AddInModule.SolutionChanged = True
		End Sub


		Private Sub M_CSharpProjectItemsEvents_ItemAdded(ProjectItem As ProjectItem) Handles m_CSharpProjectItemsEvents.ItemAdded
			AddInModule.SolutionChanged = True
		End Sub


		Private Sub M_CSharpProjectItemsEvents_ItemRemoved(ProjectItem As ProjectItem) Handles m_CSharpProjectItemsEvents.ItemRemoved
			AddInModule.SolutionChanged = True
		End Sub


		Private Sub M_CSharpProjectItemsEvents_ItemRenamed(ProjectItem As ProjectItem, OldName As String) Handles m_CSharpProjectItemsEvents.ItemRenamed
			AddInModule.SolutionChanged = True
		End Sub


		'Constructor
		Public Sub New()
			MyBase.New()
		End Sub

		Public Sub OnConnection()

			'------------------------------------------------------------------------------------------------------------------------------------------
			'Now lets go ahead and load the necessary stuff...
			Dim sFuncName As String = ""

			Try
				AddInModule.Logger.EnterFunction(ResourceLoader.GetString(14780), ResourceLoader.GetString(14801), "")
				'Now lets try seting up the 'Extending/localizing' stuff..
				AddInModule.Logger.WriteStatus(ResourceLoader.GetString(14780), ResourceLoader.GetString(14801), ResourceLoader.GetString(9955))

				Mouse.OverrideCursor = System.Windows.Input.Cursors.Wait

				Dim sVersionNo As String
				Dim assemInfo As AssemblyInfo = New AssemblyInfo(Assembly.GetExecutingAssembly)

				' Starts as changed, the same state every project and item event sets.
				AddInModule.SolutionChanged = True

				AddInModule.m_ApplicationObject = AddInModule.HostDte
				'Getting the project item events here
				AddInModule.SuppressOptionEvents = True
				AddInModule.HostApplication = AddInModule.HostDte

				AddInModule.SolutionDte = AddInModule.m_ApplicationObject

				AddInModule.IsRecording = True

				AddInModule.Logger.DetailedLogging = False

				AddInModule.Logger.WriteStatus(ResourceLoader.GetString(14780), ResourceLoader.GetString(14801), ResourceLoader.GetString(14826))

				' Assigning a WithEvents field attaches its Handles methods, so project and item
				' events start flowing from this point.
				m_VBProjectItemsEvents = CType(AddInModule.HostApplication.Events.GetObject(ResourceLoader.GetString(14897)), EnvDTE.ProjectItemsEvents)
				m_CSharpProjectItemsEvents = CType(AddInModule.HostApplication.Events.GetObject(ResourceLoader.GetString(14938)), EnvDTE.ProjectItemsEvents)

				m_VBProjectsEvents = CType(AddInModule.HostApplication.Events.GetObject(ResourceLoader.GetString(14987)), EnvDTE.ProjectsEvents)
				m_CSharpProjectsEvents = CType(AddInModule.HostApplication.Events.GetObject(ResourceLoader.GetString(15020)), EnvDTE.ProjectsEvents)

				'Now lets start...
				AddInModule.Logger.WriteStatus(ResourceLoader.GetString(14780), ResourceLoader.GetString(14801), ResourceLoader.GetString(11648))

				' Cached once; it gates all the setup below and is not rechecked.
				m_ThisProjectLoaded = AddInModule.IsAppDateOk()

				'and start the work with loading the event handlers
				AddInModule.Logger.WriteStatus(ResourceLoader.GetString(15061), True)

				AddInModule.ActiveCommandHandler = New PrintSettings

				'Lets create an instance of this class...

				AddInModule.Logger.WriteStatus(ResourceLoader.GetString(15096), True)
				'lets call another handler here...
				AddInModule.MessageCatalog = New clsMessages

				' The culture object must exist before DetectLanguage, and DetectLanguage must run
				' before LoadDocument because it is the only place LanguageCode is set.
				AddInModule.Logger.WriteStatus(ResourceLoader.GetString(15133), True)
				AddInModule.ActiveCulture = New clsCulture
				AddInModule.Logger.WriteStatus(ResourceLoader.GetString(14780), ResourceLoader.GetString(14801), ResourceLoader.GetString(15168))
				AddInModule.ActiveCommandHandler.ReadSettings()

				AddInModule.Logger.WriteStatus(ResourceLoader.GetString(14780), ResourceLoader.GetString(14801), ResourceLoader.GetString(11648))
				AddInModule.Logger.WriteStatus(ResourceLoader.GetString(15203), True)

				AddInModule.ActiveCulture.DetectLanguage()
				AddInModule.Logger.WriteStatus(ResourceLoader.GetString(15248), True)

				AddInModule.Logger.WriteStatus(ResourceLoader.GetString(14780), ResourceLoader.GetString(14801), ResourceLoader.GetString(15273))
				' When the message document fails to load, the user sees the language code,
				' recording is switched off, and OnDisconnection then skips its cleanup.
				If (AddInModule.MessageCatalog.LoadDocument(AddInModule.ActiveCulture.LanguageCode, False) = True) Then

					'Then all well and good, we exit here...
					AddInModule.Logger.WriteStatus(ResourceLoader.GetString(14780), ResourceLoader.GetString(14801), ResourceLoader.GetString(11648))
					'lets set it to english for now
					Dim oChanger As Globalization.CultureInfo
					oChanger = Threading.Thread.CurrentThread.CurrentCulture

					If (m_ThisProjectLoaded) Then
						If (AddInModule.IsRecording) Then
							If (AddInModule.KeyExists(AddInModule.DemoTimeoutKeyName())) Then

								Dim registration_object As XmlAttributeStore = New XmlAttributeStore
								Dim sdemo As String = registration_object.ReadValue(AddInModule.DemoTimeoutKeyName())
								Dim stomeout As String

								stomeout = registration_object.ReadValue(AddInModule.TimeoutKeyName())

								If (sdemo = stomeout) Then
									'Unblock

								Else
									'Block
									AddInModule.Logger.WriteStatus(ResourceLoader.GetString(14780), ResourceLoader.GetString(14801), ResourceLoader.GetString(15310))
									Call registration_object.UpdateVariable(AddInModule.DemoTimeoutKeyName(), AddInModule.DemoTimeoutKeyName())

									AddInModule.Logger.WriteStatus(ResourceLoader.GetString(14780), ResourceLoader.GetString(14801), ResourceLoader.GetString(11648))
								End If
							Else
								AddInModule.Logger.WriteStatus(ResourceLoader.GetString(14780), ResourceLoader.GetString(14801), ResourceLoader.GetString(15357))
								Dim sttime As String = AddInModule.ReadProtectedValue(AddInModule.TimeoutKeyName(), AddInModule.StoredKeyName())
								AddInModule.Logger.WriteStatus(ResourceLoader.GetString(14780), ResourceLoader.GetString(14801), ResourceLoader.GetString(11648))
							End If

							AddInModule.Logger.WriteStatus(ResourceLoader.GetString(14780), ResourceLoader.GetString(14801), ResourceLoader.GetString(15420))


							m_PrintSession = New CodePrintSession
							m_ItemMembers = New clsProjectItemMembers
							m_PrintSession.ProjectItemMembers = m_ItemMembers
							AddInModule.Logger.WriteStatus(ResourceLoader.GetString(14780), ResourceLoader.GetString(14801), ResourceLoader.GetString(11648))


							'Set up the standard modules
							With AddInModule.HostFeatures
								' These are defaults. Each probe below only turns a flag True when
								' its property read succeeds. A failed read is logged and leaves
								' the default, so flags that start True stay True.
								.m_CSharp_sproj_present = False
								.m_CSharp_csproj_present = False
								.m_VB_sproj_present = True
								.m_VB_vbproj_present = False
								.m_VDX_vdproj_present = True
								.m_VJS_jsproj_present = False
								.m_VJS_njsproj_present = True
								.m_VJS_sjsproj_present = True
								.m_VJS_sljsproj_present = False
							End With

							'Now we go ahead and setup all the other files...
							'------------------------------------------------------------------------------


							AddInModule.ExtensionsHelper = New clsFileExtensions
							AddInModule.Logger.WriteLog(ResourceLoader.GetString(15459))
							AddInModule.ExtensionsHelper.ScanUserRegistry()

							sVersionNo = ResourceLoader.GetString(15510)
							AddInModule.ParseOptionsValue = True

							AddInModule.Logger.EnterFunction(ResourceLoader.GetString(14780), ResourceLoader.GetString(14801), "")
							AddInModule.Logger.WriteLog(ResourceLoader.GetString(15537))
							Dim binaryValue As Integer

							' The value read is discarded; only whether the Properties lookup or
							' CInt throws matters.
							Try
								binaryValue = CInt(AddInModule.HostApplication.Properties(ResourceLoader.GetString(15598), ResourceLoader.GetString(15619)).Item(ResourceLoader.GetString(15628)).Value)
								AddInModule.HostFeatures.m_VB_vbproj_present = True
							Catch ex As Exception
								AddInModule.Logger.WriteLog(ResourceLoader.GetString(15643))
							End Try

							Try
								binaryValue = CInt(AddInModule.HostApplication.Properties(ResourceLoader.GetString(15598), ResourceLoader.GetString(15686)).Item(ResourceLoader.GetString(15628)).Value)
								AddInModule.HostFeatures.m_VJS_sjsproj_present = True
							Catch ex As Exception
								AddInModule.Logger.WriteLog(ResourceLoader.GetString(15693))
							End Try

							Try
								binaryValue = CInt(AddInModule.HostApplication.Properties(ResourceLoader.GetString(15598), ResourceLoader.GetString(15734)).Item(ResourceLoader.GetString(15628)).Value)
								AddInModule.HostFeatures.m_VJS_njsproj_present = True
							Catch ex As Exception
								AddInModule.Logger.WriteLog(ResourceLoader.GetString(15743))
							End Try

							Try
								binaryValue = CInt(AddInModule.HostApplication.Properties(ResourceLoader.GetString(15598), ResourceLoader.GetString(15786)).Item(ResourceLoader.GetString(15797)).Value)
								AddInModule.Logger.WriteLog(ResourceLoader.GetString(15818))
								AddInModule.HostFeatures.m_CSharp_sproj_present = True
							Catch ex As Exception
								AddInModule.Logger.WriteLog(ResourceLoader.GetString(15855))
							End Try

							Try
								binaryValue = CInt(AddInModule.HostApplication.Properties(ResourceLoader.GetString(15598), ResourceLoader.GetString(15900)).Item(ResourceLoader.GetString(15797)).Value)
								AddInModule.HostFeatures.m_CSharp_csproj_present = True
							Catch ex As Exception
								AddInModule.Logger.WriteLog(ResourceLoader.GetString(15913))
							End Try

							Try
								binaryValue = CInt(AddInModule.HostApplication.Properties(ResourceLoader.GetString(15598), ResourceLoader.GetString(15952)).Item(ResourceLoader.GetString(15797)).Value)
								AddInModule.HostFeatures.m_VJS_jsproj_present = True
							Catch ex As Exception
								AddInModule.Logger.WriteLog(ResourceLoader.GetString(15979))
							End Try
							Try
								binaryValue = CInt(AddInModule.HostApplication.Properties(ResourceLoader.GetString(15598), ResourceLoader.GetString(16018)).Item(ResourceLoader.GetString(15797)).Value)
								AddInModule.HostFeatures.m_VJS_sljsproj_present = True
							Catch ex As Exception
								AddInModule.Logger.WriteLog(ResourceLoader.GetString(15979))
							End Try

							'Now lets RE-save these settings
							'----------------------------------------
							AddInModule.Logger.WriteStatus(ResourceLoader.GetString(14780), ResourceLoader.GetString(14801), ResourceLoader.GetString(16029))

							' If validation fails, the version, footer and registration steps are
							' skipped and recording is switched off.
							If (AddInModule.ActiveCommandHandler.ValidateSettings()) Then

								AddInModule.Logger.WriteStatus(ResourceLoader.GetString(14780), ResourceLoader.GetString(14801), ResourceLoader.GetString(11648))

								Dim sName As String
								If (AddInModule.ActiveCommandHandler.ReadSettings(sVersionNo, ResourceLoader.GetString(16054), 0, -1, -1).Equals(ResourceLoader.GetString(16065))) Then
									AddInModule.Logger.DetailedLogging = True
								End If
								sFuncName = ResourceLoader.GetString(16068)
								' An empty Title falls back to the assembly file name without its
								' extension.
								If (assemInfo.Title.Length > 0) Then
									sName = assemInfo.Title
								Else
									sName = System.IO.Path.GetFileNameWithoutExtension(assemInfo.AssemblyName)
								End If
								AddInModule.FooterText = assemInfo.ProductName
								AddInModule.VersionText = String.Format(ResourceLoader.GetString(16107), assemInfo.Version.Major, assemInfo.Version.Minor, assemInfo.Version.Build, assemInfo.Version.Revision)

								AddInModule.Logger.WriteStatus(ResourceLoader.GetString(14780), ResourceLoader.GetString(14801), AddInModule.VersionText)
								CheckIfRegistrationIsFine()
								AddInModule.HeaderText = ResourceLoader.GetString(6777)


								AddInModule.Logger.WriteStatus(ResourceLoader.GetString(14780), ResourceLoader.GetString(14801), ResourceLoader.GetString(16148))

								AddInModule.Logger.WriteLog(ResourceLoader.GetString(16173))
							Else

								'Sorry, invalid registration... cannot proceed any further...

								AddInModule.Logger.WriteStatus(ResourceLoader.GetString(16208), True)
								Dim dlgResult As MsgBoxResult = MsgBox(ResourceLoader.GetString(16253), MsgBoxStyle.Critical)
								AddInModule.IsRecording = False


							End If

						End If

					Else
						Dim dlgResult As MsgBoxResult = AddInModule.ShowMessage(ResourceLoader.GetString(16346), "", MsgBoxStyle.Information)
						AddInModule.IsRecording = False
					End If

					AddInModule.Logger.WriteStatus(ResourceLoader.GetString(14780), ResourceLoader.GetString(14801), ResourceLoader.GetString(16572))
					' This runs whenever the message document loaded, even when the licence-date
					' or validation gates above failed.
					AddInModule.ActiveCommandHandler._fileName = Registration_Version_New_InstallationThis()
					AddInModule.Logger.WriteStatus(ResourceLoader.GetString(14780), ResourceLoader.GetString(14801), String.Format(ResourceLoader.GetString(16595), AddInModule.ActiveCommandHandler._fileName))

					AddInModule.Logger.WriteLog(ResourceLoader.GetString(16618) & AddInModule.IsRecording.ToString)
					AddInModule.ParseOptionsValue = False
					'Now lets set the status message to 'Ready'...
					AddInModule.Logger.WriteStatus(ResourceLoader.GetString(14780), ResourceLoader.GetString(14801), ResourceLoader.GetString(16685))

				Else

					Dim dlgResult As MsgBoxResult = AddInModule.ShowMessage(String.Format(ResourceLoader.GetString(16720), AddInModule.ActiveCulture.LanguageCode), "", MsgBoxStyle.Critical)
					AddInModule.IsRecording = False
				End If

			Catch eOnConnect As Exception
				' Any startup exception is logged and shown, and both flags are reset.
				' ParseOptionsValue is cleared because it may have been left True by the probing
				' step.
				Dim errorText As String
				errorText = String.Format(ResourceLoader.GetString(16817), eOnConnect.ToString)
				AddInModule.Logger.WriteStatus(ResourceLoader.GetString(14780), ResourceLoader.GetString(14801), errorText)
				Dim _dlgResult As MsgBoxResult = MsgBox(errorText)
				AddInModule.IsRecording = False
				AddInModule.ParseOptionsValue = False
			Finally
				' Runs on every exit path, including exceptions, so the wait cursor is never left
				' on.
				Mouse.OverrideCursor = Nothing

				AddInModule.Logger.WriteStatus()

			End Try


		End Sub

		Public Sub OnDisconnection()
			Dim sFuncName As String = ""
			Try
				AddInModule.Logger.WriteSection(ResourceLoader.GetString(16908))
				AddInModule.Logger.EnterFunction(ResourceLoader.GetString(14780), ResourceLoader.GetString(16908), "")
				' Cleanup only happens while recording. It ends with IsRecording False, so a
				' second call exits early; the Exit Sub still runs the Finally block.
				If (AddInModule.IsRecording) Then

					If (AddInModule.ActiveCommandHandler IsNot Nothing) Then
						AddInModule.ActiveCommandHandler.WriteSetting(ResourceLoader.GetString(16939), "")
					End If

					m_PrintSession = Nothing
					m_ItemMembers = Nothing
					AddInModule.ActiveDte = Nothing

					Try

						' Clearing these globals means a later Dispose finds them Nothing and
						' skips them.
						If (AddInModule.MessageCatalog Is Nothing = False) Then
							AddInModule.MessageCatalog.Dispose()
							AddInModule.MessageCatalog = Nothing
						End If
						AddInModule.ActiveCommandHandler = Nothing
						AddInModule.IsRecording = False
						If (AddInModule.ActiveCulture Is Nothing = False) Then
							AddInModule.ActiveCulture = Nothing
						End If

					Catch ex As Exception

					End Try
				Else
					Exit Sub
				End If
			Catch exNull As NullReferenceException

			Catch exOther As Exception
			Finally
				AddInModule.Logger.WriteStatus()
			End Try
		End Sub


		Private Function Registration_Version_New_InstallationThis() As String
			Dim MSVSVersion As String = ""

			Dim vers As Integer = AddInModule.GetVsVersion()
			Try
				If (AddInModule.IsAppDateOk()) Then
					' Registry.GetValue returns Nothing when the key itself is absent. The
					' ToString call then throws, and the catch yields an empty string.
					MSVSVersion = Registry.GetValue(String.Format(ResourceLoader.GetString(16994), AddInModule.HostApplication.Version) & ResourceLoader.GetString(17103), ResourceLoader.GetString(17118), "").ToString
				Else
					MSVSVersion = ""
				End If
			Catch ex As Exception
				MSVSVersion = ""
			End Try

			' Lower-cased with the invariant culture so the result does not depend on the user's
			' locale.
			Return _EncodeMSVS_Version_New_Method(MSVSVersion).ToLower(AddInModule.InvariantCultureInfo)
		End Function
		Private Function _EncodeMSVS_Version_New_Method(ByVal str As String) As String
			' Under Option Compare Text, these cases match regardless of letter case. Unrecognised
			' editions fall through to an empty string.
			Select Case str
				Case ResourceLoader.GetString(17143)
					Return ResourceLoader.GetString(17216)
				Case ResourceLoader.GetString(17225)
					Return ResourceLoader.GetString(17298)
				Case Else

			End Select
			Return ""

		End Function

		Friend WriteOnly Property MenuEnabled() As Boolean
			Set(ByVal Value As Boolean)
				Dim sFuncName As String = ""
				Try
					AddInModule.Logger.EnterFunction(ResourceLoader.GetString(14780), ResourceLoader.GetString(17309), "")

					' ActiveDte must be set or this cast fails and the error goes to HandleError;
					' OnDisconnection clears it.
					Dim _DTECommandBars As CommandBars = CType(AddInModule.ActiveDte.CommandBars, CommandBars)
					Dim _commandBar As CommandBar = _DTECommandBars.Item(ResourceLoader.GetString(17330))
					For Each _commandBarControl As CommandBarControl In _commandBar.Controls
						' The caption comparison is case-insensitive under Option Compare Text,
						' and only the first matching control is changed.
						If (_commandBarControl.Caption = ResourceLoader.GetString(17345)) Then
							_commandBarControl.Enabled = True
							Exit For
						End If
					Next

				Catch ex As Exception
					AddInModule.HandleError(ex, sFuncName)
				End Try
			End Set

		End Property

#Region " IDisposable Support "
		Private disposedValue As Boolean = False 'To detect redundant calls

		' IDisposable
		Protected Overridable Overloads Sub Dispose(ByVal disposing As Boolean)
			' The guard makes repeat calls do nothing. Owned objects are disposed only when called
			' with disposing True, but the fields below are cleared in both cases.
			If Not Me.disposedValue Then
				If disposing Then
					If (m_PrintSession IsNot Nothing) Then
						m_PrintSession.Dispose()
					End If
					If (AddInModule.MessageCatalog Is Nothing = False) Then
						AddInModule.MessageCatalog.Dispose()
					End If
					If (AddInModule.ActiveCommandHandler IsNot Nothing) Then
						AddInModule.ActiveCommandHandler.Dispose()
					End If
				End If

				cmdPrintParseTreeNode = Nothing
				mnuPrintParseTreeNodes = Nothing
				m_ItemMembers = Nothing
				m_CodeModelEvents = Nothing
				m_CheckRegistration = Nothing
			End If
			Me.disposedValue = True
		End Sub

		' This code added by Visual Basic to correctly implement the disposable pattern.
		Friend Overloads Sub Dispose()
			' Do not change this code.  Put cleanup code in Dispose(ByVal disposing As Boolean) above.
			Dispose(True)
			GC.SuppressFinalize(Me)
		End Sub
		Private Overloads Sub IDisposable_Dispose() Implements IDisposable.Dispose
			Me.Dispose()
		End Sub
#End Region
	End Class
End Namespace
