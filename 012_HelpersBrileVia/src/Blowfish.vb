Imports Org.BouncyCastle.Crypto.Engines
Imports Org.BouncyCastle.Crypto.Parameters

''' <summary>
''' The Blowfish block cipher as Crypt.BlowFish calls it, handed on to BouncyCastle's BlowfishEngine.
''' The byte functions work in place on whole 8-byte blocks (ECB).
''' </summary>
Public Class Blowfish
    Private ReadOnly encryptor As New BlowfishEngine
    Private ReadOnly decryptor As New BlowfishEngine

    Public Function cv_BytesFromString(ByVal str As String) As Byte()
        Return Text.Encoding.GetEncoding(28591).GetBytes(str)
    End Function

    Public Sub blf_KeyInit(ByVal key As Byte())
        encryptor.Init(True, New KeyParameter(key))
        decryptor.Init(False, New KeyParameter(key))
    End Sub

    Public Sub blf_EncryptBytes(ByVal bytes As Byte())
        ProcessBlocks(encryptor, bytes)
    End Sub

    Public Sub blf_DecryptBytes(ByVal bytes As Byte())
        ProcessBlocks(decryptor, bytes)
    End Sub

    Private Shared Sub ProcessBlocks(engine As BlowfishEngine, bytes As Byte())
        For i As Integer = 0 To bytes.Length - 8 Step 8
            engine.ProcessBlock(bytes, i, bytes, i)
        Next
    End Sub
End Class
