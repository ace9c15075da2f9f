''' <summary>
''' Formats a date as yyyy-MM-ddTHH-mm-ss text, writing an unset date as 12/31/1899.
''' </summary>
Public Class Formatting

    Public Shared Function AprDate(ByVal inDate As Date) As String
        If inDate = Nothing Then inDate = #12/31/1899#

        Return Format(inDate, "yyyy-MM-ddTHH-mm-ss")
    End Function
End Class
