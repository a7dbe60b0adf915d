Imports Support
Imports Xunit

Public Class ExtensionMapTests

  <Fact>
  Public Sub KeysIgnoreCaseAndUnknownNamesGetUnknownKind()
    Dim map As New VScodePrint2015.clsFleExtensions()
    map.MapExtension("cs", ResourceLoader.kr(19556))
    map.MapExtension(".Vb", ResourceLoader.kr(18526))
    map.MapExtension("zz", "Klingon")

    Assert.Equal(AddInModule.StageKind.CSharp, map.GetKind("CS"))
    Assert.Equal(AddInModule.StageKind.CSharp, map.GetKind("cS"))
    Assert.Equal(AddInModule.StageKind.VisualBasic, map.GetKind(".vB"))
    Assert.Equal(AddInModule.StageKind.Unknown, map.GetKind("zz"))
    Assert.Equal(AddInModule.StageKind.Unknown, map.GetKind("never mapped"))
    Assert.Throws(Of ArgumentException)(Sub() map.MapExtension("CS", ResourceLoader.kr(19556)))
  End Sub

  <Fact>
  Public Sub AddEntryKeepsTheKeyAsGivenSoLowercaseIsNotFound()
    Dim map As New VScodePrint2015.clsFleExtensions()
    map.AddEntry("ts", AddInModule.StageKind.TypeScript)
    map.AddEntry("FS", AddInModule.StageKind.FSharp)

    Assert.Equal(AddInModule.StageKind.Unknown, map.GetKind("ts"))
    Assert.Equal(AddInModule.StageKind.FSharp, map.GetKind("fs"))
  End Sub
End Class
