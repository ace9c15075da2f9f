Imports Microsoft.VisualBasic
Imports System.Data
Imports System.Data.OleDb
Imports System.Drawing
Imports System.Web
Imports System.Web.UI
Imports System.Web.UI.WebControls

Public Class Common

    Public Enum Base64Coding
        ASCII = 0
        ANSI = 1
        Unicode = 2
        UTF7 = 3
        UTF8 = 4
        UTF32 = 5
        BigEndianUnicode = 6
    End Enum

    Public Class AssemblyVersion
        Public Major As Integer
        Public Minor As Integer
        Public Build As Integer
        Public Revision As Integer
        Public [String] As String

        Public AssemblyDate As DateTime

        Sub New()
            Dim ass As System.Reflection.Assembly = System.Reflection.Assembly.Load("App_Code")
            Dim vers As System.Version = ass.GetName().Version
            Major = vers.Major
            Minor = vers.Minor
            Build = vers.Build
            Revision = vers.Revision
            [String] = vers.ToString
            Dim obj As New System.IO.FileInfo(ass.Location)
            ' CreationTime is when the file was created at its current location.
            AssemblyDate = obj.CreationTime
        End Sub
    End Class


#Region "Random, Unique GUID"


    ''' <summary>
    ''' The GUID without hyphens is 32 hex characters, so Length must be 0..32, or Substring throws
    ''' ArgumentOutOfRangeException. Example: 8 gives the first 8 characters.
    ''' </summary>
    Shared Function NewGUID(Optional ByVal Length As Integer = 32) As String
        Return System.Guid.NewGuid().ToString().Replace("-", "").Substring(0, Length)
    End Function

    ' registry handler
    Shared Function NewGUID_Registry() As String
        ' Doubled braces are literal braces in a format string, giving a 38-character "{...}"
        ' GUID.
        Return [String].Format("{{{0}}}", Guid.NewGuid().ToString())
    End Function

#End Region

#Region "Array Handling"

    'Hilfsmethoden um ein StringArray in einem ArrayList zu serialisieren, um sie als Sessionvariable zu speichern
    'insbesondere fuer Selectboxen und Checklists, die als Filter dienen

#Region "Serialize Array to String, vice versa"

    ''' <summary>
    ''' CStr follows the current culture, and the replace turns a decimal comma into a point.
    ''' Example: 3.5 under German culture becomes "3,5" and then "3.5".
    ''' </summary>
    Shared Function DoubleToSQLDouble(ByVal input As Double) As String
        Return CStr(input).Replace(",", ".")
    End Function
    ''' <summary>
    ''' Serialize ArrayList to String
    ''' </summary>
    ''' <param name="inArr"></param>
    ''' <param name="delimiter"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Shared Function ArrayToString(ByVal inArr As ArrayList, ByVal delimiter As String) As String
        Dim result As String = ""

        'make sure that all items are of type <String> to succesfully run String.Join method
        For i As Integer = 0 To inArr.Count - 1
            inArr.Item(i) = CStr(inArr.Item(i))
        Next

        'convert ArrayList to String Array
        Dim __inarr() As String
        ' ToArray(Type) throws InvalidCastException if any element is not a String, which is why
        ' the loop above converts every item first. That loop changes the caller's list, because
        ' the ArrayList is passed as a reference.
        __inarr = inArr.ToArray(System.Type.GetType("System.String"))

        'join the String Array together to a String, seperated by the delimiter
        result = String.Join(delimiter, __inarr)

        'return result
        Return result
    End Function

    ''' <summary>
    ''' Serialize ArrayList to String, attention String Items MUST be Unique
    ''' </summary>
    ''' <param name="inArr"></param>
    ''' <param name="delimiter"></param>
    ''' <param name="appendPrefix">appends prefix to each String Item within inArr (if there are usable characters, that must not appear in the result OUTSTRING</param>
    ''' <returns></returns>
    ''' <remarks>be carefull, if appendSuffix or appendPreFix are NULL String/Empty String, there will nothing just a delimiter between the String Items</remarks>
    Shared Function ArrayToString(ByVal inArr As ArrayList, ByVal delimiter As String, ByVal appendPrefix As String, ByVal appedSuffix As String) As String
        Dim result As String = ""

        'make sure that all items are of type <String>
        For i As Integer = 0 To inArr.Count - 1
            inArr.Item(i) = CStr(inArr.Item(i))
        Next

        'convert ArrayList to String Array
        Dim __inarr() As String
        ' The loop above has already turned every item into a String, so this typed copy cannot
        ' fail on element type. The caller's list keeps those converted items.
        __inarr = inArr.ToArray(System.Type.GetType("System.String"))
        'append prefix to each array item
        For i As Integer = 0 To __inarr.Length - 1
            ' Each item is wrapped before joining. Example: items 1 and 2, delimiter ",", prefix
            ' and suffix "'" give "'1','2'". An empty list gives "".
            __inarr(i) = String.Format("{0}{1}{2}", appendPrefix, __inarr(i), appedSuffix)
        Next

        'join the String Array together to a String, seperated by the delimiter
        result = String.Join(delimiter, __inarr)

        'return result
        Return result
    End Function


    ''' <summary>
    ''' Converts the inString serialized Array to the inArr Arraylist
    ''' </summary>
    ''' <param name="inString">the serialized Array as String input</param>
    ''' <param name="delimiter">a delimiter, ONLY a delimiter that is not part of the INPUTSTRING</param>
    ''' <param name="itemsType">the type of the Items that will be serialized to the ArrayList</param>
    ''' <returns></returns>
    ''' <remarks>the result Array will not contain Duplicates, also the validation function must take care about Duplicates and mark the ArrayList invalid</remarks>
    Shared Function StringToArrayList(ByVal inString As String, ByVal delimiter As String, ByVal itemsType As Type) As ArrayList
        Dim es() As String = Split(inString, delimiter)
        Dim result As New ArrayList

        For Each e As Object In es
            'if Int32 String can be Converted to Int32 (to validate, as ArrayLists are not typed like String Arrays!)
            'This function CONVERT STRINGS and pass out as ARRAY LIST of ITEMS OF TYPE!
            If itemsType Is GetType(Int32) Then
                ' Empty pieces are skipped, so "1;;2" split on ";" yields only 1 and 2.
                If CStr(e) > "" Then
                    If IsNumeric(e) Then
                        'attention: check if doublette is in result already
                        If Not result.Contains(CInt(e)) Then result.Add(CInt(e))
                    End If
                End If
            Else
                If CStr(e) > "" Then
                    ' Items stay Strings for every type other than Int32, whatever itemsType says.
                    ' Duplicates are found with String.Equals, which is case-sensitive.
                    If Not result.Contains(e) Then result.Add(e)
                End If
            End If

        Next
        Return result
    End Function

    ''' <summary>
    ''' Only the first matching item is removed. A Nothing or empty list is left as it is.
    ''' </summary>
    Shared Sub RemoveItemFromArrayList(ByRef theArrayList As ArrayList, theItem As Object)
        If Not theArrayList Is Nothing AndAlso theArrayList.Count > 0 Then
            If theArrayList.Contains(theItem) Then
                theArrayList.Remove(theItem)
            End If
        End If
    End Sub

#End Region
#End Region

#Region "Return MySQL and OleDb dateformatted String from DateTime-Object"
    ''' <summary>
    ''' Tranforms DateTime to a String for MySQl-Query's
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Shared Function MySqlNow() As String
        Return MySqlDate(Now(), True)
    End Function

    ''' <summary>
    ''' you can set a Null/Nothing equivalent DateTime Value to avoid false readings
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Shared Function MySqlNullDate() As String
        Return "1899-12-31 00:00:00"
    End Function
    ''' <summary>
    ''' Tranforms DateTime to a String for MySQl-Query's
    ''' </summary>
    ''' <param name="inDate"></param>
    ''' <param name="withTime"></param>
    ''' <returns></returns>
    ''' <remarks>you can set a Null/Nothing equivalent DateTime Value to avoid false readings</remarks>
    Shared Function MySqlDate(ByVal inDate As DateTime, Optional ByVal withTime As Boolean = True) As String
        ' Date.MinValue, the value of an unset Date, is written as the 1899-12-31 sentinel. A VB
        ' date literal is always month/day/year.
        If inDate = Date.MinValue Then inDate = #12/31/1899#
        Dim mysqldatestyle As String = "yyyy-MM-dd"
        If withTime Then
            mysqldatestyle &= " HH:mm:ss"
        End If
        ' In a custom pattern ":" is the current culture's time separator, so the time part
        ' follows that culture.
        Return Format(inDate, mysqldatestyle)
    End Function
    ''' <summary>
    ''' Tranforms Datetime to a String for OleDb-Query's
    ''' </summary>
    ''' <param name="inDate"></param>
    ''' <param name="withTime"></param>
    ''' <returns></returns>
    ''' <remarks>you can set a Null/Nothing equivalent DateTime Value to avoid false readings</remarks>
    Shared Function OleDbDate(ByVal inDate As DateTime, Optional ByVal withTime As Boolean = True) As String
        If inDate = Date.MinValue Then inDate = #12/31/1899#
        Dim oleDbdateStyle As String = "MM-dd-yyyy"
        If withTime Then
            oleDbdateStyle &= " HH:mm:ss"
        End If
        Return Format(inDate, oleDbdateStyle)
    End Function

    Shared Function SQLiteDate(ByVal inDate As Date) As String
        If inDate = Date.MinValue Then inDate = #12/31/1899#
        ' Replacing the decimal comma keeps the number culture-independent in query text.
        Return Replace(CStr(Converts.DateToJulian(inDate)), ",", ".")
    End Function


#End Region

    ''' <summary>
    ''' returns the given type constant value Reference of a DBNull Value so there will be no Throw Exceptions when assigning DBnull to common types
    ''' </summary>
    ''' <param name="value"></param>
    ''' <param name="valueType"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Shared Function NotNullValue(ByVal value As Object, ByVal valueType As Type) As Object
        ' A value that is neither Nothing nor DBNull is returned unchanged. Types not listed here,
        ' such as Decimal or Single, still get Nothing or DBNull back.
        If value Is Nothing Or value Is DBNull.Value Then
            If valueType Is GetType(String) Then
                value = ""
            ElseIf valueType Is GetType(Boolean) Then
                value = False
            ElseIf valueType Is GetType(DateTime) Or valueType Is GetType(Date) Then
                ' This is the same sentinel that MySqlNullDate returns and that MySqlDate writes
                ' for Date.MinValue.
                Dim ExceptionNothing As Date = #12/31/1899#
                value = ExceptionNothing
            ElseIf valueType Is GetType(Double) Or valueType Is GetType(Long) Or valueType Is GetType(Integer) Or valueType Is GetType(Int32) Or valueType Is GetType(Int64) Or valueType Is GetType(Short) Or valueType Is GetType(Int16) Or valueType Is GetType(Byte) Or valueType Is GetType(Byte) Then
                ' Every listed numeric type gets a boxed Integer 0, so DirectCast of the result to
                ' Double or Long throws; use CType instead.
                value = 0
            End If
        End If
        Return value
    End Function

#Region "Replace Elements throughout Strings"
    Shared Sub ReplaceBlackListWords(ByRef inStr As String, ByVal BlackListWords As String, Optional ByVal delimiter As String = ";", Optional ByVal replaceChar As Char = "#")

        'if string contains following words ==> please make sure to put LONGER words before SHORTER words
        'e.g.
        '"and;nicht"

        'searching for "and" in string, make sure you have a space before and after the word "and" to make sure that there is one word and not
        'a compound
        'e.G. typing " and " instead of "and"
        'make sure to use a delimiter that will not appear in replace string because replace with string will affect the delimiter and break up the replaced string
        'e.G. this is my wonderful country => becomes "this is my#########randomstringlength### country" if "#" is the delimiter
        'not recommended delimiter: "Space", "," or "." 
        'some recommendations: ";" or "#" or "%" , basically choose a Character until you get a BlackListString with this character and that word may appear in several forms in the inStr

        'for further identification of the inString put in some identifier at the end of the String e.g. bys=blacklistsearch when calling the function

        If BlackListWords = "" Then
            Exit Sub
        Else
            Dim BlackListArray() As String = Split(BlackListWords, delimiter)
            Dim BlackListString As String

            For Each BlackListString In BlackListArray
                If BlackListString > "" Then
                    ' Leading spaces are always stripped, so only trailing spaces of a word remain
                    ' part of what is matched.
                    While BlackListString.StartsWith(" ")
                        BlackListString = BlackListString.Substring(1)
                    End While
                    'BlackListString must have at least one character else skip to replace
                    If BlackListString > "" Then
                        ' The replacement keeps the word's length. Example: "nicht" becomes
                        ' "#####", so offsets in inStr do not shift.
                        inStr = Replace(inStr, BlackListString, StrDup(BlackListString.Length, replaceChar))
                    End If
                End If
            Next
        End If
    End Sub
#End Region

#Region "Checks Input for Alphanumeric or only Numbers"

    ''' <summary>
    ''' Checks Input for Alphanumeric or only Numbers
    ''' </summary>
    ''' <param name="inStr"></param>
    ''' <param name="inputType"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Shared Function CheckInput(ByVal inStr As String, ByVal inputType As Enums.CheckInputType) As Boolean
        ' Empty input passes every input type, eMail included.
        If inStr = "" Then Return True
        Dim allowedCharactersString As String = ""
        Dim seperateCharacterStrings() As Char
        Dim delimiter As String = ""
        Select Case inputType
            Case Enums.CheckInputType.Integer
                allowedCharactersString = "0123456789"
            Case Enums.CheckInputType.AlphaNumericUpper_Lower
                allowedCharactersString = "0123456789ABCDEFGHIJKLMNOPQRSTUVWXTZabcdefghijklmnopqrstuvwxyz"
            Case Enums.CheckInputType.AlphaNumericLower
                allowedCharactersString = "0123456789abcdefghijklmnopqrstuvwxyz"
            Case Enums.CheckInputType.AlphaNumericUpper
                allowedCharactersString = "0123456789ABCDEFGHIJKLMNOPQRSTUVWXTZ"
            Case Enums.CheckInputType.AlphaNumericSpecialCharacters_UpperCaseOnly
                'do not use for email addresses
                allowedCharactersString = "0123456789ABCDEFGHIJKLMNOPQRSTUVWXTZabcdefghijklmnopqrstuvwxyz=+-*/\_!?§$%(){}[].:,;"
            Case Enums.CheckInputType.AlphaNumericSpecialCharacters_LowerCaseOnly
                allowedCharactersString = "0123456789ABCDEFGHIJKLMNOPQRSTUVWXTZabcdefghijklmnopqrstuvwxyz-"
            Case Enums.CheckInputType.AlphaNumericSpecialCharacters_01
                allowedCharactersString = "0123456789abcdefoemABCDEFOEM-()[]{}"
            Case Enums.CheckInputType.AlphaNumericSpecialCharacters_Versions
                allowedCharactersString = "0123456789ABCDEFGHIJKLMNOPQRSTUVWXTZabcdefghijklmnopqrstuvwxyz.-"
            Case Enums.CheckInputType.eMail
                ' Here the delimiter means characters that must each appear at least once: one "."
                ' and one "@". Only their presence is checked, not their position or count.
                delimiter = ".@"
                allowedCharactersString = "0123456789ABCDEFGHIJKLMNOPQRSTUVWXTZabcdefghijklmnopqrstuvwxyz.-_@"
            Case Enums.CheckInputType.PhoneNumber
                allowedCharactersString = "0123456789 .+-/()"
                If inStr > "" Then
                    ' "+" is accepted only as the first character. The lines below stop other
                    ' punctuation from leading, and they require that "(" and ")" appear together
                    ' or not at all; their order is not checked.
                    If inStr.IndexOf("+") > 0 Then Return False
                    If inStr.IndexOf(".") = 0 Then Return False
                    If inStr.IndexOf("-") = 0 Then Return False
                    If inStr.IndexOf("/") = 0 Then Return False
                    If inStr.IndexOf("(") = 0 Then Return False
                    If inStr.IndexOf(")") = 0 Then Return False
                    If inStr.IndexOf("(") > -1 And inStr.IndexOf(")") < 0 Then Return False
                    If inStr.IndexOf(")") > -1 And inStr.IndexOf("(") < 0 Then Return False
                End If
        End Select
        'get characters to check Input against before setting the Char Arrays
        '1. allowedCharactersString
        seperateCharacterStrings = inStr.ToCharArray()  'to read
        '2. delimiter, if delimiter NOT NULL or Empty String
        Dim delimiterChars() As Char = Nothing
        Dim allowedChars() As Char = Nothing
        If delimiter > "" Then delimiterChars = delimiter.ToCharArray()
        'if delimiter is not just the input type set "" to avoid IndexOutOfrangeexception
        If allowedCharactersString > "" Then allowedChars = allowedCharactersString.ToCharArray() 'valid characters

        ' For an inputType with no Case, allowedChars stays Nothing, the character check is
        ' skipped and the result is True.
        If Not allowedChars Is Nothing AndAlso allowedChars.Length > 0 Then
            'loop through characters in Input
            For Each seperateChar As Char In seperateCharacterStrings
                'check if the currrent seperate Character exist in valid characters
                If Array.IndexOf(allowedChars, seperateChar) < 0 Then 'no match, exit
                    Return False
                End If
            Next
        End If
        'if all characters are valid then ==>
        'if a delimiter string is given like in email address-input-checks alphanumeric input with a delimiting String
        'if a delimiter string not given then
        '==> the input is not delimited but then the allowedChars is already used in step 2
        '==> just skip to return true, the he Input is checked by the last for/each-loop -> 3

        '3. check for Valid delimiters
        If Not delimiterChars Is Nothing AndAlso delimiterChars.Length > 0 Then
            'loop through delimiters
            For Each delimiterChar As Char In delimiterChars
                'check if delimiter char exist inIn input
                If (Array.IndexOf(seperateCharacterStrings, delimiterChar) < 0) Then 'delimiter missing, exit
                    Return False
                End If
            Next
        End If

        'if you pass all loops the input is valid
        Return True
    End Function

    ''' <summary>
    ''' Checks Input for Alphanumberic input, no special characters or whitespaces, used for Css class-ids or URL ids
    ''' </summary>
    ''' <param name="inStr"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Shared Function IsAlphaNumeric(ByVal inStr As String) As Boolean
        ' Char.IsLetterOrDigit accepts any Unicode letter or digit, such as "ä". Empty input
        ' returns True, and Nothing throws on ToCharArray.
        Dim result As Boolean = True

        Dim charArray() As Char
        charArray = inStr.ToCharArray()
        For i As Integer = 0 To charArray.Length - 1
            If (Char.IsLetterOrDigit(charArray(i))) = False Then
                result = False
                Exit For
            End If
        Next

        Return result
    End Function

    ''' <summary>
    ''' Checks Input for Numeric input ONLY
    ''' </summary>
    ''' <param name="inStr"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Shared Function IsNumber(ByVal inStr As String) As Boolean
        ' Char.IsNumber accepts any Unicode numeric character but no sign or decimal separator.
        ' Empty input returns True.
        Dim result As Boolean = True

        Dim charArray() As Char
        charArray = inStr.ToCharArray()
        For i As Integer = 0 To charArray.Length - 1
            If (Char.IsNumber(charArray(i))) = False Then
                result = False
                Exit For
            End If
        Next

        Return result
    End Function

    ''' <summary>
    ''' Checks Input for Valid RBG Color Code without Hashkey
    ''' </summary>
    ''' <param name="inStr"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Shared Function IsHtmlColor(ByVal inStr As String) As Boolean
        Dim result As Boolean = False
        Try
            ' Any exception from parsing means "not a color"; the parsed value is not used.
            Dim htmlColorCode As Color = ColorTranslator.FromHtml("#" + inStr)
            result = True
        Catch
        End Try


        Return result
    End Function

#End Region

#Region "Random Number Generator Functions"

    Shared Function GetRandomString(ByVal stringLength As Integer, ByVal randomType As Enums.RamdomType) As String
        'creates a randomstring inside of applications permitted characters with given length (stringLength:Integer)
        'stringBuilder Char pool:
        '0-range = Numbers
        '1-range = Numbers // Upper // Lower
        '2-range = Numbers // Upper
        '3-range = Numbers // Lower
        '4-range = Upper // Lower
        '5-range = Upper
        '6-range = Lower

        Dim pool As String = ""
        Select Case randomType
            Case Enums.RamdomType.NumbersOnly
                pool = "0123456789"
            Case Enums.RamdomType.AlphaNumericUpper_Lower
                pool = "0123456789abcdefghijklmnopqrstuvwxyzABCDEFGHIJKLMNOPQRSTUVWXYZ"
            Case Enums.RamdomType.AlphaNumericLower
                pool = "0123456789abcdefghijklmnopqrstuvwxyz"
            Case Enums.RamdomType.AlphaNumericUpper
                pool = "0123456789ABCDEFGHIJKLMNOPQRSTUVWXYZ"
            Case Enums.RamdomType.Alpha_Upper_Lower
                pool = "abcdefghijklmnopqrstuvwxyzABCDEFGHIJKLMNOPQRSTUVWXYZ"
            Case Enums.RamdomType.AlphaMixedCaps
                pool = "abcdefghijklmnopqrstuvwxyz"
            Case Enums.RamdomType.AlphaUpper
                pool = "ABCDEFGHIJKLMNOPQRSTUVWXYZ"
        End Select

        ' Create StringBuilder to randomly draw from Char pool
        Dim builder As New System.Text.StringBuilder
        For i As Integer = 0 To stringLength - 1
            ' Random offset into Char pool
            Dim rn As Integer = Common.GetRandomInt()
            ' A new Random is seeded with a cryptographic integer for every character. Because of
            ' this, calls made close together do not repeat the sequence a time-based seed would
            ' give. Random accepts negative seeds.
            Dim rng As New Random(rn)
            ' If randomType matches no Case, pool stays empty, Next(0) returns 0, and pool(0)
            ' throws for any stringLength above 0.
            Dim rndIndex As Integer = rng.Next(pool.Length)
            ' Grab Char value, append, and repeat
            Dim c As Char = pool(rndIndex)
            builder.Append(c)
        Next

        Return builder.ToString()
    End Function

#Region "RandomNumbers/Strings/Arrays"
    Private Shared Function GetRandomInt() As Integer
        ' Byte(3) declares upper bound 3, which gives 4 bytes, exactly what ToInt32 reads. The
        ' result covers the whole Int32 range, negatives included.
        Dim bytes As Byte() = New Byte(3) {}
        Dim rndnr As New System.Security.Cryptography.RNGCryptoServiceProvider()
        rndnr.GetBytes(bytes)

        Return BitConverter.ToInt32(bytes, 0)
    End Function

    Shared Function GetRandomNumber(ByVal lowerBound As Integer, ByVal upperBound As Integer) As Integer
        'will return a pseudointeger in range of given integers lowerbound and upperbound
        ' Generates a random number within a range      
        Randomize()
        ' Int floors a value in [0, upper - lower + 1), so both bounds are included. Example: 1
        ' and 6 give 1..6.
        Return CInt(Int((upperBound - lowerBound + 1) * Rnd() + lowerBound))
    End Function


    Shared Function GetRandomDate(ByVal startDate As DateTime, ByVal endDate As DateTime) As DateTime
        'returns a random date resulting of a random timespan between two dates
        Dim diff As New System.TimeSpan(endDate.Ticks() - startDate.Ticks())
        ' The result lies from startDate up to but not including endDate. If endDate is earlier,
        ' the random span goes backwards.
        Return startDate + New System.TimeSpan(CLng((diff.Ticks() * Rnd())))
    End Function

    Private Shared Function RandomiseInteger(ByVal LowerBound As Integer, ByVal Range As Integer) As Integer
        ' Generates a random integer value within a range between given integer and greater n 
        ' (which will define the maximum value the number can be)
        Randomize()
        ' Int(Range * Rnd() + 1) is 1..Range, so the result is LowerBound+1 to LowerBound+Range.
        ' Example: (80, 20) gives 81..100 and (-2, 6) gives -1..4.
        Return LowerBound + CInt(Int(Range * Rnd() + 1))
    End Function

    Private Shared Function RandomiseColor() As Color
        'needs Drawing
        ' Declare the Array
        Dim Color() As String = {"DarkOliveGreen", "DarkGreen", "DarkSlateGray", _
                                "SlateGray", "DarkBlue", "MidnigntBlue", _
                                "Indigo", "DarkMagenta", "Brown", "DarkRed", "Sienna", _
                                "SaddleBrown", "Peru", "Chocolate", "Firebrick", _
                                "IndianRed", "MediumVioletRed", "DarkViolet", "DarkSlateBlue", _
                                "MediumBlue", "LightSlateGray", "DarkCyan", "ForestGreen", _
                                "OliveDrab", "YellowGreen", "SeaGreen", "CadetBlue", _
                                "SteelBlue", "RoyalBlue", "BlueViolet", "DarkOrchid", _
                                "DeepPink", "RosyBrown", "Crimson", "DarkOrange", _
                                "OrangeRed", "Salmon", "PaleVioletRed", "MediumRochid", _
                                "SlateBlue", "DodgerBlue", "DeepSkyBlue", "LightSeeGreen", _
                                "MediumSeeGreen", "LawnGreen"}
        ' By the rule above, the index runs from 1 to Color.Length - 1.
        Return System.Drawing.Color.FromName(Color(RandomiseInteger(0, Color.Length - 1)))
    End Function

#End Region
#End Region

#Region "return correct double from string"

    ''' <summary>
    ''' gets a Double from a String containing some money charcter or percent/brackets default language settings (from OS) and tries to return the correct double
    ''' </summary>
    ''' <param name="inStr"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Shared Function StringToDouble(ByVal inStr As String) As Double
        ' Parse failures return 0, which cannot be told apart from real zero input. A percent sign
        ' is removed without dividing, so "15%" gives 15. Example: with German culture, "12.5 €"
        ' becomes "12,5" and gives 12.5.
        Dim resultDouble As Double = 0.0R
        inStr = Replace(inStr, " ", "")
        inStr = Replace(inStr, "€", "")
        inStr = Replace(inStr, "$", "")
        inStr = Replace(inStr, "EUR", "")
        inStr = Replace(inStr, "USD", "")
        inStr = Replace(inStr, "%", "")

        ' These are three-letter ISO language codes, so regional cultures such as de-CH or fr-CA
        ' take the same branch. Other languages leave separators untouched.
        Dim defaultLanguage As String = System.Globalization.CultureInfo.CurrentCulture.ThreeLetterISOLanguageName()

        Select Case defaultLanguage
            Case "deu", "fra"
                inStr = Replace(inStr, ".", ",")
            Case "eng"
                inStr = Replace(inStr, ",", ".")
        End Select
        Try
            resultDouble = CDbl(inStr)
        Catch
        End Try

        Return resultDouble
    End Function

    ''' <summary>
    ''' The input is read as day, month, year. Only the text before the first space is used, and "/"
    ''' and "-" are treated like ".". A year of one or two digits gets 2000 added, so 99 becomes
    ''' 2099. Any failure returns the 1899-12-31 sentinel.
    ''' </summary>
    Shared Function StringToDate(ByVal InputString As String) As DateTime
        Dim _Datum() As String
        Dim InputDatum As Date = #12/31/1899#
        Dim InputDay As Integer
        Dim InputMonth As Integer
        Dim InputYear As Integer
        Try

            If InputString.IndexOf(" ") > 0 Then
                InputString = InputString.Substring(0, InputString.IndexOf(" "))
            End If
            InputString = InputString.Replace("/", ".")
            InputString = InputString.Replace("-", ".")
            _Datum = InputString.Split("."c)
            InputDay = CInt(_Datum(0))
            InputMonth = CInt(_Datum(1))
            InputYear = CInt(_Datum(2))
            If InputYear.ToString.Length <= 2 Then InputYear = 2000 + InputYear

            InputDatum = New Date(InputYear, InputMonth, InputDay)
        Catch ex As Exception

        End Try

        Return InputDatum
    End Function

#End Region

#Region "conversion/encoding"
    ''' <summary>
    ''' encodes String to Base64String (e.g. digits, plus signs '+' and forward-slashes '/')
    ''' default encoding is Unicode to avoid encoding errors
    ''' </summary>
    ''' <param name="inStr"></param>
    ''' <param name="coding"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Shared Function Base64Encode(ByVal inStr As String, Optional ByVal coding As Base64Coding = Base64Coding.Unicode) As String
        ' The same coding has to be passed to Base64Decode. Unicode means UTF-16 little-endian,
        ' two bytes per character: "A" becomes "QQA=". ANSI uses the system code page. Empty or
        ' Nothing input returns "".
        Dim result As String = ""
        If inStr > "" Then
            Dim encodedStringBytes As Byte() = Nothing
            Select Case coding
                Case Base64Coding.ANSI
                    encodedStringBytes = System.Text.Encoding.Default.GetBytes(inStr)
                Case Base64Coding.ASCII
                    encodedStringBytes = System.Text.Encoding.ASCII.GetBytes(inStr)
                Case Base64Coding.Unicode
                    encodedStringBytes = System.Text.Encoding.Unicode.GetBytes(inStr)
                Case Base64Coding.UTF7
                    encodedStringBytes = System.Text.Encoding.UTF7.GetBytes(inStr)
                Case Base64Coding.UTF8
                    encodedStringBytes = System.Text.Encoding.UTF8.GetBytes(inStr)
                Case Base64Coding.UTF32
                    encodedStringBytes = System.Text.Encoding.UTF32.GetBytes(inStr)
                Case Base64Coding.BigEndianUnicode
                    encodedStringBytes = System.Text.Encoding.BigEndianUnicode.GetBytes(inStr)
            End Select
            If Not encodedStringBytes Is Nothing Then
                result = System.Convert.ToBase64String(encodedStringBytes)
            End If
        End If

        Return result
    End Function

    ''' <summary>
    ''' Decodes the given Base64String to the coded String
    ''' </summary>
    ''' <param name="inStr"></param>
    ''' <param name="coding"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Shared Function Base64Decode(ByVal inStr As String, Optional ByVal coding As Base64Coding = Base64Coding.Unicode) As String
        Dim result As String = ""
        If inStr > "" Then
            Dim decodedStringBytes As Byte()
            decodedStringBytes = Nothing

            Try
                decodedStringBytes = System.Convert.FromBase64String(inStr)
            Catch ex As Exception
                'fix missing paddings at the end of Base64String (e.g. "VU5BIFBBUkEgREVFX1VTVU9f" ==> possible change to "VU5BIFBBUkEgREVFX1VTVU9f==")
                'if Base64String input has missing padding at the END
                If coding = Base64Coding.Unicode Then
                    ' Base64 length must be a multiple of 4, and only one "=" is tried. Example:
                    ' "QQA" fails and "QQA=" decodes. If the retry also fails, "" is returned.
                    inStr &= "="
                    Try
                        decodedStringBytes = System.Convert.FromBase64String(inStr)
                    Catch exc As Exception
                        Return ""
                    End Try

                End If
            End Try

            Select Case coding
                Case Base64Coding.ANSI
                    result = System.Text.Encoding.[Default].GetString(decodedStringBytes)
                Case Base64Coding.ASCII
                    result = System.Text.Encoding.ASCII.GetString(decodedStringBytes)
                Case Base64Coding.Unicode
                    result = System.Text.Encoding.Unicode.GetString(decodedStringBytes)
                Case Base64Coding.UTF7
                    result = System.Text.Encoding.UTF7.GetString(decodedStringBytes)
                Case Base64Coding.UTF8
                    result = System.Text.Encoding.UTF8.GetString(decodedStringBytes)
                Case Base64Coding.UTF32
                    result = System.Text.Encoding.UTF32.GetString(decodedStringBytes)
                Case Base64Coding.BigEndianUnicode
                    result = System.Text.Encoding.BigEndianUnicode.GetString(decodedStringBytes)
            End Select
        End If

        Return result
    End Function
#End Region

#Region "Selected ListItem"
    ''' <summary>
    ''' Only DropDownList and RadioButtonList are handled; other controls and unknown values are
    ''' ignored. Existing selections are not cleared, and a DropDownList rejects more than one
    ''' selected item when it renders.
    ''' </summary>
    Shared Sub SetSelectedItemList(ByRef listObject As WebControls.WebControl, ByVal value As String)
        Dim theSelectedItem As ListItem = Nothing
        If TypeOf listObject Is WebControls.DropDownList Then
            theSelectedItem = DirectCast(listObject, WebControls.DropDownList).Items.FindByValue(value)
        ElseIf TypeOf listObject Is WebControls.RadioButtonList Then
            theSelectedItem = DirectCast(listObject, WebControls.RadioButtonList).Items.FindByValue(value)
        End If

        If Not theSelectedItem Is Nothing Then theSelectedItem.Selected = True
    End Sub
#End Region

#Region "Salutation"
    Shared Function GetSalutation(ByVal language As String, ByVal gender As Enums.GenderType) As String
        Dim maleSalutation As String = "Mr."
        Dim femaleSalutation As String = "Mrs."
        Dim unisexSalutation As String = "Mr./Mrs."

        ' language must not be Nothing. Codes other than "deu" and "fra" fall back to English, and
        ' an unknown gender returns "".
        Select Case language.ToLower
            Case "deu"
                maleSalutation = "Herr"
                femaleSalutation = "Frau"
                unisexSalutation = "Herr/Frau"
            Case "fra"
                maleSalutation = "M."
                femaleSalutation = "Mme."
                unisexSalutation = "M./Mme."
        End Select

        Dim result As String = ""
        Select Case gender
            Case Enums.GenderType.Male
                result = maleSalutation
            Case Enums.GenderType.Female
                result = femaleSalutation
            Case Enums.GenderType.MaleFemale
                result = unisexSalutation
        End Select

        Return result
    End Function

    Shared Function GetSalutation(ByVal lang As Enums.Language, ByVal gender As Enums.GenderType) As String
        Dim unisexSalutation As String = "Mr./Mrs."
        Dim maleSalutation As String = "Mr."
        Dim femaleSalutation As String = "Mrs."

        Select Case lang
            Case Enums.Language.German
                unisexSalutation = "Herr/Frau"
                maleSalutation = "Herr"
                femaleSalutation = "Frau"
            Case Enums.Language.French
                unisexSalutation = "M./Mme."
                maleSalutation = "M."
                femaleSalutation = "Mme."
        End Select

        Dim result As String = ""
        Select Case gender
            Case Enums.GenderType.MaleFemale
                result = unisexSalutation
            Case Enums.GenderType.Male
                result = maleSalutation
            Case Enums.GenderType.Female
                result = femaleSalutation
        End Select

        Return result
    End Function


    ''' <summary>
    ''' Every format puts lastname before firstname. The short format keeps only the first letter of
    ''' firstname, giving "F. lastname"; an empty firstname gives ". lastname".
    ''' </summary>
    Shared Function GetNameString(ByVal language As String, ByVal gender As Enums.GenderType, ByVal firstname As String, ByVal lastname As String, ByVal nameFormat As Enums.NameFormatType) As String
        Dim result As String = ""
        Dim salutation As String = ""

        Select Case nameFormat
            Case Enums.NameFormatType.firstname_lastname
                result = [String].Format("{0} {1}", lastname, firstname)
            Case Enums.NameFormatType.salutation_firstname_lastname
                salutation = GetSalutation(language, gender)
                result = [String].Format("{0} {1} {2}", salutation, lastname, firstname)
            Case Enums.NameFormatType.firstname_lastname_short
                If firstname > "" Then firstname = firstname.Substring(0, 1)
                result = [String].Format("{1}. {0}", lastname, firstname)
        End Select

        Return result
    End Function
#End Region

#Region "AgentRightTest"
    ''' <summary>
    ''' checks if the visiting agent has a right to visible/accessible content on given Page
    ''' </summary>
    ''' <param name="agentIsSuperAdmin"></param>
    ''' <param name="agentRights"></param>
    ''' <param name="alertText"></param>
    ''' <param name="rightIndex"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Shared Function AgentHasRight(ByVal agentIsSuperAdmin As Boolean, ByVal agentRights As ArrayList, ByVal alertText As String, ByVal rightIndex As Integer _
                                  , Optional ByVal moreCondition As Boolean = True) As Boolean
        ' rightIndex is boxed as an Integer and Contains compares with Equals, so agentRights must
        ' hold Integer items; a String "5" or a Long 5 never matches. Lists built by
        ' StringToArrayList with GetType(Int32) meet this rule. moreCondition is ANDed last, so a
        ' false value denies even a superadmin.
        Dim result As Boolean = False
        result = agentIsSuperAdmin
        result = result Or agentRights.Contains(rightIndex)
        'result is true initially if the visiting agent is a superadmin
        'or already has the right on the PAGE with given ID
        'if edit of a content can only be done, if a certain condition is given,
        ' AND the already has a right on the PAGE, then the 3rd optional paramter MORECONDITION is used

        result = result And moreCondition

        If Not result Then
            ' The current handler must be a Page, so this only works inside a page request.
            ' agentRights must not be Nothing, or the Contains call above throws.
            Dim currentPage As Page = HttpContext.Current.Handler   'just grab page as object from context with no double prefix of namespace here
            For Each ctrl As Control In currentPage.Controls
                ' Only top-level controls are switched off; their children are hidden with them
                ' because an invisible control does not render its children.
                ctrl.Visible = False
            Next
            If alertText > "" Then Scripts.RegStartupScript(alertText, "")
        End If

        Return result
    End Function
#End Region

#Region "Captcha"
    Shared Sub Captcha(ByVal code As String, ByVal CanvasWidth As Integer, ByVal CanvasHeight As Integer, ByVal FontSize As Integer, ByVal CanvasBgColor As Color)
        Dim cnvs As Bitmap = New Bitmap(CanvasWidth, CanvasHeight, System.Drawing.Imaging.PixelFormat.Format24bppRgb)
        Dim gra As Graphics = Graphics.FromImage(cnvs)
        Dim fnt As New Font("Arial", FontSize, FontStyle.Bold, GraphicsUnit.Pixel)

        ' Banen af grå-toner
        gra.FillRectangle(New SolidBrush(CanvasBgColor), 0, 0, CanvasWidth, CanvasHeight)

        gra.DrawImage(cnvs, 0, 0, CanvasWidth, CanvasHeight)

        If code > "" Then
            Dim x As Integer = -10
            Dim y As Integer
            ' Characters are drawn lower-case, so the code must be compared without regard to
            ' case.
            code = code.ToLower
            Dim codearr() As Char = code.ToCharArray
            For Each ch As Char In codearr
                ' Alpha is 81..100 of 255, so every character is partly transparent over the
                ' background.
                Dim brush As New SolidBrush(Color.FromArgb(RandomiseInteger(80, 20), RandomiseColor))
                ' Each character starts 7 to 14 pixels right of the previous one, and the first
                ' starts at -3..4. Width must allow about 14 pixels per character.
                x = RandomiseInteger(x + 6, 8)
                y = RandomiseInteger(-2, 6)
                gra.DrawString(ch, fnt, brush, x, y)
            Next
        End If

        ' The image replaces whatever was buffered in the response. The caller has to make sure
        ' nothing is written after it.
        With HttpContext.Current.Response
            .Clear()
            .ContentType = "image/jpeg"
            cnvs.Save(.OutputStream, System.Drawing.Imaging.ImageFormat.Jpeg)
        End With
        cnvs.Dispose()
    End Sub

    Shared Sub Captcha(ByVal code As String, ByVal width As Integer, ByVal height As Integer, ByVal fontSize As Single)
        ' This overload passes height plus 20 to Captcha2, while the overload below passes height
        ' unchanged.
        Dim captchaImage As New Captcha2(code, width, height + 20, "Arial", fontSize)

        With HttpContext.Current.Response
            .Clear()
            .ContentType = "image/jpeg"

            captchaImage.Image.Save(.OutputStream, System.Drawing.Imaging.ImageFormat.Jpeg)
        End With

        captchaImage.Dispose()
    End Sub

    Shared Sub Captcha(ByVal code As String, ByVal width As Integer, ByVal height As Integer, ByVal fontSize As Single, ByVal bgColor As Color, ByVal bgNoiseColor As Color, ByVal textColor As Color, ByVal textNoiseColor As Color)
        Dim captchaImage As New Captcha2(code, width, height, "Arial", fontSize, bgColor, bgNoiseColor, textColor, textNoiseColor)

        With HttpContext.Current.Response
            .Clear()
            .ContentType = "image/jpeg"

            captchaImage.Image.Save(.OutputStream, System.Drawing.Imaging.ImageFormat.Jpeg)
        End With

        captchaImage.Dispose()
    End Sub

#End Region

#Region "Format Date by culture info"
    Shared Function FormatDate(ByVal inDate As DateTime, ByVal appendTime As Boolean) As String
        Return FormatDate(inDate, "deu", appendTime)
    End Function

    Shared Function FormatDate(ByVal inDate As DateTime, ByVal language As String, ByVal appendTime As Boolean) As String
        Dim result As String = ""
        ' inDate = Nothing compares against Date.MinValue, so an unset date gives "". Any date in
        ' 1899 shows as "---", not just the sentinel day.
        If inDate = Nothing Or IsDBNull(inDate) Then
            result = ""
        ElseIf inDate.Year = 1899 Then
            result = "---"
        Else
            Dim localeString As String = "en-US"
            Select Case language
                Case "deu"
                    localeString = "de-DE"
                Case "fra"
                    localeString = "fr-FR"
                Case "ita"
                    localeString = "it-IT"
            End Select
            ' The empty format is the general pattern, short date followed by long time. The date
            ' part comes before the first space, so splitting on " " drops the time. Language
            ' codes not listed use en-US.
            result = inDate.ToString("", New System.Globalization.CultureInfo(localeString))
            If appendTime = False Then result = Split(result, " ")(0)
        End If

        Return result
    End Function

#End Region

#Region "Get Processor/OS/Network InfoID"
    Shared Function GetCPUID() As ArrayList
        Dim mos As System.Management.ManagementClass
        Dim result As New ArrayList
        ' Without WMI (Mono) no processor id can be read: the list stays empty, as when every processor fails.
        Try
            mos = New System.Management.ManagementClass("Win32_Processor")   'Win32_OperatingSystem
        Catch
            Return result
        End Try
        For Each mo As System.Management.ManagementObject In mos.GetInstances()
            Try
                Dim ProcessorId As String = CStr(mo("ProcessorId"))   'UniqueId
                If IsNumeric(ProcessorId) = False OrElse CInt(ProcessorId) = 0 Then
                    ' Duplicate ids are kept once, and an error on one processor only skips that
                    ' processor.
                    If result.Contains(ProcessorId) = False Then
                        result.Add(ProcessorId)
                    End If
                End If
            Catch
            End Try
            mo.Dispose()
        Next
        mos.Dispose()
        mos = Nothing

        Return result
    End Function

    Shared Function GetCPUInfo() As ArrayList
        Dim theInfos() As String = {"AddressWidth", "Architecture", "Availability", "Caption", _
        "ConfigManagerErrorCode", "ConfigManagerUserConfig", _
        "CpuStatus", "CreationClassName", "CurrentClockSpeed", _
        "CurrentVoltage", "DataWidth", "Description", "DeviceID", _
        "ErrorCleared", "ErrorDescription", "ExtClock", "Family", _
        "InstallDate", "L2CacheSize", "L2CacheSpeed", _
        "L3CacheSize", "L3CacheSpeed", "LastErrorCode", "Level", _
        "LoadPercentage", "Manufacturer", "MaxClockSpeed", _
        "Name", "NumberOfCores", "NumberOfLogicalProcessors", _
        "OtherFamilyDescription", "PNPDeviceID", _
        "PowerManagementCapabilities", "PowerManagementSupported", _
        "ProcessorId", "ProcessorType", "Revision", "Role", _
        "SocketDesignation", "Status", "StatusInfo", "Stepping", _
        "SystemCreationClassName", "SystemName", "UniqueId", _
        "UpgradeMethod", "Version", "VoltageCaps"}

        Dim result As New ArrayList
        Dim mos As New System.Management.ManagementClass("Win32_Processor")
        For Each mo As System.Management.ManagementObject In mos.GetInstances()
            For Each info As String In theInfos
                Try
                    Dim value As String = CStr(mo(info))
                    If IsNumeric(value) = False OrElse CInt(value) = 0 Then
                        ' Each entry is an HTML fragment "Name: <b>value</b>" meant to be rendered
                        ' as markup.
                        result.Add(String.Format("{0}: <b>{1}</b>", info, value))
                    End If
                Catch
                End Try
                mo.Dispose()
            Next
        Next
        mos.Dispose()
        mos = Nothing

        Return result
    End Function
#End Region

#Region "EnumGetString"
    Shared Function EnumGetName(ByVal enumType As Type, ByVal value As Object) As String
        ' Returns Nothing when value is not defined in enumType.
        Return System.Enum.GetName(enumType, value)
    End Function
#End Region

#Region "BrowserSupported"
    ''' <summary>
    ''' not supported in 02/2010: Opera  mini version, opera verison smaller than 9, Browsers No IE like Safari/Chrome
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Shared Function IsSupportedBrowser() As Boolean
        Dim alertText As String = ""
        Dim browserSpecs As System.Web.HttpBrowserCapabilities = HttpContext.Current.Request.Browser
        Dim browserName As String = browserSpecs.Browser.ToLower
        Dim browserMajorVersionString As String = CStr(browserSpecs.MajorVersion)
        Dim browserMajorVersion As Double = 0.0R
        Try
            ' MajorVersion is an Integer, so its text has no separator that StringToDouble could
            ' alter.
            browserMajorVersion = Common.StringToDouble(browserMajorVersionString)
        Catch
        End Try

        'now we can do checks against browser type and its major version
        'IE version below 7 | Mozilla version below 2 | Opera version below 9

        alertText = ""
        If browserName = "ie" Then
            If browserMajorVersion < 7.0R Then
                alertText = "You are using an older verison of Microsoft Internet Explorer,"
                ' VB does not interpret "\n" or "\t"; the backslash and letter stay in the text as
                ' two characters.
                alertText &= "\nsome contents could not be displayed correctly."
                alertText &= "\nTo avoid compatibility problems please use IE7 or above."
            End If
        ElseIf browserName = "firefox" Then
            If browserMajorVersion < 2.0R Then
                alertText = "You are using an older verison of Firefox,"
                alertText &= "\nsome contents could not be displayed correctly."
                alertText &= "\nTo avoid compatibility problems please use Firefox 2 or above."
            End If
        ElseIf browserName = "opera" Then
            If browserMajorVersion < 9.0R Then
                alertText = "You are using an older verison of Opera,"
                alertText &= "\nsome contents could not be displayed correctly."
                alertText &= "\nTo avoid compatibility problems please use Opera 9 or above."
            End If
        ElseIf browserName = "applemac-safari" Then
            If browserMajorVersion < 5.0R Then
                alertText = "You are using an older verison of Safari,"
                alertText &= "\nsome contents could not be displayed correctly."
                alertText &= "\nTo avoid compatibility problems please use Safari 5 or above."
            End If
        Else
            ' Any browser name other than the four above counts as unsupported and returns False.
            alertText = "You are using a not supported browser!"
            alertText &= "\nTo avoid compatibility problems please use one of following browsers:"
            alertText &= "\n\t- Microsoft Internet Explorer 7 or later version"
            alertText &= "\n\t- Firefox 2 or later version"
            alertText &= "\n\t- Opera 9 or later version"
            alertText &= "\n\t- Safari 5 or later version"
        End If

        If alertText > "" Then
            Scripts.SetAlert(alertText)
            Return False
        End If

        Return True
    End Function
#End Region

#Region "Returns complete BaseURl"
    Shared Function GetBaseURL(ByVal appendString As String) As String
        Dim _result As String
        With HttpContext.Current.Request
            ' Get BaseURL of Currently used Application
            Dim host As String = .ServerVariables("HTTP_HOST")
            Dim xfh As String = .ServerVariables("HTTP_X_FORWARDED_HOST") ' HostProxy
            Dim fullURL As String = .Url.AbsoluteUri
            Dim appRel As String = .AppRelativeCurrentExecutionFilePath

            ' Make base URL
            _result = Replace(fullURL, Replace(appRel, "~/", ""), "")

            If xfh > "" Then
                ' Only the first occurrence of the host is replaced with the forwarded host, so a
                ' host name that appears again later in the URL is kept.
                _result = Replace(_result, host, xfh, 1, 1)
            End If
            ' sorgt dafuer, dass die base url und query string getrennt werden
            If _result.IndexOf("?") > 0 Then
                _result = _result.Substring(0, _result.IndexOf("?"))
            End If

            _result &= appendString
        End With

        Return _result
    End Function
#End Region

#Region "GetFileSize"
    Shared Function GetFileSize(ByVal fileSize As Double, ByVal noWrap As Boolean) As String
        'geht bis size: EB-Exabyte
        Dim i As Integer
        Dim d As Double = fileSize
        Dim arrSize() As String = {"{0} bytes", "{0} KB", "{0} MB", "{0} GB", "{0} TB", "{0} PB", "{0} EB"}
        i = 0
        While i < arrSize.Length AndAlso d >= 1024
            ' Each step divides by 1024 and rounds to two decimals. Example: 1536 gives
            ' CInt(150)/100 = 1.5, so "1.5 KB" with the culture's decimal separator; 1048576 gives
            ' "1 MB".
            d = CInt(100 * d / 1024) / 100
            i = i + 1
        End While

        Dim _fileSizeString As String = String.Format(arrSize(i), d)
        If noWrap Then
            ' The &nbsp; keeps number and unit on one line when the text is rendered as HTML.
            _fileSizeString = Replace(_fileSizeString, " ", "&nbsp;")
        End If

        Return _fileSizeString
    End Function
#End Region

End Class
