''' <summary>
''' Font slots of the code renderer's font map. The map casts its slot numbers to this type and names
''' no member; Default (1) is the fallback slot of the map's rows.
''' </summary>
Public Enum enFonts
  [Default] = 1
End Enum
