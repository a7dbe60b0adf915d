Imports VScodePrint2015

Namespace Support

    Friend Class SmartFormatter
        Private Const TAG_FILE_EXT As String = "clsSmartFormat"

        ''' <summary>
        ''' Both lists and the builder start empty, and m_ln and m_nextLevel start at zero.
        ''' </summary>
        Private m_sl As List(Of String) = New List(Of String)()

        Private m_SQLCode As Text.StringBuilder = New Text.StringBuilder()

        Private m_ln As Integer = 0

        Private m_ProgressWindow As SolutionProgressWindow

        Private m_nextLevel As Integer = 0

        Private m_tokens As List(Of String) = New List(Of String)()
    End Class 'SmartFormatter

End Namespace
