' Wraps a character array with a read position and an end limit, so the unread rest can be taken
' as a string. The array comes from a constructor or the Text setter, SeekPosition and
' CurrentPosition set and report the position, IsAtEnd and ToString compare it with the end limit,
' and Dispose drops the array.
Namespace Support
    Partial Friend Class CharBuffer
        Implements IDisposable

        Private charArray() As Char
        Private intOffset As Integer
        ''' <summary>
        ''' The end limit is always the array length, set together with the array in each
        ''' constructor and in the Text setter.
        ''' </summary>
        Private intMaxOffset As Integer


        Friend Enum ReadStage

            Stage0 = 0
            Stage1 = 1
            Stage2 = 2
            Stage3 = 3
            Stage4 = 4
            Stage5 = 5
            Stage6 = 6
            Stage7 = 7
            Stage8 = 8

        End Enum

        Private State As ReadStage
        Private bDisposedValue As Boolean


        Friend Sub New(ByVal chars As Char())
            charArray = chars
            intOffset = 0
            intMaxOffset = charArray.Length
        End Sub


        Friend Sub New(ByVal content As String)

            charArray = content.ToCharArray()
            intOffset = 0
            intMaxOffset = charArray.Length

        End Sub



        ''' <summary>
        ''' Starts reading at offset with no check against the length, so an offset at or past the
        ''' end makes IsAtEnd True at once.
        ''' </summary>
        Friend Sub New(ByVal chars As Char(), ByVal offset As Integer)
            charArray = chars
            intOffset = offset
            intMaxOffset = charArray.Length

        End Sub

        Friend WriteOnly Property SeekPosition As Integer

            Set(ByVal value As Integer)

                intOffset = value

            End Set
        End Property

        Public Overrides Function ToString() As String
            If intOffset < intMaxOffset Then
                ' Returns the unread rest: for the characters of "abcdef" with position 2 the
                ' result is "cdef", of length 6 - 2 = 4.
                Return New String(charArray, intOffset, intMaxOffset - intOffset)
            Else
                Return String.Empty
            End If
        End Function


        Friend WriteOnly Property Text As String

            Set(ByVal value As String)

                charArray = value.ToCharArray()
                intOffset = 0
                intMaxOffset = charArray.Length

            End Set
        End Property

        Friend ReadOnly Property Buffer As Char()
            Get
                Return charArray

            End Get
        End Property

#Region "Methods"

        Friend ReadOnly Property CurrentPosition As Integer
            Get

                Return intOffset

            End Get
        End Property



        Friend ReadOnly Property IsAtEnd As Boolean
            Get
                Return intOffset >= intMaxOffset

            End Get
        End Property

        Friend WriteOnly Property Stage As ReadStage
            Set(value As ReadStage)
                Me.State = value
            End Set
        End Property


        Friend Sub Dispose() Implements IDisposable.Dispose
            Dispose(True)
            GC.SuppressFinalize(Me)
        End Sub
#End Region


        ''' <summary>
        ''' Runs once, because later calls find bDisposedValue set; afterwards Buffer returns
        ''' Nothing.
        ''' </summary>
        Protected Overridable Sub Dispose(ByVal disposing As Boolean)
            If Not bDisposedValue Then
                charArray = Nothing
                bDisposedValue = True
            End If
        End Sub

    End Class


End Namespace
