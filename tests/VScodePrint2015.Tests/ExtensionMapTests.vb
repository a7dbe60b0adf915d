Imports Support
Imports Xunit

Public Class ExtensionMapTests

  <Fact>
  Public Sub KeysIgnoreCaseAndUnknownNamesGetUnknownKind()
    Dim map As New VScodePrint2015.clsFileExtensions()
    map.MapExtension("cs", ResourceLoader.kr(19556))
    map.MapExtension(".Vb", ResourceLoader.kr(18526))
    map.MapExtension("zz", "Klingon")

    Assert.Equal(AddInModule.LanguageKind.CSharp, map.GetKind("CS"))
    Assert.Equal(AddInModule.LanguageKind.CSharp, map.GetKind("cS"))
    Assert.Equal(AddInModule.LanguageKind.VisualBasic, map.GetKind(".vB"))
    Assert.Equal(AddInModule.LanguageKind.Unknown, map.GetKind("zz"))
    Assert.Equal(AddInModule.LanguageKind.Unknown, map.GetKind("never mapped"))
    Assert.Throws(Of ArgumentException)(Sub() map.MapExtension("CS", ResourceLoader.kr(19556)))
  End Sub

  <Fact>
  Public Sub AddEntryKeepsTheKeyAsGivenSoLowercaseIsNotFound()
    Dim map As New VScodePrint2015.clsFileExtensions()
    map.AddEntry("ts", AddInModule.LanguageKind.TypeScript)
    map.AddEntry("FS", AddInModule.LanguageKind.FSharp)

    Assert.Equal(AddInModule.LanguageKind.Unknown, map.GetKind("ts"))
    Assert.Equal(AddInModule.LanguageKind.FSharp, map.GetKind("fs"))
  End Sub

  <Fact>
  Public Sub RegistryScanAddsItsDefaultsAndAFailedReadFallsBackToTheFixedList()
    Dim store As String = IO.Path.Combine(AddInModule.GetAppFolder(), "registry")
    If IO.Directory.Exists(store) Then IO.Directory.Delete(store, True)
    Environment.SetEnvironmentVariable("MONO_REGISTRY_PATH", store)
    Dim langs As String = String.Format(ResourceLoader.kr(18201), AddInModule.GetVsVersion())
    Dim exts As String = String.Format(ResourceLoader.kr(18361), AddInModule.GetVsVersion())
    AddKey(langs, ResourceLoader.kr(19556), "{1}")
    AddKey(exts, ResourceLoader.kr(18568), "{1}")
    AddKey(exts, ResourceLoader.kr(18596), "{1}")
    Dim map As New VScodePrint2015.clsFileExtensions()
    map.ScanUserRegistry()
    Assert.Equal(AddInModule.LanguageKind.CSharp, map.GetKind(ResourceLoader.kr(18568)))

    ' A second language with the same id fails the next read while the map is filled.
    AddKey(langs, "Other", "{1}")
    map.ScanUserRegistry()
    Assert.Equal(AddInModule.LanguageKind.TypeScript, map.GetKind(ResourceLoader.kr(18596)))
  End Sub

  ''' <summary>
  ''' A key as the scan reads it: listed under its parent, its default value read at the parent's
  ''' name, the separator and its own.
  ''' </summary>
  Private Shared Sub AddKey(parent As String, name As String, value As String)
    Microsoft.Win32.Registry.Users.CreateSubKey(parent & "\" & name)
    Microsoft.Win32.Registry.Users.CreateSubKey(parent & ResourceLoader.kr(1061) & name).SetValue("", value)
  End Sub
End Class
