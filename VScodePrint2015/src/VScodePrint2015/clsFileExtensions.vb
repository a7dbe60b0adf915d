' Maps file extensions to language kinds. ScanUserRegistry builds the map from two registry keys
' under HKEY_USERS: one whose subkeys give a list from value to name, and one whose subkeys are
' extensions pointing into that list. It then adds a few fixed extensions the registry did not
' supply, and if anything in that read throws, it rebuilds the map from a fixed list instead.
' ScanUserRegistry adds each entry through MapExtension, which turns the language name into a
' LanguageKind and stores it under the upper-cased extension. ContainsKey, Item and GetKind
' upper-case their argument the same way, so lookups ignore the case of the extension.
Imports Microsoft.Win32
Imports Support

Namespace VScodePrint2015

    Public Class clsFileExtensions
        Inherits DictionaryBase
        Private TAG_FILE_EXT As String = ResourceLoader.kr(19700)

        ''' <summary>
        ''' Fills the map from two registry keys under HKEY_USERS, both opened read-only. The first
        ''' key's subkeys build a list from each subkey's default value to that subkey's name. For
        ''' each subkey of the second key, its default value is looked up in that list, and on a hit
        ''' the subkey's name is mapped to the name found. Any exception switches to the fixed list
        ''' in the Catch, which first drops the entries mapped before the failure.
        ''' </summary>
        Friend Sub ScanUserRegistry()
            Dim languageNames() As String
            Dim extensionNames() As String
            ' SortedList.Add throws ArgumentException when two language subkeys share a default
            ' value, and that sends the whole scan to the fixed list.
            Dim languageById As New SortedList
            Dim vsVersion As Integer = AddInModule.GetVsVersion()
            Try
                ' OpenSubKey returns Nothing when the key is absent, so a missing tree fails on
                ' the next line with NullReferenceException and the Catch takes over. The version
                ' number fills the path template's placeholder.
                Dim parentKey As RegistryKey = Registry.Users.OpenSubKey(String.Format(ResourceLoader.kr(18201), vsVersion), False)
                languageNames = parentKey.GetSubKeyNames
                Dim i As Integer
                Dim subKey As RegistryKey
                For i = 0 To parentKey.SubKeyCount - 1
                    subKey = Registry.Users.OpenSubKey(String.Format(ResourceLoader.kr(18201), vsVersion) & ResourceLoader.kr(1061) & languageNames(i), False)
                    ' GetValue with an empty name reads the subkey's default value and returns the
                    ' supplied empty string when there is none, so subkeys without a default value
                    ' are skipped.
                    If CStr(subKey.GetValue("", "")) <> "" Then
                        languageById.Add(CStr(subKey.GetValue("", "")), languageNames(i))
                    End If
                    subKey.Close()
                Next
                parentKey.Close()

                ' The second tree reuses parentKey after the first was closed; its subkey names
                ' become the keys passed to MapExtension.
                parentKey = Registry.Users.OpenSubKey(String.Format(ResourceLoader.kr(18361), vsVersion), False)
                extensionNames = parentKey.GetSubKeyNames
                For i = 0 To parentKey.SubKeyCount - 1
                    subKey = Registry.Users.OpenSubKey(String.Format(ResourceLoader.kr(18361), vsVersion) & ResourceLoader.kr(1061) & extensionNames(i), False)

                    Dim DllID As String = CStr(subKey.GetValue("", ""))
                    ' A subkey is mapped only when its default value is non-empty and is found in
                    ' languageById. A subkey whose value matches no language subkey's value is
                    ' left out, and a later GetKind for it returns Unknown unless one of the
                    ' additions below supplies it.
                    If DllID <> "" Then
                        If languageById.ContainsKey(DllID) Then
                            MapExtension(extensionNames(i), CStr(languageById(DllID)))
                        End If
                    End If
                    subKey.Close()
                Next
                parentKey.Close()
                ' These five extensions are added only when the registry scan has not already
                ' mapped them, because MapExtension throws on a key that is already present.
                ' ContainsKey upper-cases its argument just as MapExtension stores it, so the
                ' check sees registry entries of any case.
                If Not ContainsKey(ResourceLoader.kr(18517)) Then MapExtension(ResourceLoader.kr(18517), ResourceLoader.kr(18526))
                If Not ContainsKey(ResourceLoader.kr(18535)) Then MapExtension(ResourceLoader.kr(18535), ResourceLoader.kr(15686))
                If Not ContainsKey(ResourceLoader.kr(18548)) Then MapExtension(ResourceLoader.kr(18548), ResourceLoader.kr(15900))
                If Not ContainsKey(ResourceLoader.kr(18568)) Then MapExtension(ResourceLoader.kr(18568), ResourceLoader.kr(15619))
                If Not ContainsKey(ResourceLoader.kr(18579)) Then MapExtension(ResourceLoader.kr(18579), ResourceLoader.kr(15686))
            Catch ex As Exception
                ' Fixed list used when the registry read fails. Each MapExtension call throws on a
                ' key already in the map, so the map is emptied first and no key may appear twice
                ' here.
                Clear()
                MapExtension(ResourceLoader.kr(18596), ResourceLoader.kr(15686))
                MapExtension(ResourceLoader.kr(18609), ResourceLoader.kr(15619))
                MapExtension(ResourceLoader.kr(18618), ResourceLoader.kr(15619))
                MapExtension(ResourceLoader.kr(18627), ResourceLoader.kr(15619))
                MapExtension(ResourceLoader.kr(18638), ResourceLoader.kr(15619))
                MapExtension(ResourceLoader.kr(18647), ResourceLoader.kr(15619))
                MapExtension(ResourceLoader.kr(18658), ResourceLoader.kr(15619))
                MapExtension(ResourceLoader.kr(18667), ResourceLoader.kr(15786))
                MapExtension(ResourceLoader.kr(18676), ResourceLoader.kr(15686))
                MapExtension(ResourceLoader.kr(18693), ResourceLoader.kr(16018))
                MapExtension(ResourceLoader.kr(18698), ResourceLoader.kr(16018))
                MapExtension(ResourceLoader.kr(18705), ResourceLoader.kr(15786))
                MapExtension(ResourceLoader.kr(18714), ResourceLoader.kr(18729))
                MapExtension(ResourceLoader.kr(18754), ResourceLoader.kr(15686))
                MapExtension(ResourceLoader.kr(18769), ResourceLoader.kr(16018))
                MapExtension(ResourceLoader.kr(18778), ResourceLoader.kr(15900))
                MapExtension(ResourceLoader.kr(18785), ResourceLoader.kr(15619))
                MapExtension(ResourceLoader.kr(18800), ResourceLoader.kr(18809))
                MapExtension(ResourceLoader.kr(18816), ResourceLoader.kr(15786))
                MapExtension(ResourceLoader.kr(18825), ResourceLoader.kr(16018))
                MapExtension(ResourceLoader.kr(18834), ResourceLoader.kr(15786))
                MapExtension(ResourceLoader.kr(18843), ResourceLoader.kr(15786))
                MapExtension(ResourceLoader.kr(18852), ResourceLoader.kr(15686))
                MapExtension(ResourceLoader.kr(18861), ResourceLoader.kr(15786))
                MapExtension(ResourceLoader.kr(18870), ResourceLoader.kr(18877))
                MapExtension(ResourceLoader.kr(18882), ResourceLoader.kr(18877))
                MapExtension(ResourceLoader.kr(18891), ResourceLoader.kr(18877))
                MapExtension(ResourceLoader.kr(18910), ResourceLoader.kr(18877))
                MapExtension(ResourceLoader.kr(18919), ResourceLoader.kr(16018))
                MapExtension(ResourceLoader.kr(18926), ResourceLoader.kr(16018))
                MapExtension(ResourceLoader.kr(18931), ResourceLoader.kr(16018))
                MapExtension(ResourceLoader.kr(18938), ResourceLoader.kr(16018))
                MapExtension(ResourceLoader.kr(18949), ResourceLoader.kr(16018))
                MapExtension(ResourceLoader.kr(18962), ResourceLoader.kr(16018))
                MapExtension(ResourceLoader.kr(18971), ResourceLoader.kr(15619))
                MapExtension(ResourceLoader.kr(18980), ResourceLoader.kr(15619))
                MapExtension(ResourceLoader.kr(18989), ResourceLoader.kr(15619))
                MapExtension(ResourceLoader.kr(18998), ResourceLoader.kr(15619))
                MapExtension(ResourceLoader.kr(19009), ResourceLoader.kr(16018))
                MapExtension(ResourceLoader.kr(19018), ResourceLoader.kr(16018))
                MapExtension(ResourceLoader.kr(19027), ResourceLoader.kr(16018))
                MapExtension(ResourceLoader.kr(19036), ResourceLoader.kr(19043))
                MapExtension(ResourceLoader.kr(19064), ResourceLoader.kr(15686))
                MapExtension(ResourceLoader.kr(19079), ResourceLoader.kr(19090))
                MapExtension(ResourceLoader.kr(19099), ResourceLoader.kr(15619))
                MapExtension(ResourceLoader.kr(19114), ResourceLoader.kr(18877))
                MapExtension(ResourceLoader.kr(19121), ResourceLoader.kr(18877))
                ' This key, like the ones passed with resources 18548 and 18517 further down, also
                ' appears among the Try's additions with the same language resource, so both paths
                ' map it alike.
                MapExtension(ResourceLoader.kr(18535), ResourceLoader.kr(15686))
                MapExtension(ResourceLoader.kr(19130), ResourceLoader.kr(16018))
                MapExtension(ResourceLoader.kr(19139), ResourceLoader.kr(16018))
                MapExtension(ResourceLoader.kr(19148), ResourceLoader.kr(15786))
                MapExtension(ResourceLoader.kr(19157), ResourceLoader.kr(16018))
                MapExtension(ResourceLoader.kr(19164), ResourceLoader.kr(16018))
                MapExtension(ResourceLoader.kr(19173), ResourceLoader.kr(19190))
                MapExtension(ResourceLoader.kr(19205), ResourceLoader.kr(15686))
                MapExtension(ResourceLoader.kr(19216), ResourceLoader.kr(15686))
                MapExtension(ResourceLoader.kr(19229), ResourceLoader.kr(15619))
                MapExtension(ResourceLoader.kr(19240), ResourceLoader.kr(15619))
                MapExtension(ResourceLoader.kr(19253), ResourceLoader.kr(15686))
                MapExtension(ResourceLoader.kr(19270), ResourceLoader.kr(15619))
                MapExtension(ResourceLoader.kr(19281), ResourceLoader.kr(19290))
                MapExtension(ResourceLoader.kr(19323), ResourceLoader.kr(15619))
                MapExtension(ResourceLoader.kr(19332), ResourceLoader.kr(15619))
                MapExtension(ResourceLoader.kr(18548), ResourceLoader.kr(15900))
                MapExtension(ResourceLoader.kr(19341), ResourceLoader.kr(16018))
                MapExtension(ResourceLoader.kr(19350), ResourceLoader.kr(16018))
                MapExtension(ResourceLoader.kr(19359), ResourceLoader.kr(15786))
                MapExtension(ResourceLoader.kr(19366), ResourceLoader.kr(15619))
                MapExtension(ResourceLoader.kr(19381), ResourceLoader.kr(15619))
                MapExtension(ResourceLoader.kr(19390), ResourceLoader.kr(15686))
                MapExtension(ResourceLoader.kr(19413), ResourceLoader.kr(15686))
                MapExtension(ResourceLoader.kr(19436), ResourceLoader.kr(15686))
                MapExtension(ResourceLoader.kr(19447), ResourceLoader.kr(15619))
                MapExtension(ResourceLoader.kr(19456), ResourceLoader.kr(15734))
                MapExtension(ResourceLoader.kr(19467), ResourceLoader.kr(15734))
                MapExtension(ResourceLoader.kr(19480), ResourceLoader.kr(15686))
                MapExtension(ResourceLoader.kr(19489), ResourceLoader.kr(15686))
                MapExtension(ResourceLoader.kr(19498), ResourceLoader.kr(15619))
                MapExtension(ResourceLoader.kr(19509), ResourceLoader.kr(15686))
                MapExtension(ResourceLoader.kr(19518), ResourceLoader.kr(15686))
                MapExtension(ResourceLoader.kr(19527), ResourceLoader.kr(15686))
                MapExtension(ResourceLoader.kr(18517), ResourceLoader.kr(18526))
            End Try

        End Sub 'ScanUserRegistry

        ''' <summary>
        ''' Stores the key exactly as given, unlike MapExtension, while ContainsKey, Item and
        ''' GetKind look up the upper-cased form. An entry added here with lower-case letters in its
        ''' key is therefore not found by them. Add throws ArgumentException on a key already
        ''' present.
        ''' </summary>
        Friend Sub AddEntry(ByVal Key As String, ByVal value As AddInModule.LanguageKind)

            Dictionary.Add(Key, New MapEntry(Key, value))

        End Sub 'AddEntry

        ''' <summary>
        ''' Turns a language name into a LanguageKind and records it. value is upper-cased with the
        ''' invariant culture before the Case tests, so a name differing only in case takes the same
        ''' branch, and text matching none of the Case resources becomes Unknown.
        ''' </summary>
        Friend Sub MapExtension(ByVal Key As String, ByVal value As String)
            Dim Language As AddInModule.LanguageKind
            Dim ucVal As String = value.ToUpper(AddInModule.InvariantCultureInfo)
            Select Case ucVal
                Case ResourceLoader.kr(19538)
                    Language = AddInModule.LanguageKind.Basic
                    Exit Select
                ' Two separate resources lead to VBScript. One of them, 16018, is the language
                ' resource of many fallback entries, so those entries get VBScript whenever
                ' upper-casing leaves that resource's text unchanged.
                Case ResourceLoader.kr(19549)
                    Language = AddInModule.LanguageKind.VBScript
                    Exit Select
                Case ResourceLoader.kr(16018)
                    Language = AddInModule.LanguageKind.VBScript
                    Exit Select
                Case ResourceLoader.kr(19556)
                    Language = AddInModule.LanguageKind.CSharp
                    Exit Select
                Case ResourceLoader.kr(18809)
                    Language = AddInModule.LanguageKind.JScript
                    Exit Select
                Case ResourceLoader.kr(19569)
                    Language = AddInModule.LanguageKind.Sql
                    Exit Select
                Case ResourceLoader.kr(15619), ResourceLoader.kr(19582)
                    Language = AddInModule.LanguageKind.Cpp
                    Exit Select
                Case ResourceLoader.kr(19593)
                    Language = AddInModule.LanguageKind.Xml
                    Exit Select
                Case ResourceLoader.kr(19614)
                    Language = AddInModule.LanguageKind.FSharp
                    Exit Select
                Case ResourceLoader.kr(15734)
                    Language = AddInModule.LanguageKind.Haskell
                    Exit Select
                Case ResourceLoader.kr(15686)
                    Language = AddInModule.LanguageKind.TypeScript
                    Exit Select
                Case ResourceLoader.kr(18526)
                    Language = AddInModule.LanguageKind.VisualBasic
                    Exit Select
                Case Else
                    Language = AddInModule.LanguageKind.Unknown
                    Exit Select
            End Select
            ' The log line is written before the Add, so a duplicate key still leaves a log entry
            ' naming it before the exception escapes; a Nothing Key fails here with
            ' NullReferenceException.
            AddInModule.Logger.WriteLog(String.Format(ResourceLoader.kr(19621), Key.ToUpper(AddInModule.InvariantCultureInfo), value))
            ' The dictionary key is upper-cased but the MapEntry keeps Key as passed.
            ' MapExtension("Foo", ...) stores an entry under "FOO" whose Key property is "Foo",
            ' and a second call with "foo" throws ArgumentException because both upper-case to
            ' "FOO".
            Dictionary.Add(Key.ToUpper(AddInModule.InvariantCultureInfo), New MapEntry(Key, Language))

        End Sub

        ''' <summary>
        ''' Upper-cases the argument with the invariant culture, so "foo", "Foo" and "FOO" all test
        ''' the same stored key; a Nothing argument throws NullReferenceException.
        ''' </summary>
        Friend Function ContainsKey(ByVal Key As String) As Boolean

            Return Dictionary.Contains(Key.ToUpper(AddInModule.InvariantCultureInfo))

        End Function

        ''' <summary>
        ''' Empties the map through the Dictionary view, so DictionaryBase's clear hooks run;
        ''' afterwards GetKind returns Unknown for every extension.
        ''' </summary>
        Friend Sub Clear()
            Dictionary.Clear()
        End Sub

        ''' <summary>
        ''' Returns the stored keys, which for entries made by MapExtension are the upper-cased
        ''' extensions, not the case kept in MapEntry.Key.
        ''' </summary>
        Public Function Keys() As ICollection
            Return Dictionary.Keys
        End Function

        ''' <summary>
        ''' Looks the extension up without regard to case and returns its LanguageKind, or Unknown
        ''' when the map has no entry. An extension that is mapped but whose language name matched
        ''' no Case also yields Unknown, so the two outcomes cannot be told apart here.
        ''' </summary>
        Friend Function GetKind(ByVal fileExt As String) As AddInModule.LanguageKind

            If Me.ContainsKey(fileExt) Then

                Return Me(fileExt).Kind
            Else
                Return AddInModule.LanguageKind.Unknown
            End If

        End Function

        ''' <summary>
        ''' Returns Nothing for an extension not in the map instead of throwing, which is why
        ''' GetKind checks ContainsKey before reading Kind. The key is upper-cased twice, once in
        ''' ContainsKey and once for the fetch.
        ''' </summary>
        Default Friend ReadOnly Property Item(ByVal key As String) As MapEntry
            Get
                If Me.ContainsKey(key) Then
                    Return DirectCast(Dictionary(key.ToUpper(AddInModule.InvariantCultureInfo)), MapEntry)
                Else
                    Return Nothing
                End If
            End Get
        End Property

    End Class 'clsFileExtensions
End Namespace
