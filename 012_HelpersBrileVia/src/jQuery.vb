''' <summary>
''' Builds the text of a jQuery.ajax call that disables caching and expects JSON, inserting the
''' caller's fragments verbatim, and returns the builder for the caller to embed in a larger script.
''' </summary>
Public Class jQuery
    'jQuery CODE
    Public Shared Function jQueryAjax(ByVal DataToSend As String, ByVal RequestURL As String, _
                                      ByVal OnSuccess As String, ByVal OnError As String, ByVal OnComplete As String) As Text.StringBuilder
        Dim JSCode As New Text.StringBuilder
        Dim newLine As String = Environment.NewLine

        'JAVASCRIPT Definitions
        'JAVASCRIPT Function : jQuery ajax
        JSCode.Append(newLine & "    jQuery.ajax({")
        JSCode.Append(newLine & "        cache: false,")
        JSCode.Append(newLine & "        dataType: 'json',")
        ' DataToSend is placed inside braces as an object-literal body, so "id: 5" produces data:
        ' { id: 5}.
        JSCode.AppendFormat(newLine & "  data: {{ {0}}},", DataToSend)
        JSCode.AppendFormat(newLine & "  url: '{0}',", RequestURL)
        JSCode.AppendFormat(newLine & "  success: function (data, status) {{ {0} }},", OnSuccess)
        JSCode.AppendFormat(newLine & "  error: function (xhr, status, e) {{ {0} }},", OnError)
        JSCode.AppendFormat(newLine & "  complete: function (status) {{ {0} }}", OnComplete)
        JSCode.Append(newLine & "    });")

        Return JSCode
    End Function
End Class
