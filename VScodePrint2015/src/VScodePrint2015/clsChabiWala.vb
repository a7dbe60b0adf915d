Imports System
Imports System.Data
Imports System.Windows.Forms
Imports System.Security.Cryptography
Imports System.Text
Imports System.Threading
Imports Support

Namespace VScodePrint2015

    ''' <summary>
    ''' Checks a user name and registration code and, on success, reports the registration details
    ''' through events rather than a return value. ChabiWala first runs TestKey on the code, then
    ''' tries ValidateKey for a full 2015 licence and, if that fails, for a 2015 upgrade licence. A
    ''' match raises the user, key, version, date and product code events. A failed check raises
    ''' none, so a caller without handlers, or with a bad code, sees nothing happen.
    ''' </summary>
    Public Class clsChabiWala
        ''' <summary>
        ''' Handlers receive their argument ByRef and may overwrite it, but ChabiWala takes the user
        ''' name and key ByVal, so such changes never reach its caller.
        ''' </summary>
        Public Delegate Sub RegisteredVersionEventHandler(ByRef Version As Short)
        Public Delegate Sub RegisteredUserEventHandler(ByRef User As String)
        Public Delegate Sub RegisteredKeyEventHandler(ByRef Key As String)
        Public Delegate Sub RegisteredProductCodeEventHandler(ByRef ProductCode As en_PRODUCT_CODES)
        Public Delegate Sub RegisteredDateEventHandler(ByRef RegisteredDate As String)

        ''' <summary>
        ''' ChabiWala passes 9010 and 9011 to ValidateKey and reports the matching 2015 and 2015
        ''' upgrade members.
        ''' </summary>
        Public Enum en_PRODUCT_CODES
            PRODUCT_CODE_VSCODEPRINT_2008 = 8888
            PRODUCT_CODE_VSCODEPRINT_2008_UPGRADE = 8889
            PRODUCT_CODE_VSCODEPRINT_2010 = 8890
            PRODUCT_CODE_VSCODEPRINT_2010_UPGRADE = 8891
            PRODUCT_CODE_VSCODEPRINT_2012 = 8892
            PRODUCT_CODE_VSCODEPRINT_2012_UPGRADE = 8893
            PRODUCT_CODE_VSCODEPRINT_2013 = 8896
            PRODUCT_CODE_VSCODEPRINT_2013_UPGRADE = 8897
            PRODUCT_CODE_VSCODEPRINT_2015 = 9010
            PRODUCT_CODE_VSCODEPRINT_2015_UPGRADE = 9011
            PRODUCT_CODE_NONE = 9999
        End Enum


        Public Event RegisteredVersion As RegisteredVersionEventHandler

        Public Event RegisteredUser As RegisteredUserEventHandler

        Public Event RegisteredKey As RegisteredKeyEventHandler

        Public Event RegisteredProductCode As RegisteredProductCodeEventHandler

        Public Event RegisteredDate As RegisteredDateEventHandler

        Sub ChabiWala(ByVal UserName As String, ByVal RegistrationCode As String)
            Dim lic As New clsLicenseKey(), dtRegistrationDate As Date, Version As Int16
            If lic.TestKey(RegistrationCode, UserName) Then
                ' The full licence, code 9010, is tried first. The date and version variables
                ' passed here are the values the events report.
                If lic.ValidateKey(RegistrationCode, ResourceLoader.GetString(45160), UserName, 9010, dtRegistrationDate, Version) Then
                    RaiseEvent RegisteredUser(UserName)
                    RaiseEvent RegisteredKey(RegistrationCode)
                    RaiseEvent RegisteredVersion(Version)
                    RaiseEvent RegisteredProductCode(en_PRODUCT_CODES.PRODUCT_CODE_VSCODEPRINT_2015)
                    ' The date uses a format string loaded from resources and the current UI
                    ' culture, so the same registration can print differently per language.
                    RaiseEvent RegisteredDate(dtRegistrationDate.ToString(ResourceLoader.GetString(45346), Thread.CurrentThread.CurrentUICulture))
                ElseIf lic.ValidateKey(RegistrationCode, ResourceLoader.GetString(45349), UserName, 9011, dtRegistrationDate, Version) Then
                    RaiseEvent RegisteredUser(UserName)
                    RaiseEvent RegisteredKey(RegistrationCode)
                    RaiseEvent RegisteredVersion(Version)
                    ' This branch raises the date event before the product code event, the reverse
                    ' of the full-licence branch, so handlers see a different order.
                    RaiseEvent RegisteredDate(dtRegistrationDate.ToString(ResourceLoader.GetString(45346), Thread.CurrentThread.CurrentUICulture))
                    RaiseEvent RegisteredProductCode(en_PRODUCT_CODES.PRODUCT_CODE_VSCODEPRINT_2015_UPGRADE)
                End If

            End If
            lic = Nothing
        End Sub


    End Class


End Namespace
