' Holds the state of one print job: a PrintJobData record that the properties pass through to, and
' five hashtables of per-job data. Dispose empties the hashtables and drops the record, so once it
' has run, every property that reads m_JobData throws NullReferenceException. A second Dispose
' does nothing.
Namespace Support

    Partial Friend Class PrintJob
        Implements IDisposable

        Private Const TAG_FILE_EXT As String = "Keywords"

        Private m_Datasets As Hashtable = New Hashtable()

        Private m_SheetNames As Hashtable = New Hashtable()

        Private m_ColumnHeaders As Hashtable = New Hashtable()

        Private m_Fields As Hashtable = New Hashtable()

        Private m_FieldTypes As Hashtable = New Hashtable()

        ''' <summary>
        ''' Every property below reads or writes through m_JobData, so it must be assigned before any
        ''' of them is used, or a NullReferenceException follows.
        ''' </summary>
        Private m_JobData As PrintJobData

        Private disposedValue As Boolean

        Friend Sub New()
            MyBase.New()
        End Sub

        Friend ReadOnly Property HasHeader() As Boolean
            Get
                Return m_JobData.HasHeader
            End Get
        End Property

        Friend ReadOnly Property HasFooter() As Boolean
            Get
                Return m_JobData.HasFooter
            End Get
        End Property

        Friend ReadOnly Property ShowLineNumbers() As Boolean
            Get
                Return m_JobData.ShowLineNumbers
            End Get
        End Property

        Friend ReadOnly Property PrintBackground() As Boolean
            Get
                Return m_JobData.PrintBackground
            End Get
        End Property

        Friend Property KeywordList() As String()
            Get
                Return m_JobData.KeywordList
            End Get
            Set(value As String())
                m_JobData.KeywordList = value
            End Set
        End Property

        ''' <summary>
        ''' PageNumber is a Long here but an Integer in PrintJobData. The setter's CInt throws
        ''' OverflowException for values beyond the Int32 range, such as 3000000000, while the
        ''' getter widens without loss.
        ''' </summary>
        Friend Property PageNumber() As Long
            Get
                Return m_JobData.PageNumber
            End Get
            Set(value As Long)
                m_JobData.PageNumber = CInt(value)
            End Set
        End Property

        Friend ReadOnly Property TotalPages() As Long
            Get
                Return m_JobData.TotalPages
            End Get
        End Property

        Friend ReadOnly Property IsColor() As Boolean
            Get
                Return m_JobData.IsColor
            End Get
        End Property

        Friend Sub Dispose() Implements IDisposable.Dispose
            Dispose(True)
            ' Tells the garbage collector not to run a finalizer for this object, since the
            ' cleanup has already run.
            GC.SuppressFinalize(Me)
        End Sub


        Protected Overridable Sub Dispose(ByVal disposing As Boolean)
            If Not disposedValue Then
                ' The tables are cleared only on an explicit Dispose; when disposing is False they
                ' are left as they are and only the reference to the record is dropped.
                If disposing Then
                    m_Datasets.Clear()
                    m_SheetNames.Clear()
                    m_ColumnHeaders.Clear()
                    m_Fields.Clear()
                    m_FieldTypes.Clear()
                End If
                m_JobData = Nothing
                disposedValue = True
            End If
        End Sub

    End Class

    ''' <summary>
    ''' Plain field record with only the language's defaults: zero page counts, False flags, and
    ''' Nothing for Title and KeywordList until they are set.
    ''' </summary>
    Friend Class PrintJobData
        Friend Title As String
        Friend PageNumber As Integer
        Friend TotalPages As Integer
        Friend PrintBackground As Boolean
        Friend HasHeader As Boolean
        Friend HasFooter As Boolean
        Friend ShowLineNumbers As Boolean
        Friend IsColor As Boolean
        Friend KeywordList As String()

        Public Sub New()
        End Sub
    End Class

End Namespace
