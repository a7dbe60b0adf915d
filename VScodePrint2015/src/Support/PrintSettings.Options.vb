Namespace Support
  Partial Friend Class PrintSettings

#Region " Option groups "
    Friend SourceOptions As New SourceSettings
    Friend LineNumberOptions As New LineNumberSettings
    Friend RenderToPageView As New PageViewSettings
    Friend WatermarkOptions As New WatermarkSettings
    Friend PrintMethodOptions As New PrintMethodSettings
    Friend HeaderFooterOptions As New HeaderFooterSettings
    Friend AlternativeLineOptions As New AlternativeLineSettings
    Friend BitmapOptions As New BitmapSettings
    Friend ConnectingLineOptions As New ConnectingLineSettings
    Friend CoversheetOptions As New CoversheetSettings
    Friend Current As New CurrentSettings
    Friend Settings As New ViewerSettings
    Friend rtSln As New SolutionRenderSettings
    Friend License As New LicenseInfo
    Friend PageSetup As New PageSetupSettings
    Friend XmlPrefs As New PreferenceInfo
    Friend IntfOptionsOutput As New OutputSettings
    Friend IntfOptionsPreview As New PreviewSettings
    Friend DividerLines As New DividerSettings
    Friend General As New GeneralSettings

    ''' <summary>
    ''' One divider per DocumentKind.
    ''' </summary>
    Private m_dividers As DividerSettings() = NewDividers()

    Private m_settingsFile As String
#End Region

    ''' <summary>
    ''' The file ReadSettings reads and SaveOptions writes; the host's options file unless set.
    ''' </summary>
    Friend Property SettingsFile As String
      Get
        If m_settingsFile Is Nothing Then m_settingsFile = AddInModule.GetVsIniName()
        Return m_settingsFile
      End Get
      Set(value As String)
        m_settingsFile = value
      End Set
    End Property

    Friend ReadOnly Property FontOptions As BelveNex.PrintPreview.clsFonts
      Get
        Return _fonts
      End Get
    End Property

    ''' <summary>
    ''' The host editor's display items that print code, in the order of enSpanKind, and their
    ''' usual colours in the editor for when there is no host.
    ''' </summary>
    Friend Shared ReadOnly EditorItems As String() = {"Plain Text", "Keyword", "Comment", "String", "Line Number"}
    Private Shared ReadOnly EditorColors As Color() = {Color.Black, Color.Blue, Color.Green, Color.DarkRed, Color.Teal}

    ''' <summary>
    ''' The three colour modes: the editor's colours, no colour, the user's colours (which start
    ''' from the editor's).
    ''' </summary>
    Friend Sub ResetEditorFonts()
      _fonts.ColorUsing = BelveNex.PrintPreview.enColorUsing.WinWordSourceCodeEditor
      _fonts.OutputInColor = True
      FillFontItems(_fonts.EditorFontItems, True)
    End Sub

    Friend Sub ResetNoColor()
      _fonts.ColorUsing = BelveNex.PrintPreview.enColorUsing.NoColor
      _fonts.OutputInColor = False
      FillFontItems(_fonts.EditorFontItems, False)
    End Sub

    Friend Sub ResetCustomColors()
      _fonts.ColorUsing = BelveNex.PrintPreview.enColorUsing.CustomColors
      _fonts.OutputInColor = True
      If _fonts.CustomFontItems.Count = 0 Then FillFontItems(_fonts.CustomFontItems, True)
    End Sub

    ''' <summary>
    ''' Fills items with the editor's display items: font and colours from the host editor's Fonts
    ''' and Colors page (OLE colours), the usual ones without a host; black on white without colour.
    ''' </summary>
    Private Shared Sub FillFontItems(items As BelveNex.PrintPreview.clsFontItems, inColor As Boolean)
      Dim page As EnvDTE.Properties = Nothing
      Dim colors As EnvDTE.FontsAndColorsItems = Nothing
      If AddInModule.HostApplication IsNot Nothing Then
        page = AddInModule.HostApplication.Properties("FontsAndColors", "TextEditor")
        colors = CType(page.Item("FontsAndColorsItems").Object, EnvDTE.FontsAndColorsItems)
      End If
      items.Clear()
      For i As Integer = 0 To EditorItems.Length - 1
        Dim item As New BelveNex.PrintPreview.clsFontItem With {.ID = CStr(i), .FontFor = EditorItems(i), .DisplayName = EditorItems(i), .Name = "Consolas", .Size = 10,
                                                              .AllowColorMaintenance = True, .isCodeFont = i <> BelveNex.PrintPreview.enSpanKind.LineNumber}
        Dim fore As Color = EditorColors(i)
        Dim back As Color = Color.White
        If page IsNot Nothing Then
          Dim colorable As EnvDTE.ColorableItems = colors.Item(EditorItems(i))
          item.Name = CStr(page.Item("FontFamily").Value)
          item.Size = CInt(page.Item("FontSize").Value)
          item.Bold = colorable.Bold
          fore = ColorTranslator.FromOle(CInt(colorable.Foreground))
          back = ColorTranslator.FromOle(CInt(colorable.Background))
        End If
        item.Foreground = ColorTranslator.ToHtml(If(inColor, fore, Color.Black))
        item.Background = ColorTranslator.ToHtml(If(inColor, back, Color.White))
        items.Add(item)
      Next
    End Sub

    Friend ReadOnly Property DividerDisplay(index As Integer) As DividerSettings
      Get
        Return m_dividers(index)
      End Get
    End Property

    Friend Property ExcludeFilesAndFolders As String
      Get
        Return General.ExcludeFilesAndFolders
      End Get
      Set(value As String)
        General.ExcludeFilesAndFolders = value
      End Set
    End Property

    ''' <summary>
    ''' The objects whose fields are the stored settings, each under the name of its entries.
    ''' </summary>
    Friend Function OptionGroups() As Dictionary(Of String, Object)
      Dim groups As New Dictionary(Of String, Object) From {
        {"SourceOptions", SourceOptions}, {"LineNumberOptions", LineNumberOptions}, {"RenderToPageView", RenderToPageView},
        {"WatermarkOptions", WatermarkOptions}, {"PrintMethodOptions", PrintMethodOptions}, {"HeaderFooterOptions", HeaderFooterOptions},
        {"AlternativeLineOptions", AlternativeLineOptions}, {"BitmapOptions", BitmapOptions}, {"ConnectingLineOptions", ConnectingLineOptions},
        {"CoversheetOptions", CoversheetOptions}, {"Current", Current}, {"Settings", Settings}, {"rtSln", rtSln}, {"License", License},
        {"PageSetup", PageSetup}, {"XmlPrefs", XmlPrefs}, {"IntfOptionsOutput", IntfOptionsOutput}, {"IntfOptionsPreview", IntfOptionsPreview},
        {"DividerLines", DividerLines}, {"General", General}, {"IndexOptions", IndexOptions}, {"_outline", _outline}, {"FontOptions", _fonts}}
      For i As Integer = 0 To m_dividers.Length - 1
        groups.Add("DividerDisplay" & i, m_dividers(i))
      Next
      Return groups
    End Function

    ''' <summary>
    ''' The option groups an options file carries: all but the registration and licence values.
    ''' </summary>
    Friend Function OptionsFileGroups() As Dictionary(Of String, Object)
      Dim groups As Dictionary(Of String, Object) = OptionGroups()
      groups.Remove("License")
      groups.Remove("_outline")
      groups.Remove("XmlPrefs")
      Return groups
    End Function

    ''' <summary>
    ''' Reads the settings file; without one the settings keep their values. Either way the
    ''' settings count as valid afterwards. Font items not there yet start from the editor's, so
    ''' that the stored ones have items to be read into.
    ''' </summary>
    Friend Sub ReadSettings()
      If _fonts.EditorFontItems.Count = 0 Then FillFontItems(_fonts.EditorFontItems, True)
      If _fonts.CustomFontItems.Count = 0 Then FillFontItems(_fonts.CustomFontItems, True)
      Dim store As New XmlAttributeStore
      store.LoadFromFile(SettingsFile, OptionGroups())
      _isReady = True
      _lastUpdated = Now
    End Sub

    ''' <summary>
    ''' The stored value of the entry section.key, "" when there is none. The three numbers are
    ''' not read.
    ''' </summary>
    Friend Function ReadSettings(section As String, key As String, a As Integer, b As Integer, c As Integer) As String
      Dim store As New XmlAttributeStore
      store.FileName = SettingsFile
      Return store.ReadValue(section & "." & key)
    End Function

    Friend Function ValidateSettings() As Boolean
      Return _isReady
    End Function

    Friend Sub WriteSetting(name As String, value As String)
      Dim store As New XmlAttributeStore
      store.FileName = SettingsFile
      store.UpdateVariable(name, value)
    End Sub

    ''' <summary>
    ''' Keeps value under name for this session only.
    ''' </summary>
    Friend Sub SetValue(name As String, value As String)
      _cache(name) = value
    End Sub

    ''' <summary>
    ''' Empties what SetValue kept; the two texts are not read.
    ''' </summary>
    Friend Sub ClearHistory(a As String, b As String)
      _cache.Clear()
    End Sub

    ''' <summary>
    ''' Writes the settings to SettingsFile when fileName is empty, else the options to the options
    ''' file fileName. mode is not read.
    ''' </summary>
    Friend Sub SaveOptions(mode As String, fileName As String)
      Dim store As New XmlAttributeStore
      If String.IsNullOrEmpty(fileName) Then
        store.Serialize(SettingsFile, OptionGroups())
      Else
        store.Serialize(fileName, OptionsFileGroups())
      End If
    End Sub

    ''' <summary>
    ''' Makes the values now held (for instance just read back from a snapshot) the stored
    ''' settings.
    ''' </summary>
    Friend Function ApplyOptions() As Boolean
      SaveOptions("", "")
      Return True
    End Function

    ''' <summary>
    ''' Each command starts without the values SetValue kept for the one before; the settings keep
    ''' what they hold.
    ''' </summary>
    Friend Sub Restart()
      ClearHistory("", "")
    End Sub

    Protected Overridable Sub Dispose(disposing As Boolean)
      If Not disposedValue Then
        If disposing Then _cache.Clear()
        disposedValue = True
      End If
    End Sub

    Private Shared Function NewDividers() As DividerSettings()
      Dim kinds As Array = [Enum].GetValues(GetType(AddInModule.DocumentKind))
      Dim dividers(kinds.Length - 1) As DividerSettings
      For i As Integer = 0 To dividers.Length - 1
        dividers(i) = New DividerSettings
      Next
      Return dividers
    End Function

#Region " Group types "
    Friend Class SourceSettings
      Friend OutputCollapsedOutlines As Boolean
      Friend OutputComments As Boolean
      Friend OutputDesignerCode As Boolean
    End Class

    Friend Class LineNumberSettings
      Friend Interval As Decimal = 1
      Friend OutputLineNumbers As Boolean
      Friend ResetScope As AddInModule.LineNumberResetScope
    End Class

    Friend Class PageViewSettings
      Friend AutoCollapse As Boolean
    End Class

    Friend Class WatermarkSettings
      Friend bOutputWatermark As Boolean
      Friend sImageFileName As String
    End Class

    Friend Class PrintMethodSettings
      Friend bOutputTOC As Boolean
      Friend bTOCIncludeMethods As Boolean
      Friend bTOCIncludeProperties As Boolean
      Friend bTOCSortMethodsAndPropertiesAlphabetically As Boolean
    End Class

    Friend Class HeaderFooterSettings
      Friend oHeaderStringsIn As New AddInModule.HeaderTexts
      Friend oFooterStringsIn As New AddInModule.FooterTexts
    End Class

    Friend Class AlternativeLineSettings
      Friend AlphaBlend As Decimal
      Friend BackColor As System.Drawing.Color
      Friend UseAlternativeColors As Boolean
    End Class

    Friend Class BitmapSettings
      Friend Alignment As AddInModule.HeaderStyle
      Friend FolderName As String
      Friend OutputBitmaps As Boolean
    End Class

    Friend Class ConnectingLineSettings
      Friend DrawLines As Boolean
      Friend LineStyle As New LineStyleSettings
    End Class

    Friend Class LineStyleSettings
      Friend Color As System.Drawing.Color
      Friend Thickness As Integer
    End Class

    Friend Class CoversheetSettings
      Friend FileName As String
      Friend OutputCoversheet As Boolean
    End Class

    Friend Class CurrentSettings
      Friend SectionLanguage As Object
      Friend Zoom As AddInModule.ZoomLevel
    End Class

    Friend Class ViewerSettings
      Friend LastWindowPositions As String
      Friend LastZoomFactor As Double
      Friend LastZoomMode As C1.Win.C1Preview.ZoomModeEnum
      Friend LastTabWidth As Integer
    End Class

    Friend Class SolutionRenderSettings
      Friend strRVersion As String
    End Class

    Friend Class LicenseInfo
      Friend ClientKey As String = ""
      Friend LicenseKey As String = ""
      Friend ExtensionKey As String = ""
    End Class

    Friend Class PageSetupSettings
      Friend Zoom As AddInModule.ZoomLevel
      Friend Orientation As AddInModule.Orientation
      Friend PaperKind As System.Drawing.Printing.PaperKind
      Friend Margins As New MarginSettings
    End Class

    Friend Class PreferenceInfo
      Friend RegisteredName As String
    End Class

    Friend Class OutputSettings
      Friend OptionsSelectedDevice As String
    End Class

    Friend Class PreviewSettings
      Friend IntfExportLanguage As ParseContext.ContextStyle
    End Class

    Friend Class DividerSettings
      Friend Kind As AddInModule.DividerKind
      Friend LineItem As New LineItemSettings
    End Class

    Friend Class LineItemSettings
      Friend LineThickness As Short
      Friend LineColor As System.Drawing.Color
    End Class

    Friend Class GeneralSettings
      Friend ExcludeFilesAndFolders As String
    End Class
#End Region

#Region " Options window "
    Friend IndexOptions As New IndexSettings

    ''' <summary>
    ''' The paper sizes listed for the chosen printer; the options window empties it before it lists
    ''' them anew. Not stored.
    ''' </summary>
    Friend PaperSizes As New Collection

    ''' <summary>
    ''' The four page margins, in the unit whose code Unit holds (inches or centimetres, the codes
    ''' of the options window's unit list); half an inch unless set, as the options window puts them.
    ''' </summary>
    Friend Class MarginSettings
      Friend Top As Decimal = 0.5D
      Friend Bottom As Decimal = 0.5D
      Friend Left As Decimal = 0.5D
      Friend Right As Decimal = 0.5D
      Friend Unit As String
    End Class

    ''' <summary>
    ''' Whether an index is printed, and at the end of what.
    ''' </summary>
    Friend Class IndexSettings
      Friend OutputIndex As Boolean
      Friend Placement As AddInModule.IndexPlacement
    End Class
#End Region

  End Class
End Namespace
