Imports Support
Imports Xunit

Public Class LicenceTests

  Private Shared Function Segments(ParamArray words() As String) As String
    Return String.Join(ResourceLoader.GetString(21768), words)
  End Function

  <Theory>
  <InlineData("")>
  <InlineData("1234-5678-9ABC-DEF0-1111")>
  <InlineData("only#one")>
  Public Sub MalformedKeysAreRefusedAndRaiseNothing(key As String)
    Dim raised As New List(Of String)
    Dim registration As New VScodePrint2015.clsChabiWala()
    AddHandler registration.RegisteredUser, Sub(ByRef u As String) raised.Add("user")
    AddHandler registration.RegisteredKey, Sub(ByRef k As String) raised.Add("key")
    AddHandler registration.RegisteredProductCode, Sub(ByRef p As VScodePrint2015.clsChabiWala.en_PRODUCT_CODES) raised.Add("code")

    registration.ChabiWala("Jane Doe", key)

    Assert.Empty(raised)
    Assert.False(New VScodePrint2015.clsLicenseKey().TestKey(key, "Jane Doe"))
  End Sub

  <Fact>
  Public Sub AKeyOfAnotherLicenseeOrProductIsRefused()
    Dim lic As New VScodePrint2015.clsLicenseKey()
    Dim key As String = Segments("2328", "3A98", "0001", "7F3C", "12AB")
    Dim issued As Date
    Dim data As Long

    Assert.False(lic.TestKey(key, "Jane Doe"))
    Assert.False(lic.ValidateKey(key, ResourceLoader.GetString(45160), "Jane Doe", 9010, issued, data))
    Assert.False(lic.ValidateKey(key, ResourceLoader.GetString(45349), "Jane Doe", 9011, issued, data))
    Assert.False(AddInModule.IsCollated)
  End Sub
End Class
