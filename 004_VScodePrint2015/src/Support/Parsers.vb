Namespace Support

  ''' <summary>
  ''' The parsers of the renderers: so far only created, their parsing is still to come.
  ''' </summary>
  Friend Class BasicParser
  End Class

  Friend Class CppParser
  End Class

  Friend Class SharpParser
  End Class

  Friend Class JScriptParser
  End Class

  Friend Class ParserState
  End Class

  Friend Class ParseContext

    ''' <summary>
    ''' The kinds of text the font map has a row for.
    ''' </summary>
    Friend Enum ContextKind
      __Standard
      __Kapitel
      __Titel
      __Vorbemerkungen_Gang
      __Überschrift1
      __Überschrift2
      __Tabelle_Titel
      __Überschrift3
      __Überschrift4
      __Überschrift5
      __Überschrift6
      __Überschrift7
      __Überschrift8
      __Meldung
      __Legend20
      __FormularNumerical
      __Status
      __Fortsetzung
      __Formular
      __Seitenzahl
      __Seitenzahl_Einzug
    End Enum

    ''' <summary>
    ''' The values 0 to 8 are the codes of the options window's preview-language list.
    ''' CPlusCPlus and CPlusPlus are one language.
    ''' </summary>
    Friend Enum ContextStyle
      VbNet = 0
      PHP = 1
      PlainText = 2
      CPlusPlus = 3
      CPlusCPlus = 3
      Python = 5
      JavaScript = 6
      CSharp = 7
      TypeScript = 8
      [Default] = 9
      autoColor = 10
      VisualBasic = 11
      VBScript = 12
      FSharp = 13
      Aspx = 14
      Html = 15
    End Enum

  End Class

End Namespace
