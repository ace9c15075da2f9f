Imports NinjaTools

Public Class Crypt

    ''' <summary>
    ''' Bridges managed byte arrays to the native cipher behind DgDllImporter. The buffer methods
    ''' copy data into unmanaged memory and back, and the string methods add UTF-8 and Base64 on
    ''' top.
    ''' </summary>
    Public Class DgTools_
        ''' <summary>
        ''' Works only when BufIn is non-empty and BufOut has exactly the same length; otherwise it
        ''' returns False and leaves BufOut untouched. The cipher output is therefore the same size
        ''' as the input.
        ''' </summary>
        Public Shared Function DgEncryptBuffer(BufIn As Byte(), BufOut As Byte(), Salt As String) As Boolean
            Dim LenIN As Integer
            Dim ISI As System.IntPtr
            Dim LenOUT As Integer
            Dim ISO As System.IntPtr
            LenIN = BufIn.Length
            LenOUT = BufOut.Length

            Dim rv As Boolean
            rv = False
            If LenIN > 0 And LenIN = LenOUT Then
                ISI = System.Runtime.InteropServices.Marshal.AllocHGlobal(LenIN)
                ISO = System.Runtime.InteropServices.Marshal.AllocHGlobal(LenIN)
                Dim SaltUni As System.IntPtr
                ' The salt reaches native code as a null-terminated ANSI string, so characters
                ' outside the system code page arrive as substitutes.
                SaltUni = System.Runtime.InteropServices.Marshal.StringToHGlobalAnsi(Salt)
                System.Runtime.InteropServices.Marshal.Copy(BufIn, 0, ISI, BufIn.Length)
                rv = DgDllImporter.DgDllEncryptBuffer(ISI, ISO, LenIN, SaltUni)
                ' The output block is copied back whatever the native call returned, so callers
                ' should check the result before using BufOut.
                System.Runtime.InteropServices.Marshal.Copy(ISO, BufOut, 0, LenIN)
                System.Runtime.InteropServices.Marshal.FreeHGlobal(ISI)
                System.Runtime.InteropServices.Marshal.FreeHGlobal(ISO)
                System.Runtime.InteropServices.Marshal.FreeHGlobal(SaltUni)
            End If

            Return rv
        End Function

        ''' <summary>
        ''' Mirrors DgEncryptBuffer with the same length rule and marshalling, and needs the same
        ''' Salt string to reverse it.
        ''' </summary>
        Public Shared Function DgDecryptBuffer(BufIn As Byte(), BufOut As Byte(), Salt As String) As Boolean
            Dim LenIN As Integer
            Dim ISI As System.IntPtr
            Dim LenOUT As Integer
            Dim ISO As System.IntPtr
            LenIN = BufIn.Length
            LenOUT = BufOut.Length

            Dim rv As Boolean
            rv = False
            If LenIN > 0 And LenIN = LenOUT Then
                ISI = System.Runtime.InteropServices.Marshal.AllocHGlobal(LenIN)
                ISO = System.Runtime.InteropServices.Marshal.AllocHGlobal(LenIN)

                Dim SaltUni As System.IntPtr
                SaltUni = System.Runtime.InteropServices.Marshal.StringToHGlobalAnsi(Salt)
                System.Runtime.InteropServices.Marshal.Copy(BufIn, 0, ISI, BufIn.Length)
                rv = DgDllImporter.DgDllDecryptBuffer(ISI, ISO, LenIN, SaltUni)
                System.Runtime.InteropServices.Marshal.Copy(ISO, BufOut, 0, LenIN)

                System.Runtime.InteropServices.Marshal.FreeHGlobal(ISI)
                System.Runtime.InteropServices.Marshal.FreeHGlobal(ISO)
                System.Runtime.InteropServices.Marshal.FreeHGlobal(SaltUni)
            End If

            Return rv
        End Function

        ''' <summary>
        ''' Empty or Nothing input returns "", since the &gt; "" comparison treats Nothing as empty,
        ''' and so does a failed native call. Example: "abc" gives 3 UTF-8 bytes, 3 cipher bytes and
        ''' 4 Base64 characters.
        ''' </summary>
        Public Shared Function EncryptString(inString As String, salt As String) As String
            Dim rv As String = ""

            If inString > "" Then
                Dim cr1 As Byte() = InOut.StringToByteArray(inString, System.Text.Encoding.UTF8)
                ' The upper bound is Length - 1, so cr2 has exactly cr1.Length elements, which
                ' meets DgEncryptBuffer's equal-length rule.
                Dim cr2(cr1.Length - 1) As Byte
                If DgEncryptBuffer(cr1, cr2, salt) Then
                    rv = Convert.ToBase64String(cr2)
                End If
            End If

            Return rv
        End Function
        ''' <summary>
        ''' Reverses EncryptString with the same salt. Malformed Base64, any other exception and a
        ''' False decrypt result all yield "".
        ''' </summary>
        Public Shared Function DecryptString(inString As String, salt As String) As String
            Dim rv As String = ""

            If inString > "" Then
                Try
                    Dim cr1 As Byte() = Convert.FromBase64String(inString)
                    Dim cr2(cr1.Length - 1) As Byte
                    If DgDecryptBuffer(cr1, cr2, salt) Then
                        rv = InOut.ByteArrayToString(cr2, System.Text.Encoding.UTF8)
                    End If
                Catch ex As Exception
                    'dummy
                End Try
            End If

            Return rv
        End Function
    End Class

    ''' <summary>
    ''' DES in the provider's default CBC mode with PKCS7 padding, using the fixed shared key and
    ''' IV. The same text therefore always produces the same Base64 output.
    ''' </summary>
    Public Class DES

        ' placeholder key bytes
        Private Shared KEY_64() As Byte = {&H1A, &H2B, &H3C, &H4D, &H5E, &H6F, &H70, &H81}
        Private Shared IV_64() As Byte = {&H0, &H1, &H2, &H3, &H4, &H5, &H6, &H7}


        ''' <summary>
        ''' The text goes through a StreamWriter (UTF-8, no byte-order mark), and padding fills the
        ''' 8-byte block. Example: "abcde" gives 5 bytes, 8 cipher bytes and 12 Base64 characters.
        ''' </summary>
        Public Shared Function DES_Encrypt(ByVal value As String) As String
            Dim rv As String = ""

            If value <> "" Then
                Dim desProvider As New Security.Cryptography.DESCryptoServiceProvider  ' DES Provider instance

                Dim cs As Security.Cryptography.CryptoStream
                Dim ms As New IO.MemoryStream() ' Memory stream instance
                cs = New Security.Cryptography.CryptoStream(ms, desProvider.CreateEncryptor(KEY_64, IV_64), Security.Cryptography.CryptoStreamMode.Write)
                Dim sw As New IO.StreamWriter(cs)
                sw.Write(value)
                sw.Flush()
                cs.FlushFinalBlock()
                ms.Flush()

                ' GetBuffer returns the whole internal array, which can be longer than the data
                ' written, so only ms.Length bytes are encoded.
                rv = Convert.ToBase64String(ms.GetBuffer(), 0, CInt(ms.Length))
            End If

            Return rv
        End Function

        ''' <summary>
        ''' There is no Try here, so malformed Base64 or a padding mismatch throws to the caller.
        ''' </summary>
        Public Shared Function DES_Decrypt(ByVal value As String) As String
            Dim rv As String = ""

            If value <> "" Then
                Dim desProvider As New Security.Cryptography.DESCryptoServiceProvider() ' DES Provider instance

                Dim buffer() As Byte = Convert.FromBase64String(value)

                Dim cs As Security.Cryptography.CryptoStream
                Dim ms As New IO.MemoryStream(buffer) ' Memory stream instance
                cs = New Security.Cryptography.CryptoStream(ms, desProvider.CreateDecryptor(KEY_64, IV_64), Security.Cryptography.CryptoStreamMode.Read)
                Dim sr As New IO.StreamReader(cs)
                rv = sr.ReadToEnd

            End If

            Return rv
        End Function

    End Class
    Public Class TripleDES

        ''' <summary>
        ''' The key is the 16-byte MD5 hash of the UTF-8 salt, which is a two-key TripleDES key. ECB
        ''' uses no IV, so equal inputs give equal outputs. PKCS7 pads to a multiple of 8: 10 bytes
        ''' become 16, and 16 become 24.
        ''' </summary>
        Public Shared Function EncryptBuffer(inBuff As Byte(), salt As String) As Byte()
            Dim rv As Byte()

            Dim md5Provider As New System.Security.Cryptography.MD5CryptoServiceProvider()
            Dim key As Byte() = md5Provider.ComputeHash(System.Text.Encoding.UTF8.GetBytes(salt))
            md5Provider.Clear()

            Dim tdes As New System.Security.Cryptography.TripleDESCryptoServiceProvider()
            tdes.Key = key
            tdes.Mode = System.Security.Cryptography.CipherMode.ECB
            tdes.Padding = System.Security.Cryptography.PaddingMode.PKCS7

            Dim transform As System.Security.Cryptography.ICryptoTransform = tdes.CreateEncryptor()

            rv = transform.TransformFinalBlock(inBuff, 0, inBuff.Length)
            tdes.Clear()
            Return rv
        End Function

        ''' <summary>
        ''' Needs the same salt as EncryptBuffer. A wrong key normally fails the padding check and
        ''' throws CryptographicException.
        ''' </summary>
        Public Shared Function DecryptBuffer(inBuff As Byte(), salt As String) As Byte()
            Dim rv As Byte()

            Dim md5Provider As New System.Security.Cryptography.MD5CryptoServiceProvider()
            Dim key As Byte() = md5Provider.ComputeHash(System.Text.Encoding.UTF8.GetBytes(salt))

            md5Provider.Clear()

            Dim tdes As New System.Security.Cryptography.TripleDESCryptoServiceProvider()
            tdes.Key = key
            tdes.Mode = System.Security.Cryptography.CipherMode.ECB
            tdes.Padding = System.Security.Cryptography.PaddingMode.PKCS7

            Dim transform As System.Security.Cryptography.ICryptoTransform = tdes.CreateDecryptor()

            rv = transform.TransformFinalBlock(inBuff, 0, inBuff.Length)
            tdes.Clear()
            Return rv
        End Function
    End Class

    Public Class MD5

        Public Enum MD5Format
            NotSet = 0
            Lower = 1
            Upper = 2
        End Enum

        ''' <summary>
        ''' ASCII encoding turns each non-ASCII character into '?', so strings that differ only
        ''' there hash alike. Since "x2" already gives lowercase, only Upper changes the 32-digit
        ''' result.
        ''' </summary>
        Public Shared Function MD5Hash(inString As String, Optional format As MD5Format = MD5Format.NotSet) As String

            ' step 1, calculate MD5 hash from input
            Dim inputBytes As Byte() = System.Text.Encoding.ASCII.GetBytes(inString)
            Dim md5Provider As New System.Security.Cryptography.MD5CryptoServiceProvider()
            Dim hash As Byte() = md5Provider.ComputeHash(inputBytes)

            ' step 2, convert byte array to hex string
            Dim sb As New System.Text.StringBuilder()
            Dim i As Byte
            For Each i In hash
                sb.Append(i.ToString("x2"))
            Next

            Dim outString As String = sb.ToString
            If format = MD5Format.Lower Then
                outString = outString.ToLower
            ElseIf format = MD5Format.Upper Then
                outString = outString.ToUpper
            End If
            Return outString
        End Function

        ''' <summary>
        ''' Gives the same result as MD5Hash for every input and format.
        ''' </summary>
        Public Shared Function MD5HashBack(inString As String, Optional format As MD5Format = MD5Format.NotSet) As String

            ' step 1, calculate MD5 hash from input
            Dim inputBytes As Byte() = System.Text.Encoding.ASCII.GetBytes(inString)
            Dim md5Provider As New System.Security.Cryptography.MD5CryptoServiceProvider()
            Dim hash As Byte() = md5Provider.ComputeHash(inputBytes)

            ' step 2, convert byte array to hex string
            Dim sb As New System.Text.StringBuilder()
            Dim i As Byte
            For Each i In hash
                sb.Append(i.ToString("x2"))
            Next

            Dim outString As String = sb.ToString
            If format = MD5Format.Lower Then
                outString = outString.ToLower
            ElseIf format = MD5Format.Upper Then
                outString = outString.ToUpper
            End If
            Return outString
        End Function
    End Class

    Public Class XOREncrypt
        ' ACTIVATE THE XOR_ENCRTYPT FUNCTION ONLY FOR ENCYPT OR DECRYPT(ENCRYPT) YOUR STRKEY
        'XOR - offline encryption by saying static inline string-based encrypt key (keep this static make it offline)
        Public Shared Function XOR_encrypt(ByVal inString As String, ByVal key As String) As String
            Dim outString As New System.Text.StringBuilder
            Dim keyPointer As Integer
            Dim count As Integer
            keyPointer = 0
            For count = 0 To key.Length - 1
                keyPointer = (keyPointer + Asc(key.Substring(count, 1))) And &HFF
            Next
            For count = 1 To Len(inString)
                outString.Append(Chr(keyPointer Xor Asc(Mid(inString, count, 1))))
            Next
            Return outString.ToString
        End Function
    End Class

    ''' <summary>
    ''' Each call builds a new HelpersBrileVia.Blowfish, sets its key from cv_BytesFromString and
    ''' runs one pass.
    ''' </summary>
    Public Class BlowFish

        ''' <summary>
        ''' Returns the same array object that was passed to blf_DecryptBytes, not a copy. Any
        ''' exception gives Nothing.
        ''' </summary>
        Public Shared Function Decrypt(ByVal inBytes() As Byte, ByVal saltKey As String) As Byte()
            Dim rv() As Byte = Nothing

            Dim bf As New HelpersBrileVia.Blowfish()

            Try

                Dim key As Byte() = bf.cv_BytesFromString(saltKey)
                'Initialize cipher with key
                bf.blf_KeyInit(key)
                bf.blf_DecryptBytes(inBytes)
                rv = inBytes

            Catch Ex As Exception
                'dummy
            End Try

            Return rv
        End Function
        Public Shared Function Encrypt(ByVal inBytes() As Byte, ByVal saltKey As String) As Byte()
            Dim rv() As Byte = Nothing

            Dim bf As New HelpersBrileVia.Blowfish()

            Try

                Dim key As Byte() = bf.cv_BytesFromString(saltKey)
                'Initialize cipher with key
                bf.blf_KeyInit(key)
                bf.blf_EncryptBytes(inBytes)
                rv = inBytes

            Catch Ex As Exception
                'dummy
            End Try

            Return rv
        End Function
    End Class

    ''' <summary>
    ''' Each call creates a fresh NinjaComTools; the buffer methods use symmetric mode.
    ''' </summary>
    Public Class NinjaToolsXWCG
        Public Shared Function EncryptString(PlainStr As String, SaltKey As String) As String
            Dim comTools As New NinjaComTools

            Return comTools.EncryptString(PlainStr, SaltKey)
        End Function
        Public Shared Function DecryptString(EncryptedStr As String, SaltKey As String) As String
            Dim comTools As New NinjaComTools

            Return comTools.DecryptString(EncryptedStr, SaltKey)
        End Function

        ''' <summary>
        ''' buffOut matches inBuff's length, so an empty input returns an empty array. A Nothing
        ''' input throws here, which Data.SerializeObject catches.
        ''' </summary>
        Public Shared Function EncryptBuffer(inBuff As Byte(), salt As String) As Byte()
            Dim comTools As New NinjaComTools
            Dim buffOut(inBuff.Length - 1) As Byte

            comTools.EncryptBuffer(inBuff, buffOut, salt, BufferCryptType.CRYPT_SYMMETRIC)
            Return buffOut
        End Function
        Public Shared Function DecryptBuffer(inBuff As Byte(), salt As String) As Byte()
            Dim comTools As New NinjaComTools
            Dim buffOut(inBuff.Length - 1) As Byte

            comTools.DecryptBuffer(inBuff, buffOut, salt, BufferCryptType.CRYPT_SYMMETRIC)
            Return buffOut
        End Function
    End Class


End Class
