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

Public Class DecryptionTests

  <Fact>
  Public Sub TextDecryptsOnlyWithTheKeyItWasEncryptedWith()
    Dim key As Byte() = Enumerable.Range(1, 32).Select(Function(i) CByte(i)).ToArray()
    Dim iv As String = "0123456789abcdef"
    Dim cipher As String
    Using aes As New Security.Cryptography.RijndaelManaged() With {.Mode = Security.Cryptography.CipherMode.CBC}
      Dim plain As Byte() = Text.Encoding.UTF8.GetBytes("licensed to Jane Doe")
      cipher = Convert.ToBase64String(aes.CreateEncryptor(key, Text.Encoding.ASCII.GetBytes(iv)).TransformFinalBlock(plain, 0, plain.Length))
    End Using

    Assert.Equal("licensed to Jane Doe", VScodePrint2015.clsEandD.Decrypt(cipher, key, "salt", iv))
    Dim otherKey As Byte() = key.Reverse().ToArray()
    Dim decrypted As String = Nothing
    Try
      decrypted = VScodePrint2015.clsEandD.Decrypt(cipher, otherKey, "salt", iv)
    Catch ex As Security.Cryptography.CryptographicException
    End Try
    Assert.NotEqual("licensed to Jane Doe", decrypted)
  End Sub
End Class
