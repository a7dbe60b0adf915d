''' <summary>
''' What goes before each procedure: nothing, a page break or a line. The order is the App's
''' DividerKind order.
''' </summary>
Public Enum enDividerKind
  None = 0
  PageBreak = 1
  Line = 2
End Enum
