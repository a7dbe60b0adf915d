Option Explicit On
Option Strict On

Imports System.Globalization
Imports System.Threading
Imports Support

Namespace VScodePrint2015
	Public Class clsCulture
		Const ClassName As String = "clsCulture"

		Private m_ActiveCulture As CultureInfo

		Private m_CultureAtStartup As CultureInfo
		Private m_CurrentUICultureAtStartup As CultureInfo

		Private m_CurrentCultureName As String

		'Constructor
		Friend Sub New()
			Dim sFuncName As String = ""
			Try
				AddInModule.Logger.EnterFunction(ResourceLoader.GetString(17831), ResourceLoader.GetString(18036), "")
				' Captured at construction, before DetectLanguage runs; StartupCulture and
				' StartupUiCulture keep returning these startup values even if the thread culture
				' later changes.
				m_CultureAtStartup = Threading.Thread.CurrentThread.CurrentCulture
				m_CurrentUICultureAtStartup = Threading.Thread.CurrentThread.CurrentUICulture
				AddInModule.Logger.WriteLog(String.Format(ResourceLoader.GetString(18043), m_CultureAtStartup))
				AddInModule.Logger.WriteLog(String.Format(ResourceLoader.GetString(18122), m_CurrentUICultureAtStartup))
			Catch ex As Exception
				' On failure the startup cultures may stay Nothing, and the properties then return
				' Nothing.
				AddInModule.HandleError(ex, sFuncName)
			End Try
		End Sub

		Friend Sub DetectLanguage()
			Dim sFuncName As String = ""
			Try
				AddInModule.Logger.EnterFunction(ResourceLoader.GetString(17831), ResourceLoader.GetString(17852), "")

				Dim uiCulture As CultureInfo
				' The UI culture is used here, not the formatting culture.
				uiCulture = Threading.Thread.CurrentThread.CurrentUICulture

				AddInModule.Logger.WriteLog(String.Format(ResourceLoader.GetString(17887), uiCulture.Name))

				Dim strCultureName As String = uiCulture.Name
				m_CurrentCultureName = ResourceLoader.GetString(17934)

				If (strCultureName.StartsWith(ResourceLoader.GetString(17945))) Then
					m_CurrentCultureName = ResourceLoader.GetString(17950)
				End If
				' Checked after the first prefix, so when both match, this one wins.
				If (strCultureName.StartsWith(ResourceLoader.GetString(17961))) Then
					m_CurrentCultureName = ResourceLoader.GetString(17966)
				End If

				AddInModule.Logger.WriteLog(String.Format(ResourceLoader.GetString(17977), m_CurrentCultureName))
				m_CurrentCultureName = ResourceLoader.GetString(17934)
				m_ActiveCulture = uiCulture
			Catch ex As Exception
				AddInModule.HandleError(ex, sFuncName)
			End Try
		End Sub

		''' <summary>
		''' Detects the language again, for a culture changed since the start.
		''' </summary>
		Friend Sub Refresh()
			DetectLanguage()
		End Sub

		''' <summary>
		''' ActiveCulture and LanguageCode stay Nothing until DetectLanguage completes; Connect
		''' reads LanguageCode for LoadDocument only after calling it.
		''' </summary>
		Friend ReadOnly Property ActiveCulture() As CultureInfo
			Get
				Return m_ActiveCulture
			End Get
		End Property
		Friend ReadOnly Property StartupCulture() As CultureInfo
			Get
				Return m_CultureAtStartup
			End Get
		End Property
		Friend ReadOnly Property StartupUiCulture() As CultureInfo
			Get
				Return m_CurrentUICultureAtStartup
			End Get
		End Property
		Friend ReadOnly Property LanguageCode() As String
			Get
				Return m_CurrentCultureName
			End Get
		End Property
	End Class
End Namespace
