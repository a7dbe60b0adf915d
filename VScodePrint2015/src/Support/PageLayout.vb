' Describes named text blocks by position, size and bold or italic style, and keeps them in a
' string-keyed collection. PageLayout only stores what its constructor or setters give it, with no
' checks on range or sign. PageLayoutCollection files each layout under a key the caller chooses,
' and that key need not match the layout's Name.
Namespace Support

    Friend Class PageLayout
        Private m_name As String

        Private m_top As Integer

        Private m_left As Integer

        Private m_width As Integer

        Private m_height As Integer

        Private m_bold As Boolean

        Private m_italic As Boolean

        Friend Sub New()
        End Sub

        ''' <summary>
        ''' Copies all seven values as given; a layout made with the empty constructor has Nothing
        ''' for Name, zeros for the four numbers and False for both flags.
        ''' </summary>
        Friend Sub New(name As String, top As Integer, left As Integer, width As Integer, height As Integer, bold As Boolean, italic As Boolean)
            m_name = name

            m_top = top

            m_left = left

            m_width = width

            m_height = height

            m_bold = bold

            m_italic = italic
        End Sub

        Friend Property Name() As String
            Get
                Return m_name
            End Get
            Set(value As String)
                m_name = value
            End Set
        End Property

        Friend Property Top() As Integer
            Get
                Return m_top
            End Get
            Set(value As Integer)
                m_top = value
            End Set
        End Property

        Friend Property Left() As Integer
            Get
                Return m_left
            End Get
            Set(value As Integer)
                m_left = value
            End Set
        End Property

        Friend Property Width() As Integer
            Get
                Return m_width
            End Get
            Set(value As Integer)
                m_width = value
            End Set
        End Property

        Friend Property Height() As Integer
            Get
                Return m_height
            End Get
            Set(value As Integer)
                m_height = value
            End Set
        End Property

        Friend Property Bold() As Boolean
            Get
                Return m_bold
            End Get
            Set(value As Boolean)
                m_bold = value
            End Set
        End Property

        Friend Property Italic() As Boolean
            Get
                Return m_italic
            End Get
            Set(value As Boolean)
                m_italic = value
            End Set
        End Property

    End Class

    ''' <summary>
    ''' Keys are compared case-sensitively by the inner Hashtable, so "A" and "a" are separate
    ''' entries.
    ''' </summary>
    Friend Class PageLayoutCollection
        Inherits System.Collections.DictionaryBase

        Public Sub New()

        End Sub

        ''' <summary>
        ''' Reads and writes go through DictionaryBase's Hashtable. A key that is not present reads
        ''' back as Nothing instead of throwing, assigning stores or replaces the entry for that
        ''' key, and a Nothing key throws ArgumentNullException.
        ''' </summary>
        Default Friend Property Item(ByVal key As String) As PageLayout
            Get
                Return DirectCast(Dictionary(key), PageLayout)
            End Get
            Set(value As PageLayout)
                Dictionary(key) = value
            End Set
        End Property

    End Class

End Namespace
