' Pairs a file extension with a language kind. clsFileExtensions stores one entry per extension
' under the upper-cased extension, while the entry keeps the extension as it was passed.
Namespace Support

    Friend Class MapEntry
        Private m_Extension As String

        Private m_Language As AddInModule.LanguageKind

        ''' <summary>
        ''' Leaves Key as Nothing and Kind at the enum's zero value until the properties are set.
        ''' </summary>
        Public Sub New()

        End Sub

        Public Sub New(extension As String, language As AddInModule.LanguageKind)

            m_Extension = extension

            m_Language = language

        End Sub

        Friend Property Key() As String
            Get

                Return m_Extension
            End Get
            Set(value As String)

                m_Extension = value

            End Set
        End Property

        Friend Property Kind() As AddInModule.LanguageKind
            Get

                Return m_Language
            End Get
            Set(value As AddInModule.LanguageKind)

                m_Language = value

            End Set
        End Property
    End Class

End Namespace
