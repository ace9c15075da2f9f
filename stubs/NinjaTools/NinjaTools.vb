' Stand-in for NinjaTools (Interop.NinjaTools), the maker's native COM crypto library (Windows only, not served).
' It creates fine, but encrypts and decrypts nothing: every call gives an empty result, so callers go on as
' after a failed decryption. It holds no cipher and can neither read nor make a licence.
Imports System.Runtime.InteropServices

Namespace Global.NinjaTools

    Public Enum BufferCryptType
        CRYPT_SYMMETRIC = 0
    End Enum

    <CoClass(GetType(NinjaComToolsClass))>
    Public Interface NinjaComTools
        Function EncryptString(plain As String, saltKey As String) As String
        Function DecryptString(encrypted As String, saltKey As String) As String
        Sub EncryptBuffer(inBuffer As Byte(), outBuffer As Byte(), saltKey As String, cryptType As BufferCryptType)
        Sub DecryptBuffer(inBuffer As Byte(), outBuffer As Byte(), saltKey As String, cryptType As BufferCryptType)
    End Interface

    Public Class NinjaComToolsClass
        Implements NinjaComTools

        Public Function EncryptString(plain As String, saltKey As String) As String Implements NinjaComTools.EncryptString
            Return ""
        End Function
        Public Function DecryptString(encrypted As String, saltKey As String) As String Implements NinjaComTools.DecryptString
            Return ""
        End Function
        ' The output buffer is left as the caller gave it (empty).
        Public Sub EncryptBuffer(inBuffer As Byte(), outBuffer As Byte(), saltKey As String, cryptType As BufferCryptType) Implements NinjaComTools.EncryptBuffer
        End Sub
        Public Sub DecryptBuffer(inBuffer As Byte(), outBuffer As Byte(), saltKey As String, cryptType As BufferCryptType) Implements NinjaComTools.DecryptBuffer
        End Sub
    End Class

End Namespace
