Public Class Converts

    Public Enum StringValidation
        Bin
        Dec
        Hex
    End Enum

    ''' <summary>
    ''' Convertir un format milimetrique en format Didot
    ''' </summary>
    ''' <param name="size">Dimension en millimetre</param>
    ''' <returns>Integer (didot)</returns>
    ''' <remarks></remarks>
    Public Shared Function MilimeterToDidot(size As Integer) As Integer
        ' Math.Round rounds midpoints to even. For example, 10 mm gives 26.67, which is returned
        ' as 27.
        Return Math.Round((size * 2.6666666666666665), 0)
    End Function

    ''' <summary>
    ''' Convertir un format milimetrique en format Pica
    ''' </summary>
    ''' <param name="size">Dimension en millimetre</param>
    ''' <returns>Integer (Pica)</returns>
    ''' <remarks></remarks>
    Public Shared Function MilimeterToPikaDot(size As Integer) As Integer
        Return Math.Round((size * 2.8490028490028494), 0)
    End Function

    Public Shared Function MilimeterToInch(size As Integer) As Integer
        ' Sizes up to 12 mm return 0; 13 mm gives 0.51, which is returned as 1.
        Return Math.Round((size * 0.03937007874015748), 0)
    End Function

    ''' <summary>
    ''' Convertir une date en Unix Timestamp
    ''' </summary>
    ''' <param name="inDate">Date</param>
    ''' <returns>Integer (totalSeconds)</returns>
    ''' <remarks></remarks>
    Public Shared Function DateToUnixTimestamp(ByVal inDate As Date) As Integer
        ' The input is converted to universal time before measuring from the epoch, so an input of
        ' 1970-01-01 00:00 UTC returns 0.
        inDate = inDate.ToUniversalTime()
        Dim unixDate As New DateTime(1970, 1, 1, 0, 0, 0, 0)
        Dim span As TimeSpan = inDate - unixDate

        ' TotalSeconds is rounded into an Integer. Spans beyond Integer.MaxValue seconds, about 68
        ' years from the epoch, throw OverflowException.
        Return span.TotalSeconds()
    End Function

    ''' <summary>
    ''' Convertir une date-heure en format julien
    ''' </summary>
    ''' <param name="inDate">La Date/Heure à convertir</param>
    ''' <returns>Date Julien</returns>
    ''' <remarks></remarks>
    Public Shared Function DateToJulian(inDate As Date) As Double
        Dim Frac As Double, nDate As Double, nYear As Double, _
            nMonth As Double, A As Double, B As Double, JulDate As Double

        ' Definir la portion d'heure de la Date/Heure:
        Frac = ((inDate.Hour * 60 * 60) + (inDate.Minute * 60) + inDate.Second) / (24 * 60 * 60)

        ' Definir la Date/Heure en nombre de jour
        nDate = inDate.Day + Frac

        ' Retourner l'annee, le mois et la date. Integrer avec l'int.
        nMonth = inDate.Month
        nYear = inDate.Year

        ' Ajuster l'annee et le mois si necessaire:
        If nMonth < 3 Then
            nMonth += 12
            nYear -= 1
        End If

        ' Calculer A et B selon la date julienne corrigee
        A = 2 - Int(nYear / 100) + Int(nYear / 400)
        ' Worked example: 2000-01-01 12:00 becomes month 13 of 1999, with A = -13 and B = 2452653
        ' + 428 + 1.5 - 13 - 1524.5 = 2451545.0.
        B = Int(1461 * (nYear + 4716) / 4) + Int(153 * (nMonth + 1) / 5) + nDate + A - 1524.5

        ' Definir la date julienne.
        JulDate = B

        Return JulDate
    End Function

    ''' <summary>
    ''' Convertir une DateJulien en un objet Date
    ''' </summary>
    ''' <param name="inJulian">Date Julien</param>
    ''' <returns>Date-Heure</returns>
    ''' <remarks></remarks>
    Public Shared Function JulianToDate(inJulian As Double) As Date

        ' Vérification de la valeur d'entrée
        If inJulian = 0 Then
            Return New Date(1899, 12, 31)
        End If

        Dim A As Double
        Dim B As Double

        Dim date_C As Double
        Dim DY As Double
        Dim DM As Double
        Dim DN As Double
        Dim DD As Double

        Dim inD As Double, inF As Double, inP As Double

        Dim returnD As DateTime

        inD = inJulian

        ' Calculez l'année.
        inF = Int(inD + 0.5)

        ' finD calcule la date réelle.
        DD = inF + 68569
        DN = Int(4 * DD / 146097)
        DD = DD - Int((146097 * DN + 3) / 4)
        DY = Int(4000 * (DD + 1) / 1461001)
        DD = DD - Int(1461 * DY / 4) + 31
        inP = Int(80 * DD / 2447)
        A = DD - Int(2447 * inP / 80)
        DD = Int(inP / 11)
        DM = inP + 2 - (12 * DD)
        DY = 100 * (DN - 49) + DY + DD
        ' For 2451545.0: inF = 2451545, giving year 2000, month 1, A = 1 and B = 1.5, so the
        ' result is day 1 plus half a day, which is noon.
        B = A + inD - inF + 0.5

        date_C = B - Int(B)
        B = B - date_C
        returnD = DateSerial(DY, DM, B)
        returnD = returnD.AddDays(date_C)

        Return returnD
    End Function

    ''' <summary>
    ''' Vérifie si la chaine inString ne contient que des chars inclu dans la chaine validChars.
    ''' </summary>
    ''' <param name="inString">La chaine à tester</param>
    ''' <returns>True si la chaine contient les validChars, False sinon.</returns>
    ''' <remarks></remarks>
    Public Shared Function StringContainsValidChars(inString As String, stringValidation As StringValidation) As Boolean
        Dim validCharsString As String = ""
        ' Any other enum value leaves the list of valid characters empty, so every non-empty
        ' string fails.
        Select Case stringValidation
            Case StringValidation.Bin
                validCharsString = "01"
            Case StringValidation.Dec
                validCharsString = "0123456789"
            Case StringValidation.Hex
                validCharsString = "0123456789abcdefABCDEF"
        End Select
        Dim validChars() As Char = validCharsString.ToCharArray()
        Dim stringToTest() As Char = inString.ToCharArray()
        ' An empty string has no character to reject, so it returns True.
        For i As Integer = 0 To stringToTest.Length - 1
            If Array.IndexOf(validChars, stringToTest(i)) < 0 Then
                Return False
            End If
        Next
        Return True
    End Function

    Public Shared Function Hex2Dec(hex As String) As Long
        If StringContainsValidChars(hex, StringValidation.Hex) Then
            ' More than 16 digits throws OverflowException. Sixteen digits with the top bit set
            ' are read as two's complement, so "8000000000000000" gives Long.MinValue.
            Return Convert.ToInt64(hex, 16)
        End If

        Return -1
    End Function

    Public Shared Function Bin2Dec(bin As String) As Integer
        If StringContainsValidChars(bin, StringValidation.Bin) Then
            Dim dec As Integer = 0
            For i As Integer = 0 To bin.Length - 1
                ' Each digit shifts the total left, so "101" gives 1, then 2, then 5. Only the
                ' last 32 digits survive, and a 1 in the 32nd place from the end makes the result
                ' negative.
                dec = dec << 1
                dec = dec + Integer.Parse(bin.Substring(i, 1))
            Next

            Return dec
        End If

        Return -1
    End Function

    Public Shared Function Dec2Bin(dec As Integer) As String
        ' Negative values come out as 32 digits of two's complement, which Bin2Dec reads back to
        ' the same value.
        Return Convert.ToString(dec, 2)
    End Function

    ''' <summary>
    ''' Convertir un Enum en DataTable
    ''' </summary>
    ''' <param name="inEnum">enum à traiter</param>
    ''' <param name="addNotSet">Ajouter un index 'NotSet'</param>
    ''' <returns>DataTable</returns>
    ''' <remarks></remarks>
    Public Shared Function EnumToDataTable(inEnum As Object, addNotSet As Boolean) As Global.System.Data.DataTable

        Dim outputData As New Global.System.Data.DataTable

        outputData.Columns.Add(New Global.System.Data.DataColumn("value", GetType(Integer)))
        outputData.Columns.Add(New Global.System.Data.DataColumn("name", GetType(String)))

        ' inEnum must be an enum Type; it is passed to GetValues and GetName as it is.
        Dim EnumValues As Array = [Enum].GetValues(inEnum)

        ' Rows come out in order of underlying value, not in declaration order.
        Array.Sort(EnumValues)

        ' Values must fit in an Integer, or the loop conversion throws.
        For Each e As Integer In EnumValues
            ' Members that share a value return the same name, so each such value yields duplicate
            ' rows.
            Dim EnumName As String = [Enum].GetName(inEnum, e)

            ' A member named NotSet, in any case, is dropped unless addNotSet is set. If it is
            ' kept, its name becomes empty, giving a blank choice with the member's value.
            If addNotSet Or EnumName.ToLower <> "notset" Then
                Dim ItemDT As Global.System.Data.DataRow = outputData.NewRow()

                If EnumName.ToLower = "notset" Then
                    EnumName = ""
                End If

                ItemDT("value") = e
                ItemDT("name") = EnumName
                outputData.Rows.Add(ItemDT)
            End If
        Next

        Return outputData
    End Function

    ''' <summary>
    ''' Fournit toutes les extensions définies par un Enum
    ''' </summary>
    ''' <param name="inEnum"></param>
    ''' <returns>extensions d'un enum prefixé par un "."</returns>
    ''' <remarks></remarks>
    Public Shared Function EnumToFileExtensions(inEnum As Object) As String()

        Dim enumList() As String = [Enum].GetNames(inEnum)
        Dim outArray(enumList.Length - 1) As String
        For i = 0 To enumList.Length - 1
            ' Names are used verbatim, so their case becomes the extension's case.
            outArray(i) = String.Format(".{0}", enumList(i))
        Next
        Return outArray
    End Function

    Public Shared Function LanguageStringToCode(lang As String) As Enums.Language
        Dim result As Enums.Language = Enums.Language.eng

        ' Anything not listed, including "en", falls back to eng; Nothing throws on ToLower.
        Select Case lang.ToLower
            Case "de", "deu", "ger"
                result = Enums.Language.deu

            Case "fr", "fra"
                result = Enums.Language.fra
        End Select

        Return result
    End Function

End Class
