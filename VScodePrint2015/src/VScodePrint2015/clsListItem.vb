' Pairs a text with an ID. The constructor sets both once, taking the text first and the ID
' second, and they are read-only afterwards.
Namespace VScodePrint2015
Public Class clsListItem
    Private _ID As String
    Private _Text As String
    Public Sub New(ByVal Text As String, ByVal ID As String)
        _Text = Text
        _ID = ID
    End Sub
    Public ReadOnly Property ID() As String
        Get
            Return _ID
        End Get

    End Property

    Public ReadOnly Property Text() As String
        Get
            Return _Text
        End Get

    End Property

End Class
End Namespace
