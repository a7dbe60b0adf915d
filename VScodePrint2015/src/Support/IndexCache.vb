' Keeps a title loaded through ResourceLoader and an empty dictionary of IndexEntry values keyed
' by string.
Imports C1.C1Preview

Namespace Support

    Friend Class IndexCache
        Private mTitle As String = ResourceLoader.kr(20420)
        Private mIndexEntries As New Dictionary(Of [String], IndexEntry)

    End Class

End Namespace
