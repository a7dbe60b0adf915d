Namespace Support

    Friend Class XmlAttributeStore


        Private ms_FileName As String = ResourceLoader.Load_String_From_Text_File(34593)
        ''' <summary>
        ''' Both documents are created empty at construction.
        ''' </summary>
        Private objXmlDocument As System.Xml.XmlDocument = New System.Xml.XmlDocument()
        Private objXmlDoc As System.Xml.XmlDocument = New System.Xml.XmlDocument()

        ''' <summary>
        ''' Carries the old and new value of one attribute on the named entry.
        ''' </summary>
        Friend Delegate Sub AttributeChangedHandler(ByVal Name As String, ByVal AttributeName As String, ByVal OldVAlue As String, ByVal NewValue As String)
        Friend Event AttributeChanged As AttributeChangedHandler

    End Class
End Namespace
