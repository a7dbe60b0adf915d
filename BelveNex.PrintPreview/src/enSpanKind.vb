''' <summary>
''' The kinds of printed code text, each with its own font and colour. The parsers give the first
''' four; LineNumber is the line numbers' own kind.
''' </summary>
Public Enum enSpanKind
  Code = 0
  Keyword = 1
  Comment = 2
  [String] = 3
  LineNumber = 4
End Enum
