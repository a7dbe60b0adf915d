Namespace Support
Friend Class ResourceLoader

#Region " resource data "
    Friend Shared ReadOnly ResourceBytes As Byte()

    ''' <summary>
    ''' Runs once before ResourceLoader is first used, and a Shared ReadOnly field can only be
    ''' assigned here.
    ''' </summary>
    Shared Sub New()
        If ResourceBytes Is Nothing Then
            Dim s As String = "VlNjb2RlUHJpbnQyMDE1JA=="
            Dim bt As Byte() = Convert.FromBase64String(s)
            s = System.Text.UTF8Encoding.UTF8.GetString(bt, 0, bt.Length) ' this is the resource name

            ' get the files manifest stream to decode
            Dim fstr As IO.Stream = _
            System.Reflection.Assembly.GetExecutingAssembly.GetManifestResourceStream(s)

            ' The stream is Nothing when no embedded resource has this name.
            ResourceBytes = ByteBuffers.Decode(97, fstr)
        End If

    End Sub
#End Region

    ''' <summary>
    ''' No string table is in the assembly, so every id yields the marker "#" followed by the id:
    ''' distinct ids stay distinct.
    ''' </summary>
    Friend Shared Function GetString(ByVal id As Integer) As String
        Return "#" & id
    End Function

    Friend Shared Function kr(ByVal id As Integer) As String
        Return GetString(id)
    End Function

    Friend Shared Function Load_String_From_Text_File(ByVal id As Integer) As String
        Return GetString(id)
    End Function

End Class
End Namespace
