''' <summary>
''' Font slots of the code renderer's font map. Each row of the map names a primary, secondary,
''' tertiary and fallback font; the names below follow the row and slot each number is used in.
''' </summary>
Public Enum enFonts
  [Default] = 1
  PageNumberIndent = 3
  Standard = 13
  Chapter = 14
  Heading2 = 15
  Message = 16
  Continuation = 19
  TableTitle = 20
  FormNumeric = 25

  StandardSecondary = 31
  ChapterSecondary = 32
  TitleSecondary = 33
  PreliminaryNotesSecondary = 34
  Heading2Secondary = 35
  TableTitleSecondary = 36
  Heading3Secondary = 37
  LegendSecondary = 40
  MessageSecondary = 41
  StatusSecondary = 42
  PageNumberSecondary = 43

  StandardTertiary = 44
  ChapterTertiary = 45
  TitleTertiary = 46
  PreliminaryNotesTertiary = 47
  Heading2Tertiary = 48
  TableTitleTertiary = 49
  LegendTertiary = 50
  MessageTertiary = 54
  StatusTertiary = 55
  PageNumberTertiary = 56
End Enum
