' Copies a file either as it is or AES-encrypted, chosen by a CopyKind value, and declares a table
' of hex-digit string constants. CopyFile gets its paths, key and IV on each call and reads none
' of the module's private fields. Any kind other than Encrypted takes the plain copy path,
' including an unset 0.
Namespace Support
Friend Module SessionFiles

    Private fileName1 As String = Nothing
    Private fileName2 As String = Nothing
    Private fileName3 As String = Nothing
    Private fileName4 As String = Nothing


    Private stream1 As IO.FileStream = Nothing
    Private stream2 As IO.FileStream = Nothing


    ''' <summary>
    ''' Values start at 1, so a CopyKind left at its default of 0 matches neither member.
    ''' </summary>
    Public Enum CopyKind
        Primary = 1
        Secondary = 2
        Encrypted = 3
    End Enum

    ''' <summary>
    ''' Writes source to target: encrypted with key and iv (AES, CBC) for CopyKind.Encrypted, as it
    ''' is otherwise.
    ''' </summary>
    Friend Sub CopyFile(ByVal source As String, ByVal target As String, ByVal key As Byte(), ByVal iv As Byte(), ByVal kind As CopyKind)
        ' Primary, Secondary and a default 0 all land here; passing True to File.Copy overwrites
        ' an existing target instead of throwing.
        If kind <> CopyKind.Encrypted Then
            IO.File.Copy(source, target, True)
            Return
        End If
        ' The resources are created in the order written, so the target file already exists before
        ' CreateEncryptor runs; a key or IV of the wrong length throws at that point and leaves an
        ' empty target behind.
        Using cipher As System.Security.Cryptography.Aes = System.Security.Cryptography.Aes.Create(),
              input As IO.FileStream = IO.File.OpenRead(source),
              output As IO.FileStream = IO.File.Create(target),
              crypto As New System.Security.Cryptography.CryptoStream(output, cipher.CreateEncryptor(key, iv), System.Security.Cryptography.CryptoStreamMode.Write)
            ' At End Using the resources are disposed in reverse order, so the CryptoStream closes
            ' first and writes the final padded block into output. Only then do output and input
            ' close, which keeps the last block from being lost.
            input.CopyTo(crypto)
        End Using
    End Sub

End Module

''' <summary>
''' Ten hex-digit string constants; the module only declares them and holds no logic.
''' </summary>
Friend Module StringTable
    Public Const Value01 As String = "1C3C49272B30061D37042204030700735B5D5D5D52474535063D070B05160C1D2F131E4F2B2E061300010A5D4A6B5943465A"
    Public Const Value02 As String = "1C3C49272B30061D37042204030700735B5D5D5D52474535063D070B05160C1D2F131E4F2B2E061300010A4529061115040B0D110E5155555C435A55"
    Public Const Value03 As String = "1C3C49272B30061D3B3631001F041D546D63585D4D48523A170A123A211207190B041E7F04051B1B0730316E515242505D6E"
    Public Const Value04 As String = "1C3C49272B30061D3B3631001F041D546D63585D4D48523A170A123A211207190B041E7F04051B1B07303176323E02061F3E300D3255594A7B5E5758"
    Public Const Value05 As String = "1C3C04060A013500363D1552445A58467F7E493D1F0A140F16161D303C00025620011B2B280E1C5756666D67585B"
    Public Const Value06 As String = "1C3C04060A013500363D1552445A58467F7E493D1F0A140F16161D303C00025620011B2B280E1C4F350A2F311B0A160430676C515C5C5043"
    Public Const Value07 As String = "1C3C04060A013500363D1552445A58477F7E493D1F0A140F16161D303C00025620011B2B280E1C57566669675A5B"
    Public Const Value08 As String = "1C3C04060A013500363D1552445A58477F7E493D1F0A140F16161D303C00025620011B2B280E1C4F350A2F311B0A160430676C51585C5243"
    Public Const Value09 As String = "1C3C04060A013500363D1552445A58417F7E493D1F0A140F16161D303C00025620011B2B280E1C565E6E6F675D5B"
    Public Const Value10 As String = "1C3C04060A013500363D1552445A58417F7E493D1F0A140F16161D303C00025620011B2B280E1C4F350A2F311B0A1604306664595E5C5543"

End Module

End Namespace
