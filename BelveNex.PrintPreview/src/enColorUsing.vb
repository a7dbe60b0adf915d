''' <summary>
''' Where the colours of printed code come from. Custom is another name for CustomColors.
''' </summary>
Public Enum enColorUsing
  WinWordSourceCodeEditor = 0
  NoColor = 1
  CustomColors = 2
  Custom = CustomColors
End Enum
