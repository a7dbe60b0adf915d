' Keeps string settings in an XML file as entry elements under one root, each element with a name
' attribute and a value attribute, and maps object fields to and from those entries by reflection.
' One in-memory XmlDocument stands for the file named by ms_FileName: EnsureLoaded fills it on
' first use, SetEntry edits it and Save writes it back. LoadFromFile and Serialize walk an object
' with ReadMembers and WriteMembers and name nested fields with dotted paths, while ReadValue and
' UpdateVariable work on single entries. Changing FileName discards the in-memory document, so
' unsaved edits are lost.
Namespace Support

    Friend Class XmlAttributeStore


        ''' <summary>
        ''' The default file name comes from the resources; LoadFromFile, Serialize and MergeFile
        ''' replace it.
        ''' </summary>
        Private ms_FileName As String = ResourceLoader.Load_String_From_Text_File(34593)
        Private objXmlDocument As System.Xml.XmlDocument = New System.Xml.XmlDocument()
        Private objXmlDoc As System.Xml.XmlDocument = New System.Xml.XmlDocument()

        Friend Delegate Sub AttributeChangedHandler(ByVal Name As String, ByVal AttributeName As String, ByVal OldValue As String, ByVal NewValue As String)
        Friend Event AttributeChanged As AttributeChangedHandler

        Private Const RootName As String = "settings"
        Private Const EntryName As String = "entry"
        Private Const NameAttribute As String = "name"
        Private Const ValueAttribute As String = "value"

        Friend Property FileName As String
            Get
                Return ms_FileName
            End Get
            Set(value As String)
                ms_FileName = value
                ' A fresh, empty document makes the next EnsureLoaded read the new file instead of
                ' keeping the old contents.
                objXmlDocument = New System.Xml.XmlDocument()
            End Set
        End Property

        ''' <summary>
        ''' Reads fileName, which becomes the store's file, and sets the members of root from its
        ''' entries (see ReadMembers). False when the file does not exist.
        ''' </summary>
        Friend Function LoadFromFile(ByVal fileName As String, ByVal root As Object) As Boolean
            If Not System.IO.File.Exists(fileName) Then Return False
            objXmlDocument = New System.Xml.XmlDocument()
            ' Malformed XML makes Load throw and the exception reaches the caller; the file name
            ' then stays the old one, but the document has already been replaced by an empty one.
            objXmlDocument.Load(fileName)
            ms_FileName = fileName
            If root IsNot Nothing Then ReadMembers("", root)
            Return True
        End Function

        Friend Function Deserialize(ByVal fileName As String, ByVal target As Object) As Boolean
            Return LoadFromFile(fileName, target)
        End Function

        ''' <summary>
        ''' Writes the members of source into fileName, keeping the other entries the file holds.
        ''' </summary>
        Friend Function Serialize(ByVal fileName As String, ByVal source As Object) As Boolean
            ' Loading first keeps the entries the file already holds. When the file does not
            ' exist, the FileName setter leaves an empty document and SetEntry creates the
            ' settings root. Returns True whenever it does not throw.
            If Not LoadFromFile(fileName, Nothing) Then Me.FileName = fileName
            WriteMembers("", source)
            Save()
            Return True
        End Function

        ''' <summary>
        ''' Copies the entries of fileName into the file iniName, keeping the other entries iniName
        ''' holds; False when fileName does not exist.
        ''' </summary>
        Friend Function MergeFile(ByVal fileName As String, ByVal iniName As String) As Boolean
            Dim source As New XmlAttributeStore
            If Not source.LoadFromFile(fileName, Nothing) Then Return False
            Me.FileName = iniName
            ' Loads iniName if it exists, so its entries that fileName does not name survive,
            ' while entries with the same name are overwritten. No AttributeChanged event is
            ' raised.
            EnsureLoaded()
            ' Only direct children named entry are read here, whereas FindEntry matches any child
            ' element by its name attribute.
            For Each entry As System.Xml.XmlElement In source.objXmlDocument.DocumentElement.SelectNodes(EntryName)
                SetEntry(entry.GetAttribute(NameAttribute), entry.GetAttribute(ValueAttribute))
            Next
            Save()
            Return True
        End Function

        ''' <summary>
        ''' The value of the entry keyName in the store's file; "" when there is none.
        ''' </summary>
        Friend Function ReadValue(ByVal keyName As String) As String
            EnsureLoaded()
            Dim entry As System.Xml.XmlElement = FindEntry(keyName)
            If entry Is Nothing Then Return ""
            Return entry.GetAttribute(ValueAttribute)
        End Function

        ''' <summary>
        ''' Sets the entry keyName, raises AttributeChanged and saves the store's file.
        ''' </summary>
        Friend Sub UpdateVariable(ByVal keyName As String, ByVal value As String)
            EnsureLoaded()
            Dim oldValue As String = SetEntry(keyName, value)
            ' Raised before Save, so handlers see the new value in memory before it is on disk.
            ' oldValue is empty when the entry is new.
            RaiseEvent AttributeChanged(keyName, ValueAttribute, oldValue, value)
            Save()
        End Sub

        Private Sub EnsureLoaded()
            ' Loads only while the document has no root, so after the first load, changes made to
            ' the file from outside are not seen.
            If objXmlDocument.DocumentElement Is Nothing AndAlso System.IO.File.Exists(ms_FileName) Then objXmlDocument.Load(ms_FileName)
        End Sub

        Private Sub Save()
            ' GetFullPath resolves a relative name against the current directory. The folder is
            ' created first, so Save does not fail on a missing directory.
            Dim folder As String = System.IO.Path.GetDirectoryName(System.IO.Path.GetFullPath(ms_FileName))
            System.IO.Directory.CreateDirectory(folder)
            objXmlDocument.Save(ms_FileName)
        End Sub

        Private Function FindEntry(ByVal keyName As String) As System.Xml.XmlElement
            If objXmlDocument.DocumentElement Is Nothing Then Return Nothing
            ' Scans the root's children in document order; when names are duplicated, the first
            ' match wins.
            For Each node As System.Xml.XmlNode In objXmlDocument.DocumentElement.ChildNodes
                Dim entry As System.Xml.XmlElement = TryCast(node, System.Xml.XmlElement)
                If entry IsNot Nothing AndAlso entry.GetAttribute(NameAttribute) = keyName Then Return entry
            Next
            Return Nothing
        End Function

        ''' <summary>
        ''' Sets the value of the entry keyName, adding it when missing; returns the old value.
        ''' </summary>
        Private Function SetEntry(ByVal keyName As String, ByVal value As String) As String
            ' An empty document gets a settings root first, so the first SetEntry on a new file
            ' builds the whole structure.
            If objXmlDocument.DocumentElement Is Nothing Then objXmlDocument.AppendChild(objXmlDocument.CreateElement(RootName))
            Dim entry As System.Xml.XmlElement = FindEntry(keyName)
            If entry Is Nothing Then
                entry = objXmlDocument.CreateElement(EntryName)
                entry.SetAttribute(NameAttribute, keyName)
                objXmlDocument.DocumentElement.AppendChild(entry)
            End If
            Dim oldValue As String = entry.GetAttribute(ValueAttribute)
            entry.SetAttribute(ValueAttribute, value)
            Return oldValue
        End Function

        ''' <summary>
        ''' A dictionary names its values; any other object is walked through its fields. Fields of
        ''' simple types become the entries "prefix.field", fields holding an own class (IsOwnClass)
        ''' are walked in turn.
        ''' </summary>
        Private Sub WriteMembers(ByVal prefix As String, ByVal source As Object)
            ' Dictionary keys become name parts: a key "Top" holding an object whose field Left is
            ' 5 yields the entry "Top.Left" with value "5" when the prefix is empty.
            If TypeOf source Is IDictionary Then
                For Each item As DictionaryEntry In DirectCast(source, IDictionary)
                    WriteMembers(JoinName(prefix, CStr(item.Key)), item.Value)
                Next
                Return
            End If
            ' With these flags GetFields returns public and private instance fields, but it leaves
            ' out private fields declared in base classes.
            For Each field As System.Reflection.FieldInfo In source.GetType().GetFields(System.Reflection.BindingFlags.Instance Or System.Reflection.BindingFlags.Public Or System.Reflection.BindingFlags.NonPublic)
                Dim value As Object = field.GetValue(source)
                If IsSimple(field.FieldType) Then
                    SetEntry(JoinName(prefix, field.Name), ToText(value))
                ElseIf value IsNot Nothing AndAlso IsOwnClass(field.FieldType) Then
                    WriteMembers(JoinName(prefix, field.Name), value)
                End If
            Next
        End Sub

        ''' <summary>
        ''' The reverse of WriteMembers: fields without an entry keep their values.
        ''' </summary>
        Private Sub ReadMembers(ByVal prefix As String, ByVal target As Object)
            If TypeOf target Is IDictionary Then
                For Each item As DictionaryEntry In DirectCast(target, IDictionary)
                    ReadMembers(JoinName(prefix, CStr(item.Key)), item.Value)
                Next
                Return
            End If
            For Each field As System.Reflection.FieldInfo In target.GetType().GetFields(System.Reflection.BindingFlags.Instance Or System.Reflection.BindingFlags.Public Or System.Reflection.BindingFlags.NonPublic)
                Dim value As Object = field.GetValue(target)
                If IsSimple(field.FieldType) Then
                    Dim entry As System.Xml.XmlElement = FindEntry(JoinName(prefix, field.Name))
                    ' An entry whose text cannot be converted makes FromText throw, which stops
                    ' the walk and reaches the caller of LoadFromFile.
                    If entry IsNot Nothing Then field.SetValue(target, FromText(entry.GetAttribute(ValueAttribute), field.FieldType))
                ElseIf value IsNot Nothing AndAlso IsOwnClass(field.FieldType) Then
                    ReadMembers(JoinName(prefix, field.Name), value)
                End If
            Next
        End Sub

        Private Shared Function JoinName(ByVal prefix As String, ByVal name As String) As String
            If prefix = "" Then Return name
            Return prefix & "." & name
        End Function

        Private Shared Function IsSimple(ByVal type As Type) As Boolean
            Return type.IsPrimitive OrElse type.IsEnum OrElse type Is GetType(String) OrElse type Is GetType(Decimal) OrElse type Is GetType(System.Drawing.Color)
        End Function

        ''' <summary>
        ''' A class of this assembly, or of BelveNex.PrintPreview (the font settings).
        ''' </summary>
        Private Shared Function IsOwnClass(ByVal type As Type) As Boolean
            ' IsClass excludes structures, so a structure field is never walked, even when it is
            ' declared in this assembly.
            Return type.IsClass AndAlso (type.Assembly Is GetType(XmlAttributeStore).Assembly OrElse type.Assembly Is GetType(BelveNex.PrintPreview.clsFonts).Assembly)
        End Function

        Private Shared Function ToText(ByVal value As Object) As String
            ' Nothing is written as empty text, so a string field holding Nothing reads back as an
            ' empty string, not Nothing.
            If value Is Nothing Then Return ""
            ' Colors are stored as their ARGB integer, so opaque red becomes "-65536"; FromText
            ' reverses this with Color.FromArgb.
            If TypeOf value Is System.Drawing.Color Then Return DirectCast(value, System.Drawing.Color).ToArgb().ToString(Globalization.CultureInfo.InvariantCulture)
            ' Enums are written by member name, which Enum.Parse reads back case-sensitively.
            If TypeOf value Is [Enum] Then Return value.ToString()
            ' The invariant culture writes 1.5 as "1.5" whatever the machine's regional settings
            ' are.
            Return Convert.ToString(value, Globalization.CultureInfo.InvariantCulture)
        End Function

        Private Shared Function FromText(ByVal text As String, ByVal type As Type) As Object
            If type Is GetType(System.Drawing.Color) Then Return System.Drawing.Color.FromArgb(Integer.Parse(text, Globalization.CultureInfo.InvariantCulture))
            If type.IsEnum Then Return [Enum].Parse(type, text)
            Return Convert.ChangeType(text, type, Globalization.CultureInfo.InvariantCulture)
        End Function

    End Class
End Namespace
