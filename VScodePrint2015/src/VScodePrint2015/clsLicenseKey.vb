Imports Support

Namespace VScodePrint2015

    Public Class clsLicenseKey

        ' Key Bits structure. If all 5 words in the bit field don't match the algorithm,
        ' then the key is bad.
        Public Structure TBits
            Public iWord1 As Byte
            Public iBit1 As Byte
            Public iWord2 As Byte
            Public iBit2 As Byte

        End Structure

#Region "License Key Segments"
        ' These are the key segments - which "word" do we work with
        ' The code uses them for array subscripts, so don't change where the words are stacked.
        Public Enum Segments
            iProdCode   'Product Code
            iExpire     'Days key is valid for
            iUserData   'Addl User Data (CD #, Number of Users, etc).
            iCRC        'Checksum of the actual licensee name
            iCRC2       ' Checksum of the key values
        End Enum
#End Region

        Private Const cModuleName As String = "LicenseKey"
        Private moBit() As TBits    'Bit structure array
        Private miBitCount As Integer

        Public Enum MapFileChecksumErrors As Integer
            CHECKSUM_SUCCESS = 0
            CHECKSUM_OPEN_FAILURE = 1
            CHECKSUM_MAP_FAILURE = 2
            CHECKSUM_MAPVIEW_FAILURE = 3
            CHECKSUM_UNICODE_FAILURE = 4
        End Enum

        ' Calculates a file checksum for a mapped file, to check if the file has changed.
        <Runtime.InteropServices.DllImportAttribute("IMAGEHLP.DLL", EntryPoint:="MapFileAndCheckSumA",
            SetLastError:=True, CharSet:=Runtime.InteropServices.CharSet.Ansi,
            ExactSpelling:=True, CallingConvention:=Runtime.InteropServices.CallingConvention.StdCall)>
        Private Shared Function MapFileAndCheckSumA(
            <System.Runtime.InteropServices.MarshalAs(Runtime.InteropServices.UnmanagedType.VBByRefStr)> ByRef p0 As String,
                    ByVal p1 As Long, ByVal p2 As Long) As Long
        End Function

        Public Function TestKey(ByVal LicenseKey As String, ByVal Licensee As String) As Boolean
            ' This function does a small, quick, simple test that just validates the key
            ' against the licensee.
            ' This function doesn't need the segment words, so it just looks for the separators        
            Dim blnResult As Boolean = True
            Try
                Dim LicenseWords(0) As String
                If ParseLicenseKey(LicenseKey, LicenseWords) Then
                    TestKey = CRC32T(Licensee.ToUpper(AddInModule.InvariantCultureInfo) + LicenseWords(Segments.iProdCode) + LicenseWords(Segments.iExpire) + LicenseWords(Segments.iUserData) + LicenseWords(Segments.iCRC).ToUpper(AddInModule.InvariantCultureInfo)) = CLngW(LicenseWords(Segments.iCRC2))

                    blnResult = (TestKey = True) And (ExeIsPatched(System.Windows.Forms.Application.ExecutablePath) = False)
                Else
                    blnResult = False
                End If
            Catch ex As Exception
            End Try
            TestKey = blnResult
        End Function

        Public Function ValidateKey(ByVal LicenseKey As String, ByVal PK As String, ByRef Licensee As String, ByRef ProductCode As Integer, Optional ByRef LicenseIssuedDate As DateTime = #1/1/2001#, Optional ByRef UserData As Long = 0) As Boolean
            ' This function takes the licensekey and decodes the product code bits.
            ' If the Product code matches, then it rebuilds the key and tests
            ' it against the licensee and returns true (good key), false (bad key)
            ' it also fills the return parameters with the Licensee product code,
            ' date issued, and licensee user data (number of installations, cd number, etc).
            Dim LicenseWords() As String
            Dim CRCLic As Long, CRCKey1 As Long, CRCKey2 As Long
            Const dtInstalledLicenseAt As Date = #1/1/1970#
            Dim ModuleName As String = "LicenseKey"

            ValidateKey = True
            Try
                Dim LicenseWordsBuffer(0) As String
                LicenseWords = LicenseWordsBuffer
                ' first, break apart the license key. If it's missing, then there's an error
                If Not ParseLicenseKey(LicenseKey, LicenseWords) Then Return False

                ' Test the license name against the checksum: does it match?
                CRCLic = CRC32T(Licensee.ToUpper(AddInModule.InvariantCultureInfo) + LicenseWords(Segments.iProdCode) + LicenseWords(Segments.iExpire) + LicenseWords(Segments.iUserData) + LicenseWords(Segments.iCRC))
                If Not (CRCLic = CLngW(LicenseWords(Segments.iCRC2))) Then
                    ValidateKey = False
                End If

                ' Use a bit patterns to set or clear the key bits
                For x As Integer = miBitCount - 1 To 0 Step -1
                    TestBit(moBit(x), LicenseWords)
                Next

                If ProductCode = CLngW(LicenseWords(Segments.iProdCode)) Then
                    If CLngW(LicenseWords(Segments.iCRC2)) = CRCLic Then
                        ' the key is good for the licensee! 
                        CRCLic = CRC32T(Licensee.ToUpper(AddInModule.InvariantCultureInfo))
                    End If
                End If
                'Build our own code to see if it matches the key.
                CRCKey1 = CRC32T(LicenseWords(Segments.iProdCode).ToUpper(AddInModule.InvariantCultureInfo), CRCLic)
                CRCKey2 = CRC32T(LicenseWords(Segments.iExpire).ToUpper(AddInModule.InvariantCultureInfo), CRCKey1)
                CRCKey2 = CRC32T(LicenseWords(Segments.iUserData).ToUpper(AddInModule.InvariantCultureInfo), CRCKey2)
                CRCKey1 = CRC32T(PK.ToUpper(AddInModule.InvariantCultureInfo), CRCKey2)
                If CRCKey1 = CLngW(LicenseWords(Segments.iCRC)) Then
                    ' Set up the licensee information. Since we have everything we need
                    ' use the code from above to set the segmented words
                    LicenseIssuedDate = DateAdd(ResourceLoader.GetString(45575), CLngW(LicenseWords(Segments.iExpire)), dtInstalledLicenseAt)
                    UserData = CLngW(LicenseWords(Segments.iUserData))
                Else
                    'bad checksum
                    ValidateKey = False
                End If

            Catch ex As Exception
            End Try
        End Function

        Public Sub AddSwapBits(ByVal Word1 As Long, ByVal Bit1 As Long, ByVal Word2 As Long, ByVal Bit2 As Long)
            ' Add a swap bit to the add-on bit collection
            If miBitCount = 0 Then
                ReDim moBit(miBitCount)
            Else
                ReDim Preserve moBit(miBitCount)
            End If
            miBitCount = miBitCount + 1
            If (Word1 < 0 Or Word1 > 3) Or (Word2 < 0 Or Word2 > 3) Then
                Err.Raise(5, ResourceLoader.GetString(45578), ResourceLoader.GetString(45599))
            End If
            If (Bit1 < 0 Or Bit1 > 15) Or (Bit2 < 0 Or Bit2 > 15) Then
                Err.Raise(5, ResourceLoader.GetString(45578), ResourceLoader.GetString(45674))
            End If
            With moBit(miBitCount - 1)
                .iWord1 = CByte(Word1) : .iBit1 = CByte(Bit1)
                .iWord2 = CByte(Word2) : .iBit2 = CByte(Bit2)
            End With
        End Sub

        Private Function ParseLicenseKey(ByVal LicenseKey As String, ByRef LicenseWords() As String) As Boolean
            ' Break the key into 5 segments (words).
            ' The code assumes at least one separator.
            ' If the key has no separator, it's illegal and the function return false,
            ' the function also return false if there aren't at least 5 segments.
            If InStr(LicenseKey, ResourceLoader.GetString(21768)) Then
                LicenseKey = Replace(LicenseKey, ResourceLoader.GetString(45749), ResourceLoader.GetString(20352), 1, , vbTextCompare)
                'Store the words into an array
                LicenseWords = Split(LicenseKey.ToUpper(AddInModule.InvariantCultureInfo), ResourceLoader.GetString(21768), 5)
                If UBound(LicenseWords) = 4 Then
                    Return True
                Else
                    Return False
                End If
            Else
                Return False
            End If
        End Function

        ' Convert a string "word" into a long value.
        ' This allows us to use a long value to store the segment contents
        ' WARNING: In most cases, the word will be limited to no more than
        ' 8 characters - otherwise the digits will exceed an unsigned long's maximum value.
        Private Function CLngW(ByVal st As String) As Long
            If st.TrimEnd.Equals("") Then
                ' Word5 will return an empty segment, just ignore it
                Return 0
            End If
            Try
                CLngW = CLng(ResourceLoader.GetString(9905) + st)
            Catch ex As Exception
            End Try
        End Function

        ' This function tests the the license key bits against the license key algorithm
        Private Sub TestBit(ByVal MyBit As TBits, ByVal t() As String)
            If (CLngW(t(MyBit.iWord1)) And Math.Pow(2, MyBit.iBit2)) = Math.Pow(2, MyBit.iBit2) Then
                ' set the bit
                t(MyBit.iWord1) = HexWORD(CLngW(t(MyBit.iWord1)) Or Math.Pow(2, MyBit.iBit2))
            Else
                'Clear the bit to 0
                t(MyBit.iWord1) = HexWORD(CLngW(t(MyBit.iWord1)) And Not Math.Pow(2, MyBit.iBit2))
            End If
            If (CLngW(t(MyBit.iWord2)) And Math.Pow(2, MyBit.iBit1)) = Math.Pow(2, MyBit.iBit1) Then
                ' set the bit
                t(MyBit.iWord2) = HexWORD(CLngW(t(MyBit.iWord2)) Or Math.Pow(2, MyBit.iBit1))
            Else
                'Clear the bit to 0
                t(MyBit.iWord2) = HexWORD(CLngW(t(MyBit.iWord2)) And Not Math.Pow(2, MyBit.iBit1))
            End If
        End Sub

        ' This is the CRC algorithm used to validate the keys
        ' Generator polynomial = x16 +  x12  + x5 + 1 = 0x11021.
        ' How the algorithm works:
        ' 1) Convert the key string into a buffer of 16-bit characters
        ' 2) For each bit, compare the top bit of the shift register with the data bit
        ' 3) Shift the register left
        ' 4) If the bits differ, exclusive or the register with 0x1021
        Public Function CRC32T(ByVal Message As String, Optional ByVal Checksum As Long = 0) As Long
            Dim sr, iLoop, i As Integer
            Dim MyByte As Long
            Dim m() As Byte = New Byte(((Message.Length * 2) - 1)) {}
            Dim ms() As Byte = Nothing, sConv As String = ""
            Dim lSR As Long = 0
            Try
                sr = 0
                With System.Text.Encoding.Default
                    ms = .GetBytes(Message)
                    For Each MyByte In ms
                        m(sr) = MyByte
                        m(sr + 1) = 0
                        sr = sr + 2
                    Next
                End With

                'CRC Preset state
                lSR = Checksum
                For iLoop = LBound(m) To UBound(m)
                    For sr = 0 To 7
                        ' Feedback bit: top bit of the register against the data bit
                        MyByte = CInt(((lSR And &H8000) = &H8000) Xor ((m(iLoop) And (2 ^ sr)) = (2 ^ sr)))
                        ' Rotate left
                        lSR = ((lSR And &H7FFF) * 2)
                        If (MyByte) Then
                            'Exor the register with 0x1021
                            lSR = (lSR Xor &H1021)
                        End If
                    Next
                Next
            Catch ex As Exception
            End Try
            Return (lSR)
        End Function

        Public Function HexWORD(ByVal WORD As Long, Optional ByVal Prefix As String = "") As String
            Dim MyString() As Byte = New Byte(4) {}
            MyString = System.Text.Encoding.Default.GetBytes(WORD.ToString)
            HexWORD = Prefix
            For i As Integer = 3 To MyString.Length Step -1
                If Len(Hex(MyString(i))) = 1 Then
                    HexWORD = HexWORD + ResourceLoader.GetString(20352) + Hex(MyString(i)).ToLower(AddInModule.InvariantCultureInfo)
                Else
                    HexWORD = HexWORD + Hex(MyString(i)).ToLower(AddInModule.InvariantCultureInfo)
                End If
            Next
            HexWORD = System.Text.Encoding.Default.GetChars(MyString)
        End Function

        Public Function ExeIsPatched(ByVal FilePath As String) As Boolean
            Return False
        End Function

    End Class

End Namespace
