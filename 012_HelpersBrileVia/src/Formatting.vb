''' <summary>
''' Turns dates, numbers, currency amounts and 32-character GUID strings into display text, often
''' for HTML, where noWrap replaces spaces with &amp;nbsp;. The functions are independent. Number
''' and currency output follows the thread's current culture.
''' </summary>
Public Class Formatting

    ''' <summary>
    ''' Splits the culture's general date/time text at spaces and takes the first piece as the date,
    ''' so it assumes a date part without spaces. Minutes need hours: with both set, a time of
    ''' 14:05:09 appends " 14:05". MinValue gives "" and year 1899 gives "---".
    ''' </summary>
    Public Shared Function FormatDate(inDate As DateTime, Optional langCode As LanguageCodes = LanguageCodes.English, Optional appendHours As Boolean = False, Optional appendMinutes As Boolean = False, Optional appendSeconds As Boolean = False, Optional noWrap As Boolean = False) As String
        Dim rv As String
        Dim arr() As String
        Dim d1, d2, tmp As String

        If inDate = DateTime.MinValue OrElse IsDBNull(inDate) Then
            rv = ""
        ElseIf inDate.Year = 1899 Then
            rv = "---"
        Else
            tmp = inDate.ToString("", New System.Globalization.CultureInfo(langCode))
            arr = Split(tmp, " ")
            d1 = arr(0)
            d2 = arr(1)
            arr = Split(d2, ":")
            rv = d1
            If appendHours Then
                rv = String.Format("{0} {1}", rv, arr(0))
                If appendMinutes Then
                    rv = String.Format("{0}:{1}", rv, arr(1))
                    If appendSeconds Then
                        rv = String.Format("{0}:{1}", rv, arr(2))
                    End If
                End If
            End If
        End If

        If noWrap Then
            rv = Replace(rv, " ", "&nbsp;")
        End If

        Return rv
    End Function

    ''' <summary>
    ''' Uses no grouping, turns the decimal point into a comma and drops an all-zero fraction: 3.00
    ''' becomes "3", while 3.5 stays "3,50".
    ''' </summary>
    Public Shared Function FormatDouble(inDouble As Double, Optional precision As Integer = 2) As String
        Dim rv As String

        rv = FormatNumber(inDouble, precision, TriState.True, TriState.False, TriState.False)
        rv = Replace(rv, ".", ",")

        Dim parts() As String = Split(rv, ",")
        If parts.Length > 1 AndAlso parts(1) = 0 Then
            rv = parts(0)
        End If

        Return rv
    End Function

    Public Shared Function RoundDouble(inDouble As Double) As Double
        Return Math.Round(inDouble, 2)
    End Function

    Public Shared Function DoubleToCurrency(inDouble As Double, Optional noWrap As Boolean = False) As String
        Dim rv As String

        rv = inDouble.ToString("c")

        If noWrap Then
            rv = Replace(rv, " ", "&nbsp;")
        End If

        Return rv
    End Function

    ''' <summary>
    ''' Keeps the currency text up to its first space and then appends appendSymbol: "12,50 €" with
    ''' "EUR" becomes "12,50 EUR".
    ''' </summary>
    Public Shared Function DoubleToCurrency(inDouble As Double, appendSymbol As String, Optional noWrap As Boolean = False) As String
        Dim rv As String

        rv = inDouble.ToString("c")
        If rv > "" AndAlso rv.IndexOf(" ") > -1 Then

            rv = rv.Substring(0, rv.IndexOf(" "))
            rv = rv & " " & appendSymbol
        End If

        If noWrap Then
            rv = Replace(rv, " ", "&nbsp;")
        End If

        Return rv
    End Function


    ''' <summary>
    ''' Splits 32 characters into 8-4-4-4-12 groups inside braces; input of any other length comes
    ''' back unchanged.
    ''' </summary>
    Public Shared Function GuidToRegitryGuid(inGUID As String, appendLeftBraket As Boolean) As String
        Dim rv As String
        Dim leftBraket As String
        Dim g1, g2, g3, g4, g5 As String

        If inGUID <> "" AndAlso inGUID.Length = 32 Then
            leftBraket = IIf(appendLeftBraket, "{", "")
            g1 = inGUID.Substring(0, 8)
            g2 = inGUID.Substring(8, 4)
            g3 = inGUID.Substring(12, 4)
            g4 = inGUID.Substring(16, 4)
            g5 = inGUID.Substring(20, 12)

            rv = String.Format("{{{0}{1}-{2}-{3}-{4}-{5}}}", leftBraket, g1, g2, g3, g4, g5)
        Else
            rv = inGUID
        End If

        Return rv
    End Function

End Class
