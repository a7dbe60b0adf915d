' Pairs a display text with a key: ToString yields the text and Key yields the value, so anything
' that shows the object as a string shows the text.
Namespace Support
    Friend Class NamedValue

        Private ms_Key As String
        Private ms_Text As String

        Public Sub New(ByVal displayText As String, ByVal keyValue As String)
            ms_Text = displayText
            ms_Key = keyValue
        End Sub

        Friend ReadOnly Property Key As String
            Get
                Return ms_Key
            End Get
        End Property

        Public Overrides Function ToString() As String
            Return ms_Text
        End Function

    End Class
End Namespace
