' Declares a lookup derived from DictionaryBase that holds an OleDb connection, an open flag, a
' tag read through ResourceLoader and a settable database name, with a nested FieldRecord
' structure that describes one field by name, alias, table, column and format.
Imports System.Data.OleDb

Namespace Support

    Friend Class OleDbLookup
        Inherits DictionaryBase

        Private m_Tag As String = ResourceLoader.kr(23765)

        Private m_Connection As OleDbConnection

        Private m_IsOpen As Boolean

        Private m_DatabaseName As String

        Friend Property DatabaseName() As String
            Get
                Return m_DatabaseName
            End Get
            Set(value As String)
                m_DatabaseName = value
            End Set
        End Property

        Friend Structure FieldRecord
            Friend Name As String
            Friend [Alias] As String
            Friend Table As String
            Friend Column As String
            Friend Format As String
        End Structure

    End Class

End Namespace
