Namespace Support
Partial Friend Class ConnectionAnalyser : Implements System.IDisposable

    Private Const SOURCE_CLASS_NAME As String = "clsAnalyseConnections"

    '** Constructors --Init--

    Friend Enum ConnectionState
        ''' <summary>
        ''' The values are explicit, so an unassigned ConnectionState reads as Idle.
        ''' </summary>
        Idle = 0
        Active = 1
        Closed = 2
    End Enum

    Friend Sub New()
        ' The lists are created first so that they exist before InitialiseCheck is called.
        m_listOpenConnections = New System.Collections.ArrayList
        m_listClosedConnections = New System.Collections.ArrayList
        m_listVariableNames = New System.Collections.ArrayList

        Call InitialiseCheck()
    End Sub

    '** Constructors --Fin--
    Private m_bVarNameAccepted As Boolean = False
    Private m_bOpenConnect As Boolean = False
    Private m_bExamineFinished As Boolean = False
    Private m_iorderClose As Integer = 0
    Private m_iorderOpen As Integer = 0
    Private m_bCloseConnect As Boolean = False

    ''' <summary>
    ''' ArrayList accepts duplicates and Nothing, so entries are not unique.
    ''' </summary>
    Private m_listOpenConnections As System.Collections.ArrayList ' Has the open connection
    Private m_listClosedConnections As System.Collections.ArrayList ' Has the close connection
    Private m_listVariableNames As System.Collections.ArrayList ' Has the name of the variable used

#Region " IDisposable Support "

    ''' <summary>
    ''' Passes True so that managed members are released as well.
    ''' </summary>
    Friend Overloads Sub Dispose() Implements System.IDisposable.Dispose
        Dispose(True)
        'Call dispose so garbage collector knows never to clean up what has already been cleaned up
        System.GC.SuppressFinalize(Me)
    End Sub

#End Region


    ''' <summary>
    ''' Puts the check back to its start: no connection open or closed, no variable name taken.
    ''' </summary>
    Private Sub InitialiseCheck()
        m_bVarNameAccepted = False
        m_bOpenConnect = False
        m_bCloseConnect = False
        m_bExamineFinished = False
        m_iorderOpen = 0
        m_iorderClose = 0
        m_listOpenConnections.Clear()
        m_listClosedConnections.Clear()
        m_listVariableNames.Clear()
    End Sub

    Protected Overridable Overloads Sub Dispose(ByVal disposing As Boolean)
        If disposing Then
            m_listOpenConnections.Clear()
            m_listClosedConnections.Clear()
            m_listVariableNames.Clear()
        End If
    End Sub

End Class
End Namespace
