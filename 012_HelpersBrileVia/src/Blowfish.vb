Imports System.Numerics

''' <summary>
''' The published Blowfish block cipher (64-bit blocks, 32-448 bit keys, 16 rounds), used by
''' Crypt.BlowFish. The P-array and S-boxes start from the fractional hex digits of pi, which are
''' computed once (Machin's formula) instead of being written out as tables. The byte functions
''' work in place on whole 8-byte blocks (ECB); words are read big-endian.
''' </summary>
Public Class Blowfish
    Private Const Rounds As Integer = 16
    Private Shared _piWords As UInteger()
    Private ReadOnly P(Rounds + 1) As UInteger
    Private ReadOnly S(3, 255) As UInteger

    ''' <summary>The first 18 + 4 * 256 32-bit words of the fraction of pi.</summary>
    Private Shared Function PiWords() As UInteger()
        If _piWords IsNot Nothing Then Return _piWords
        Dim count As Integer = Rounds + 2 + 4 * 256
        Dim bits As Integer = 32 * count + 64
        Dim one As BigInteger = BigInteger.One << bits
        Dim pi As BigInteger = 16 * ArcTanInverse(5, one) - 4 * ArcTanInverse(239, one)
        Dim frac As BigInteger = pi - 3 * one
        Dim words(count - 1) As UInteger
        For i As Integer = 0 To count - 1
            frac <<= 32
            words(i) = CUInt(frac >> bits)
            frac -= New BigInteger(words(i)) << bits
        Next
        _piWords = words
        Return words
    End Function

    ''' <summary>arctan(1/x) in fixed point: sum of (-1)^k / ((2k+1) x^(2k+1)).</summary>
    Private Shared Function ArcTanInverse(x As Integer, one As BigInteger) As BigInteger
        Dim sum As BigInteger = BigInteger.Zero
        Dim power As BigInteger = one / x
        Dim x2 As Integer = x * x
        Dim k As Integer = 0
        While Not power.IsZero
            Dim term As BigInteger = power / (2 * k + 1)
            If k Mod 2 = 0 Then sum += term Else sum -= term
            power /= x2
            k += 1
        End While
        Return sum
    End Function

    Public Function cv_BytesFromString(ByVal str As String) As Byte()
        Return Text.Encoding.GetEncoding(28591).GetBytes(str)
    End Function

    Public Sub blf_KeyInit(ByVal key As Byte())
        Dim w As UInteger() = PiWords()
        Array.Copy(w, P, P.Length)
        For box As Integer = 0 To 3
            For i As Integer = 0 To 255
                S(box, i) = w(P.Length + box * 256 + i)
            Next
        Next
        Dim j As Integer = 0
        For i As Integer = 0 To P.Length - 1
            Dim data As UInteger = 0
            For k As Integer = 0 To 3
                data = (data << 8) Or key(j)
                j = (j + 1) Mod key.Length
            Next
            P(i) = P(i) Xor data
        Next
        Dim l As UInteger = 0, r As UInteger = 0
        For i As Integer = 0 To P.Length - 1 Step 2
            EncryptBlock(l, r)
            P(i) = l : P(i + 1) = r
        Next
        For box As Integer = 0 To 3
            For i As Integer = 0 To 255 Step 2
                EncryptBlock(l, r)
                S(box, i) = l : S(box, i + 1) = r
            Next
        Next
    End Sub

    Public Sub blf_EncryptBytes(ByVal bytes As Byte())
        For i As Integer = 0 To bytes.Length - 8 Step 8
            Dim l As UInteger = ReadWord(bytes, i), r As UInteger = ReadWord(bytes, i + 4)
            EncryptBlock(l, r)
            WriteWord(bytes, i, l) : WriteWord(bytes, i + 4, r)
        Next
    End Sub

    Public Sub blf_DecryptBytes(ByVal bytes As Byte())
        For i As Integer = 0 To bytes.Length - 8 Step 8
            Dim l As UInteger = ReadWord(bytes, i), r As UInteger = ReadWord(bytes, i + 4)
            DecryptBlock(l, r)
            WriteWord(bytes, i, l) : WriteWord(bytes, i + 4, r)
        Next
    End Sub

    Private Function F(x As UInteger) As UInteger
        Dim h As ULong = (CULng(S(0, x >> 24)) + S(1, (x >> 16) And 255UI)) And &HFFFFFFFFUL
        Return CUInt(((h Xor S(2, (x >> 8) And 255UI)) + S(3, x And 255UI)) And &HFFFFFFFFUL)
    End Function

    Private Sub EncryptBlock(ByRef l As UInteger, ByRef r As UInteger)
        For i As Integer = 0 To Rounds - 1
            l = l Xor P(i)
            r = r Xor F(l)
            Dim t As UInteger = l : l = r : r = t
        Next
        Dim t2 As UInteger = l : l = r : r = t2
        r = r Xor P(Rounds)
        l = l Xor P(Rounds + 1)
    End Sub

    Private Sub DecryptBlock(ByRef l As UInteger, ByRef r As UInteger)
        For i As Integer = Rounds + 1 To 2 Step -1
            l = l Xor P(i)
            r = r Xor F(l)
            Dim t As UInteger = l : l = r : r = t
        Next
        Dim t2 As UInteger = l : l = r : r = t2
        r = r Xor P(1)
        l = l Xor P(0)
    End Sub

    Private Shared Function ReadWord(b As Byte(), i As Integer) As UInteger
        Return (CUInt(b(i)) << 24) Or (CUInt(b(i + 1)) << 16) Or (CUInt(b(i + 2)) << 8) Or b(i + 3)
    End Function

    Private Shared Sub WriteWord(b As Byte(), i As Integer, v As UInteger)
        b(i) = CByte(v >> 24) : b(i + 1) = CByte((v >> 16) And 255UI) : b(i + 2) = CByte((v >> 8) And 255UI) : b(i + 3) = CByte(v And 255UI)
    End Sub
End Class
