Imports System.IO
Imports Support
Imports Xunit

Public Class CatalogueTests

  <Fact>
  Public Sub AMissingEntryYieldsItsFallbackTextAndLocalTextsLoadIntoTheirOwnDocument()
    Dim catalogue As New VScodePrint2015.clsMessages()
    Dim file As String = Path.Combine(AddInModule.GetAppFolder(), String.Format(ResourceLoader.kr(25438), "Tests"))
    IO.File.WriteAllText(file, "<messages><class name=""Options""><entry key=""Title"" value=""Print options""/></class></messages>")

    Assert.True(catalogue.LoadDocument("Tests", False))
    Assert.Equal("Options" & ResourceLoader.kr(1064) & "Missing" & ResourceLoader.kr(24644), catalogue.GetEntryValue("Options", "Missing"))
    Assert.Equal(catalogue.GetEntryValue(ResourceLoader.kr(23352), "Missing"), catalogue.GetText("Missing"))

    IO.File.WriteAllText(file, "<messages><class name=""Options""><entry key=""Title"" value=""My title""/></class></messages>")
    Assert.True(catalogue.LoadDocument("Tests", True))

    Assert.Contains("Print options", catalogue.MainDocument.OuterXml)
    Assert.Contains("My title", catalogue.SecondaryDocument.OuterXml)
  End Sub
End Class
