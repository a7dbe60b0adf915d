Imports System.IO
Imports Support
Imports Xunit

Public Class SettingsTests

  <Fact>
  Public Sub SavedOptionsComeBackFromTheFile()
    Dim file As String = Path.Combine(Path.GetTempPath(), Guid.NewGuid().ToString("N") & ".xml")
    Dim saved As New PrintSettings() With {.SettingsFile = file}
    saved.LineNumberOptions.Interval = 5
    saved.LineNumberOptions.ResetScope = AddInModule.LineNumberResetScope.StartOfProcedure
    saved.AlternativeLineOptions.BackColor = Drawing.Color.FromArgb(255, 10, 20, 30)
    saved.HeaderFooterOptions.oFooterStringsIn.oCenter.sText = "page"
    saved.DividerDisplay(1).Kind = AddInModule.DividerKind.PageBreak
    saved.ExcludeFilesAndFolders = "*.Designer.vb;obj"
    saved.SaveOptions("", "")

    Dim read As New PrintSettings() With {.SettingsFile = file}
    Assert.False(read.ValidateSettings())
    read.ReadSettings()

    Assert.True(read.ValidateSettings())
    Assert.Equal(5D, read.LineNumberOptions.Interval)
    Assert.Equal(AddInModule.LineNumberResetScope.StartOfProcedure, read.LineNumberOptions.ResetScope)
    Assert.Equal(Drawing.Color.FromArgb(255, 10, 20, 30).ToArgb(), read.AlternativeLineOptions.BackColor.ToArgb())
    Assert.Equal("page", read.HeaderFooterOptions.oFooterStringsIn.oCenter.sText)
    Assert.Equal(AddInModule.DividerKind.PageBreak, read.DividerDisplay(1).Kind)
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
    Assert.True(again.MergeFile(file, copy))
    Assert.Equal("2", New XmlAttributeStore() With {.FileName = copy}.ReadValue("Stored"))
  End Sub

  <Fact>
  Public Sub RestartKeepsTheSettingsHeldAndForgetsTheLastCommandsValues()
    Dim settings As New PrintSettings() With {.SettingsFile = Path.Combine(Path.GetTempPath(), Guid.NewGuid().ToString("N") & ".xml")}
    settings.ReadSettings()
    settings.Settings.LastZoomFactor = 1.5
    settings.SetValue("temp", "x")

    settings.Restart()

    Assert.Equal(1.5, settings.Settings.LastZoomFactor)
    Assert.Equal(0, settings._cache.Count)
  End Sub

  ' ShowPrintOptions writes the snapshot before the options window opens and stores the settings
  ' when it is confirmed; Cancel (DiscardChanges) reads the snapshot back and stores it.
  <Fact>
  Public Sub TheOptionsWindowKeepsConfirmedEditsAndRestoresCancelledOnes()
    Dim file As String = Path.Combine(Path.GetTempPath(), Guid.NewGuid().ToString("N") & ".xml")
    Dim snapshot As String = file & ".tmp"
    Dim settings As New PrintSettings() With {.SettingsFile = file}
    AddInModule.ActiveCommandHandler = settings
    settings.License.LicenseKey = "stored key"

    settings.SaveOptions("", snapshot)
    settings.LineNumberOptions.Interval = 7
    settings.ApplyOptions()
    settings.Restart()
    Assert.Equal(7D, settings.LineNumberOptions.Interval)
    Assert.Equal("7", settings.ReadSettings("LineNumberOptions", "Interval", 0, 0, 0))

    settings.SaveOptions("", snapshot)
    settings.LineNumberOptions.Interval = 3
    settings.License.LicenseKey = "new key"
    Dim serializer As New XmlAttributeStore
    serializer.Deserialize(snapshot, AddInModule.GetOptions())
    settings.ApplyOptions()
    Assert.Equal(7D, settings.LineNumberOptions.Interval)
    Assert.Equal("7", settings.ReadSettings("LineNumberOptions", "Interval", 0, 0, 0))
    Assert.Equal("new key", settings.License.LicenseKey)
  End Sub

  <Fact>
  Public Sub TheShippedDefaultsRestoreTheOptionsAndLeaveTheLicenceAlone()
    Dim settings As New PrintSettings()
    AddInModule.ActiveCommandHandler = settings
    settings.LineNumberOptions.Interval = 9
    settings.SourceOptions.OutputComments = True
    settings.License.LicenseKey = "stored key"
    settings.XmlPrefs.RegisteredName = "user"

    Assert.True(New XmlAttributeStore().LoadFromFile(AddInModule.GetDefaultOptionsFile(), AddInModule.GetOptionsRoot()))

    Assert.Equal(1D, settings.LineNumberOptions.Interval)
    Assert.False(settings.SourceOptions.OutputComments)
    Assert.Equal("stored key", settings.License.LicenseKey)
    Assert.Equal("user", settings.XmlPrefs.RegisteredName)
  End Sub
End Class
