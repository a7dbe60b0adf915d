Imports System.IO
Imports Support
Imports Xunit

Public Class SettingsTests

  <Fact>
  Public Sub SavedOptionsComeBackFromTheFile()
    Dim file As String = Path.Combine(Path.GetTempPath(), Guid.NewGuid().ToString("N") & ".xml")
    Dim saved As New PrintSettings() With {.SettingsFile = file}
    saved.LineNumberOptions.Interval = 5
    saved.LineNumberOptions.ResetScope = AddInModule.SearchScope.StartOfProcedure
    saved.AlternativeLineOptions.BackColor = Drawing.Color.FromArgb(255, 10, 20, 30)
    saved.HeaderFooterOptions.oFooterStringsIn.oCenter.sText = "page"
    saved.DividerDisplay(1).Kind = AddInModule.BorderSide.PageBreak
    saved.ExcludeFilesAndFolders = "*.Designer.vb;obj"
    saved.SaveOptions("", "")

    Dim read As New PrintSettings() With {.SettingsFile = file}
    Assert.False(read.ValidateSettings())
    read.ReadSettings()

    Assert.True(read.ValidateSettings())
    Assert.Equal(5D, read.LineNumberOptions.Interval)
    Assert.Equal(AddInModule.SearchScope.StartOfProcedure, read.LineNumberOptions.ResetScope)
    Assert.Equal(Drawing.Color.FromArgb(255, 10, 20, 30).ToArgb(), read.AlternativeLineOptions.BackColor.ToArgb())
    Assert.Equal("page", read.HeaderFooterOptions.oFooterStringsIn.oCenter.sText)
    Assert.Equal(AddInModule.BorderSide.PageBreak, read.DividerDisplay(1).Kind)
    Assert.Equal("*.Designer.vb;obj", read.ExcludeFilesAndFolders)
    Assert.Equal("5", read.ReadSettings("LineNumberOptions", "Interval", 0, 0, 0))
  End Sub

  <Fact>
  Public Sub FontItemsComeBackFromTheFile()
    Dim file As String = Path.Combine(Path.GetTempPath(), Guid.NewGuid().ToString("N") & ".xml")
    Dim saved As New PrintSettings() With {.SettingsFile = file}
    saved.ResetCustomColors()
    saved.FontOptions.CustomFontItems("Keyword").Foreground = "#123456"
    saved.FontOptions.CustomFontItems("Keyword").Bold = True
    saved.SaveOptions("", "")

    Dim read As New PrintSettings() With {.SettingsFile = file}
    read.ReadSettings()
    Assert.Equal(BelveNex.PrintPreview.enColorUsing.CustomColors, read.FontOptions.ColorUsing)
    Assert.Equal(5, read.FontOptions.CurrentFontItems.Count)
    Assert.Equal("#123456", read.FontOptions.CurrentFontItems("Keyword").Foreground)
    Assert.True(read.FontOptions.CurrentFontItems("Keyword").Bold)
  End Sub

  <Fact>
  Public Sub TheStoreKeepsOtherEntriesAndReportsChanges()
    Dim file As String = Path.Combine(Path.GetTempPath(), Guid.NewGuid().ToString("N") & ".xml")
    Dim store As New XmlAttributeStore() With {.FileName = file}
    Dim changes As New List(Of String)
    AddHandler store.AttributeChanged, Sub(name, attribute, oldValue, newValue) changes.Add(name & ":" & oldValue & ">" & newValue)

    Assert.Equal("", store.ReadValue("Stored"))
    store.UpdateVariable("Stored", "1")
    store.UpdateVariable("Stored", "2")
    store.UpdateVariable("Other", "x")

    Dim again As New XmlAttributeStore() With {.FileName = file}
    Assert.Equal("2", again.ReadValue("Stored"))
    Assert.Equal("x", again.ReadValue("Other"))
    Assert.Equal({"Stored:>1", "Stored:1>2", "Other:>x"}, changes)
    Assert.False(again.LoadFromFile(file & ".missing", Nothing))

    Dim copy As String = file & ".ini"
    Assert.True(again.Process_File(file, copy))
    Assert.Equal("2", New XmlAttributeStore() With {.FileName = copy}.ReadValue("Stored"))
  End Sub
End Class
