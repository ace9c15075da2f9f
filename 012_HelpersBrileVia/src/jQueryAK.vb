' Registers a script that, once the document is ready, applies the ak_InputFilter jQuery plugin to
' one element, passing the CharType as its integer (Email as 22).
Imports System.Text

Public Class JQueryAK
    Public Enum CharType As Integer
        Numeric = 0
        [Double] = 1
        AlphaNumeric = 11
        AlphaNumericAndSpecialChars = 13
        Credentials = 21
        Email = 22
        PhoneNumber = 31
    End Enum

    Public Shared Sub InputFilter(ByVal InputClientID As String, ByVal CharType As CharType)
        Dim sb As New StringBuilder()

        sb.AppendFormat("$(function(){{ $('#{0}').ak_InputFilter({1}); }});", InputClientID, CInt(CharType))

        Scripts.RegisterClientScriptBlock(sb.ToString(), "")
    End Sub
End Class
