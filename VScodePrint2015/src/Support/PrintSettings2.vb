' Plain bag of print options held in Friend fields, with no logic. Each field keeps its type
' default (zero, False or Nothing) until a caller assigns it.
Namespace Support
Friend Class PrintSettings2

    Friend _columns As Integer
    Friend _useColor As Boolean
    Friend _duplex As Boolean
    Friend _copies As Integer
    Friend _startPage As Integer
    Friend _collate As Boolean
    Friend _showPreview As Boolean
    Friend _landscape As Boolean
    Friend _outputPath As String
    Friend _width As Integer
    Friend _height As Integer
    Friend _dpi As Integer
    Friend _scaleX As Double
    Friend _scaleY As Double
    Friend _margin As Double
    Friend _zoom As Double
    Friend _fileNames() As String

End Class
End Namespace
