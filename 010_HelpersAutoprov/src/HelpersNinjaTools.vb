''' <summary>
''' The NinjaTools COM crypto as this library and the editor call it: EncryptString and
''' DecryptString come from HelpersBrileVia.Crypt.NinjaToolsXWCG. An empty result means the
''' text could not be encrypted or decrypted.
''' </summary>
Public Class HelpersNinjaTools
    Inherits HelpersBrileVia.Crypt.NinjaToolsXWCG

    ''' <summary>
    ''' Builds the .apr key file: the template's bytes followed by the params
    ''' ("name=value|name=value") encrypted with saltKey. maxSize 0 means no limit. On an error
    ''' err is set and Nothing is returned.
    ''' </summary>
    Public Shared Function GenerateKeyBuffer(ByRef err As String, ByVal maxSize As Int32, ByVal templatePath As String, ByVal params As String, ByVal saltKey As String) As Byte()
        If Not IO.File.Exists(templatePath) Then
            err = String.Format("APR template ""{0}"" does not exist!", templatePath)
            Return Nothing
        End If

        Dim cryptedParams As String = EncryptString(params, saltKey)
        If cryptedParams = "" Then
            err = "APR params could not be encrypted!"
            Return Nothing
        End If

        Dim template As Byte() = IO.File.ReadAllBytes(templatePath)
        Dim paramBytes As Byte() = System.Text.Encoding.UTF8.GetBytes(cryptedParams)
        If maxSize > 0 AndAlso template.Length + paramBytes.Length > maxSize Then
            err = String.Format("APR is bigger than {0} bytes!", maxSize)
            Return Nothing
        End If

        Dim buff(template.Length + paramBytes.Length - 1) As Byte
        template.CopyTo(buff, 0)
        paramBytes.CopyTo(buff, template.Length)
        Return buff
    End Function
End Class
