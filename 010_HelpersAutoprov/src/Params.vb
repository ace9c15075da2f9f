' Builds and edits provisioning parameter strings, which are name=value entries split by
' PARAM_DELIMITER or by new lines, plus one \SkipList entry whose own name=value entries are
' joined by PARAM_SPLIT. getParams picks the source strings and passes each through
' GetCleanParams, which puts one entry per delimiter and fills in %variables%. OverwriteParams
' then merges two lists, with the newer one winning and the skip lists combined by ConcatSkipList.
' ReorderAndConcatSkipList finally moves the skip list to the front and extends it from enabled
' XML parameter groups read by GetXmlParams. GetParamsArray is the shared parser that splits
' strings into STRUCT_PARAM pairs for the lookup, setter and merge methods.
Imports HelpersAutoprov.AutoprovConsts
Imports System.Text
Imports System.Web
Imports HelpersBrileVia

''' <summary>
''' All members are Shared and no fields are declared, so no state is kept between calls; every
''' method works only on the strings passed in and on the data sources it reads.
''' </summary>
Public Class Params

#Region "Constants"
    ''' <summary>
    ''' Default values for params in case they are not found in image/OrgProv params
    ''' </summary>
    ''' <remarks>
    ''' This will be used in the GetDefaultValue sub
    ''' in order to avoid using constants and make
    ''' the code more readable
    ''' </remarks>
    Public Class DefaultValues
        ''' <summary>
        ''' Each constant has the same name as a member of the Parameter enum, so a default can be
        ''' paired with the path that GetParamString builds for that member.
        ''' </summary>
        Public Const OutlookPlugin__MaxVersion As Integer = 12
        Public Const OutlookPlugin__IsLicensed As Integer = 0
        Public Const Tapi__Enabled As Integer = 0
        Public Const P2PEncryption__Enabled As Integer = 0
        Public Const DesktopSharing__Enabled As Integer = 0

        Public Const System__Codecs__1080 As Integer = 0
        Public Const System__Codecs__1080LicenseCount As Integer = 2
        Public Const System__Videocodecs__1001 As Integer = 0
        Public Const System__Videocodecs__1002 As Integer = 0
    End Class
#End Region

#Region "Enums"
    ''' <summary>
    ''' GetParamString turns each member name into a parameter path by replacing every double
    ''' underscore with a backslash and adding a leading backslash, so Tapi__Enabled becomes
    ''' \Tapi\Enabled; NotSet has no matching default.
    ''' </summary>
    Public Enum Parameter
        NotSet
        OutlookPlugin__MaxVersion
        OutlookPlugin__IsLicensed
        Tapi__Enabled
        P2PEncryption__Enabled
        DesktopSharing__Enabled
        System__Codecs__1080
        System__Codecs__1080LicenseCount
        System__Videocodecs__1001
        System__Videocodecs__1002
    End Enum

    ''' <summary>
    ''' NewLine is an alias with the same value as LineBreak, and tNinjaWebProtocol is an alias of
    ''' ParamsSeparator, so comparisons cannot tell the aliases apart; GetParamValue and
    ''' SetParamValue map ParamsSeparator to PARAM_DELIMITER and every other value to
    ''' Environment.NewLine.
    ''' </summary>
    Public Enum paramsListDelimiter
        ParamsSeparator
        LineBreak
        NewLine = LineBreak
        tNinjaWebProtocol = ParamsSeparator
    End Enum
#End Region

#Region "Struct"
    ''' <summary>
    ''' Being a structure, each item read from an ArrayList by For Each is a copy, so changing a
    ''' field of the loop variable, as SetParamValue does, leaves the list unchanged.
    ''' </summary>
    Public Structure STRUCT_PARAM
        Dim paramName As String
        Dim paramValue As String

        Public Sub New(ByVal inParamName As String, ByVal inParamValue As String)
            paramName = inParamName
            paramValue = inParamValue
        End Sub
    End Structure
#End Region

#Region "Get params (and its elements) from different sources"
    ''' <summary>
    ''' Precedence: editorParams is the base and [params] overrides it entry by entry; [params]
    ''' alone is used when editorParams is empty; errorParams is used only when both are empty. For
    ''' example, editor "\A=1" with params "\A=2" gives "\A=2". Whatever is chosen then passes
    ''' through ReorderAndConcatSkipList, so empty input in all three yields "".
    ''' </summary>
    Public Shared Function getParams(ByVal editorParams As String, ByVal [params] As String, ByVal errorParams As String) As String

        Dim finalParams As String = ""

        If editorParams = "" And [params] = "" Then
            If errorParams > "" Then
                finalParams = GetCleanParams(errorParams)
            End If

        Else
            If editorParams = "" Then
                finalParams = GetCleanParams([params])
            Else
                finalParams = GetCleanParams(editorParams)

                If [params] <> "" Then
                    finalParams = OverwriteParams(finalParams, GetCleanParams([params]))
                End If
            End If
        End If

        finalParams = ReorderAndConcatSkipList(finalParams)

        Return finalParams
    End Function

    ''' <summary>
    ''' Convert the params string to the Autoprov Params format
    ''' </summary>
    ''' <param name="inParams">Parameters to re-format</param>
    ''' <returns>The cleaned params string</returns>
    ''' <remarks>
    ''' Replace new lines with "|" character
    ''' Replace variables in the params
    ''' </remarks>
    Public Shared Function GetCleanParams(ByRef inParams As String, Optional ByVal isGroupParam As Boolean = False) As String
        inParams = Replace(inParams, PARAM_SPLIT, PARAM_SPLIT)
        'If the inParams comes with double character "::" and "line break" in the middle, remove them
        inParams = Replace(inParams, PARAM_SPLIT & Environment.NewLine, PARAM_SPLIT)
        'Replace the inParams separator (|) to a non interpretable character: #
        inParams = Replace(inParams, PARAM_DELIMITER, "#")

        Dim cleanParams As ArrayList
        ' Input is expected one entry per line; any PARAM_DELIMITER already in the text has been
        ' turned into "#" above, so it no longer splits entries. Only lines that are neither ""
        ' nor a single space are counted.
        Dim arrParams() As String = Split(inParams, Environment.NewLine)
        Dim lineCount As Integer
        For Each arrParam As String In arrParams
            If arrParam <> "" And arrParam <> " " Then
                lineCount += 1
            End If
        Next

        ' With a single non-blank line, entries written on one line separated by spaces are split,
        ' so "\A=1 \B=2" becomes the two lines "\A=1" and "\B=2".
        If lineCount = 1 Then
            inParams = Replace(inParams, " \", Environment.NewLine & "\")
        End If

        cleanParams = New ArrayList

        'replace line break to params delimiter
        'Each Line: We must decrypt every line as this could contain variables
        For Each line As String In Split(inParams, Environment.NewLine)
            ' Empty lines and lines beginning with ";" are dropped. A line holding only a space
            ' still passes this test.
            If line > "" AndAlso Not line.StartsWith(";") Then
                ReplaceParamsVariables(line)
                cleanParams.Add(line)
            End If
        Next

        Return Common.ArrayToString(cleanParams, PARAM_DELIMITER)
    End Function

    ''' <summary>
    ''' Retrieve the value of the paramName in the params passed as argument
    ''' </summary>
    ''' <param name="params">List of params from which to extract the value</param>
    ''' <param name="paramName">Param name to get its value</param>
    ''' <returns>The value found in the params string for that param. Otherwise ""</returns>
    ''' <remarks></remarks>
    Public Shared Function GetParamValue(ByVal [params] As String, ByVal paramName As String, Optional ByVal delimiter As paramsListDelimiter = paramsListDelimiter.NewLine) As String
        Dim paramSeparator As String = Environment.NewLine
        If delimiter = paramsListDelimiter.ParamsSeparator Then
            paramSeparator = PARAM_DELIMITER
        End If

        For Each curParam As STRUCT_PARAM In GetParamsArray([params], paramSeparator)
            If curParam.paramName = paramName Then
                Return curParam.paramValue
            End If
        Next

        Return ""
    End Function

    ''' <summary>
    ''' The caller's StringBuilder is replaced by a new instance built from the parsed entries, so
    ''' entries without "=" or starting with ";" are dropped. Every entry named paramName gets the
    ''' new value, duplicates included. Each entry, the last one too, ends with the separator. When
    ''' no entry matches, one is appended only if forceAddParam is set.
    ''' </summary>
    Public Shared Sub SetParamValue(ByRef [params] As StringBuilder, ByVal paramName As String, ByVal paramValue As String, ByVal forceAddParam As Boolean, ByVal delimiter As paramsListDelimiter)
        Dim paramSeparator As String = Environment.NewLine
        If delimiter = paramsListDelimiter.ParamsSeparator Then
            paramSeparator = PARAM_DELIMITER
        End If
        Dim paramAdded As Boolean = False
        Dim paramsStr As String = [params].ToString

        [params] = New StringBuilder
        For Each curParam As STRUCT_PARAM In GetParamsArray(paramsStr, paramSeparator)
            If curParam.paramName = paramName Then
                paramAdded = True
                [params].AppendFormat("{0}={1}{2}", curParam.paramName, paramValue, paramSeparator)
            Else
                ' Leading "=" characters are stripped from other values, so an entry "\A==x",
                ' parsed as name "\A" with value "=x", is written back as "\A=x".
                Do While curParam.paramValue > "" AndAlso curParam.paramValue.StartsWith("=")
                    curParam.paramValue = curParam.paramValue.Substring(1)
                Loop
                [params].AppendFormat("{0}={1}{2}", curParam.paramName, curParam.paramValue, paramSeparator)
            End If
        Next

        If Not paramAdded And forceAddParam Then
            [params].AppendFormat("{0}={1}{2}", paramName, paramValue, paramSeparator)
        End If
    End Sub

    ''' <summary>
    ''' Accepts the skip list with or without its "\SkipList=" prefix and rewrites skipParams ByRef.
    ''' The result always starts with "\SkipList=" and ends each entry with PARAM_SPLIT. For example
    ''' "\SkipList=A=NEVER" with A set to ALWAYS becomes "\SkipList=A=ALWAYS" followed by
    ''' PARAM_SPLIT.
    ''' </summary>
    Public Shared Sub SetSkipValue(ByRef skipParams As String, ByVal skipParamName As String, ByVal skipParamValue As String, ByVal forceAddParam As Boolean)
        Dim paramAdded As Boolean = False
        Dim outParams As New StringBuilder
        outParams.Append("\SkipList=")

        If skipParams > "" AndAlso skipParams.StartsWith("\SkipList") Then
            ' Skips the prefix plus one more character, which is taken to be the "=" after
            ' \SkipList.
            skipParams = skipParams.Substring("\SkipList".Length + 1)
        End If

        For Each curParam As STRUCT_PARAM In GetParamsArray(skipParams, PARAM_SPLIT)
            If curParam.paramName = skipParamName Then
                paramAdded = True
                outParams.AppendFormat("{0}={1}{2}", curParam.paramName, skipParamValue, PARAM_SPLIT)
            Else
                outParams.AppendFormat("{0}={1}{2}", curParam.paramName, curParam.paramValue, PARAM_SPLIT)
            End If
        Next

        If Not paramAdded And forceAddParam Then
            outParams.AppendFormat("{0}={1}{2}", skipParamName, skipParamValue, PARAM_SPLIT)
        End If
        skipParams = outParams.ToString
    End Sub
#End Region

#Region "Functions for dealing with params and skip lists"

    ''' <summary>
    ''' Looks for %Name% for each member of paramsVariables, but only AutoprovURL is substituted:
    ''' every occurrence is replaced with the autoprovURL of the license held in application state.
    ''' Outside an HTTP request the placeholder is left as it is. Exit For stops the search after
    ''' that case, so no further variables are checked in this line.
    ''' </summary>
    Private Shared Sub ReplaceParamsVariables(ByRef inParam As String)
        For Each typeOfVariable As AutoprovConsts.paramsVariables In System.Enum.GetValues(GetType(AutoprovConsts.paramsVariables))
            Dim variableName As String = String.Format("%{0}%", System.Enum.GetName(GetType(AutoprovConsts.paramsVariables), typeOfVariable))
            If inParam.IndexOf(variableName) > -1 Then

                Select Case typeOfVariable

                    Case AutoprovConsts.paramsVariables.AutoprovURL
                        If Not HttpContext.Current Is Nothing Then
                            Dim currentLic As XLicense.Lic = HttpContext.Current.Application.Item("Application_License")
                            inParam = Replace(inParam, variableName, currentLic.autoprovURL)
                        End If
                        Exit For

                End Select

            End If
        Next
    End Sub

    ''' <summary>
    ''' Overwrite the origParams with each param found on newParams
    ''' </summary>
    ''' <param name="origParams"></param>
    ''' <param name="newParams"></param>
    ''' <returns>The provision string parames updated, i.e. with 
    ''' only those params set in newParams corresponding to origParams</returns>
    ''' <remarks></remarks>
    Public Shared Function OverwriteParams(ByVal origParams As String, ByVal newParams As String) As String
        Dim curSkipList As String = ""
        Dim newSkipList As String = ""
        Dim finalParams As New ArrayList
        Dim newParamsList As ArrayList
        Dim origParamsList As ArrayList

        origParamsList = GetParamsArray(origParams, PARAM_DELIMITER)
        newParamsList = GetParamsArray(newParams, PARAM_DELIMITER)

        ' When a list holds more than one \SkipList entry, the last one wins. Duplicate names in
        ' newParams are all kept.
        For Each curParam As STRUCT_PARAM In newParamsList
            If curParam.paramName = "\SkipList" Then
                newSkipList = curParam.paramValue
            Else
                finalParams.Add(curParam)
            End If
        Next
        For Each curParam As STRUCT_PARAM In origParamsList
            Dim isFound As Boolean = False
            If curParam.paramName = "\SkipList" Then
                curSkipList = curParam.paramValue
            Else
                ' finalParams grows as original entries are added, so a second original entry with
                ' an already-used name is dropped and the first one stays.
                For Each newFinalParam As STRUCT_PARAM In finalParams
                    If curParam.paramName = newFinalParam.paramName Then
                        isFound = True
                    End If
                Next
                If Not isFound Then finalParams.Add(curParam)
            End If
        Next

        Dim finalParamsStr As New StringBuilder

        ' The merged skip list from ConcatSkipList is written first, and only when at least one
        ' side had one.
        If curSkipList > "" Or newSkipList > "" Then
            Dim finalSkipList As String = ConcatSkipList(curSkipList, newSkipList)
            finalParamsStr.AppendFormat("{0}{1}", finalSkipList, PARAM_DELIMITER)
        End If

        For Each curParam As STRUCT_PARAM In finalParams
            finalParamsStr.AppendFormat("{0}={1}{2}", curParam.paramName, curParam.paramValue, PARAM_DELIMITER)
        Next

        Return finalParamsStr.ToString
    End Function

    ''' <summary>
    ''' Process the [params]/[errorParams] string passed as arguments, returning a List
    ''' of STRUCT_PARAM structures with the name and value for each param in the list.
    ''' </summary>
    ''' <param name="inParams">[params] string to process</param>
    ''' <returns>List of params with the structure STRUCT_PARAM that include the paramName and paramValue of the param</returns>
    ''' <remarks></remarks>
    Public Shared Function GetParamsArray(ByVal inParams As String, ByVal delimiter As String) As ArrayList
        Dim paramsList As New ArrayList

        ' Entries are kept only if they are non-empty, contain "=" and do not start with ";".
        For Each param As String In Common.StringToArrayList(inParams, delimiter, GetType(String))
            If param > "" AndAlso (param.IndexOf("=") > -1 And Not param.StartsWith(";")) Then
                'We process the param searching for the first "=" as otherwise we lost the value for params with values that are urls for instance
                If param.StartsWith("\SkipList") Then
                    ' The \SkipList value is everything after "\SkipList" and one more character,
                    ' so "\SkipList=A=NEVER" gives "A=NEVER". Any entry that merely starts with
                    ' "\SkipList" is treated the same way.
                    paramsList.Add(New STRUCT_PARAM("\SkipList", Right(param, param.Length - "\SkipList".Length - 1)))
                Else
                    Dim paramName As String = Left(param, param.IndexOf("="))
                    Dim paramValue As String = Right(param, param.Length - param.IndexOf("=") - 1)
                    paramsList.Add(New STRUCT_PARAM(paramName, paramValue))
                End If
            End If
        Next

        Return paramsList
    End Function

    ''' <summary>
    ''' Empty input returns "". Otherwise the skip list is extended with XML entries not already
    ''' mentioned. DEFAULTVALUE entries are turned into NEVER, and the XML values for those names
    ''' are added to the params. The skip list is then placed first.
    ''' </summary>
    Public Shared Function ReorderAndConcatSkipList(ByVal [params] As String) As String
        Dim finalParams As String = ""

        If [params] > "" Then
            Dim finalParamsStr As New StringBuilder
            Dim curXmlParams As ArrayList = GetXmlParams()
            Dim skipListValue As String = ""

            Dim paramsList As ArrayList = GetParamsArray([params], PARAM_DELIMITER)

            For Each param As STRUCT_PARAM In paramsList
                If param.paramName = "\SkipList" Then
                    skipListValue = param.paramValue
                Else
                    finalParamsStr.AppendFormat("{0}={1}{2}", param.paramName, param.paramValue, PARAM_DELIMITER)
                End If
            Next

            ' The full [params] string is passed, so names already named anywhere in it, including
            ' inside the skip list, are not added again as ALWAYS.
            Dim strSkipList As String = AddSkipListFromXML([params], skipListValue, curXmlParams)

            If strSkipList = "" Then
                finalParams = finalParamsStr.ToString
            Else
                Dim skipListValues As New ArrayList
                Dim reorderedParamsSkipList As New StringBuilder

                ' Each non-empty skip entry must contain "=", since its name and value are split
                ' at the first one.
                For Each skipListParam As String In Split(strSkipList, PARAM_SPLIT)
                    If skipListParam = "" Then Continue For
                    Dim paramName As String = Left(skipListParam, skipListParam.IndexOf("="))
                    Dim paramValue As String = Right(skipListParam, skipListParam.Length - skipListParam.IndexOf("=") - 1)

                    ' For example "\X=DEFAULTVALUE" is written as "\X=NEVER", and "\X" is
                    ' remembered so that its XML value is added to the params below.
                    If paramValue = "DEFAULTVALUE" Then
                        'If the value is DEFAULTVALUE: set the param to NEVER in the SkipList and mark it as requested to be included in the params 
                        skipListValues.Add(paramName)
                        reorderedParamsSkipList.AppendFormat("{0}={1}{2}", paramName, "NEVER", PARAM_SPLIT)
                    Else
                        reorderedParamsSkipList.AppendFormat("{0}{1}", skipListParam, PARAM_SPLIT)
                    End If
                Next

                ' The trailing PARAM_SPLIT is removed and the prefix is inserted once, giving
                ' "\SkipList=" followed by the joined entries and a final PARAM_DELIMITER.
                If reorderedParamsSkipList.Length > 0 Then
                    reorderedParamsSkipList.Remove(reorderedParamsSkipList.Length - PARAM_SPLIT.Length, PARAM_SPLIT.Length)
                    reorderedParamsSkipList.Insert(0, "\SkipList=", 1)
                    reorderedParamsSkipList.Append(PARAM_DELIMITER)
                End If

                Dim paramsToAdd As New StringBuilder
                If skipListValues.Count > 0 Then
                    For Each skipParam As STRUCT_PARAM In curXmlParams
                        If skipListValues.Contains(skipParam.paramName) Then
                            paramsToAdd.AppendFormat("{0}={1}{2}", skipParam.paramName, skipParam.paramValue, PARAM_DELIMITER)
                        End If
                    Next
                End If

                ' paramsToAdd is passed as the newer list, so XML values override same-named
                ' entries already present. Neither argument holds a skip list, so the skip list
                ' appears only once, at the front.
                finalParams = reorderedParamsSkipList.ToString & OverwriteParams(finalParamsStr.ToString, paramsToAdd.ToString)
            End If
        End If

        Return finalParams
    End Function

    Public Shared Function __________ReorderAndConcatSkipList_OLD(ByVal [params] As String) As String
        Dim finalParams As String = ""

        Dim finalParamsStr As New StringBuilder

        If [params] > "" Then
            Dim curXmlParams As ArrayList = GetXmlParams()
            Dim skipListValue As String = ""
            Dim skipListFound As Boolean = False

            Dim paramsList As ArrayList = GetParamsArray([params], PARAM_DELIMITER)

            For Each param As STRUCT_PARAM In paramsList
                If param.paramName = "\SkipList" Then
                    skipListValue = AddSkipListFromXML([params], param.paramValue, curXmlParams)
                    finalParamsStr.AppendFormat("{0}{1}{2}", "\SkipList", skipListValue, PARAM_DELIMITER)
                    skipListFound = True
                Else
                    finalParamsStr.AppendFormat("{0}={1}{2}", param.paramName, param.paramValue, PARAM_DELIMITER)
                End If
            Next

            'OVERHEAD TO BE ABLE TO REMOVE DEFAULT VALUES FROM SKIPLIST
            If skipListFound Then
                If skipListValue > "" AndAlso skipListValue.IndexOf("DEFAULTVALUE") > -1 Then
                    Dim reorderedParamsSkipList As New StringBuilder
                    Dim skipListValues As New ArrayList
                    For Each skipListParam As String In Split(skipListValue, PARAM_SPLIT)
                        Dim paramName As String = Left(skipListParam, skipListParam.IndexOf("="))
                        Dim paramValue As String = Right(skipListParam, skipListParam.Length - skipListParam.IndexOf("=") - 1)
                        If paramValue = "DEFAULTVALUE" Then
                            skipListValues.Add(paramName)
                        Else
                            reorderedParamsSkipList.AppendFormat("{0}{1}", skipListParam, PARAM_SPLIT)
                        End If
                    Next

                    If reorderedParamsSkipList.Length > 0 Then
                        reorderedParamsSkipList.Remove(reorderedParamsSkipList.Length - PARAM_SPLIT.Length, PARAM_SPLIT.Length)
                        reorderedParamsSkipList.Insert(0, "\SkipList", 1)
                        reorderedParamsSkipList.Append(PARAM_DELIMITER)
                    End If

                    Dim paramsToAdd As New StringBuilder
                    For Each skipParam As STRUCT_PARAM In curXmlParams
                        If skipListValues.Contains(skipParam.paramName) Then
                            paramsToAdd.AppendFormat("{0}={1}{2}", skipParam.paramName, skipParam.paramValue, PARAM_DELIMITER)
                        End If
                    Next

                    Dim reorderedParams As String = String.Format("{0}{1}", reorderedParamsSkipList, paramsToAdd)
                    finalParams = OverwriteParams(finalParamsStr.ToString, GetCleanParams(reorderedParams))
                End If
            Else
                skipListValue = String.Format("{0}{1}{2}", "\SkipList", AddSkipListFromXML([params], "", curXmlParams), PARAM_DELIMITER)
                finalParamsStr.Insert(0, skipListValue)
            End If
        End If

        finalParams = OverwriteParams(finalParamsStr.ToString, GetCleanParams([params]))

        Return finalParams
    End Function

    ''' <summary>
    ''' inParamName must include its trailing "=", since each entry's name is compared together with
    ''' the "=". With overwriteParam False, an existing entry keeps its value unless the value is
    ''' empty. For example "\A=" with "5" becomes "\A=5", while "\A=1" stays "\A=1". New lines
    ''' become delimiters, but entries are rejoined with "|".
    ''' </summary>
    Public Shared Sub serializeParams(ByRef [params] As String, ByVal inParamName As String, ByVal inParamValue As String, ByVal overwriteParam As Boolean, ByVal forceAddParam As Boolean)
        Dim newParams As New System.Text.StringBuilder
        [params] = Replace([params], Environment.NewLine, PARAM_DELIMITER)
        Dim arrParams As String() = Split([params], PARAM_DELIMITER)
        Dim paramAdded As Boolean = False
        For Each param As String In arrParams
            If param > "" Then
                Dim curParamName As String = ""
                ' Entries without "=" get an empty name, so they are copied through unchanged
                ' unless inParamName is also empty.
                If param.IndexOf("=") > -1 Then
                    curParamName = param.Substring(0, param.IndexOf("=")) & "="
                End If
                If curParamName <> inParamName Then
                    newParams.AppendFormat("{0}{1}", param, "|")
                Else
                    paramAdded = True
                    If overwriteParam Or param.Length = inParamName.Length Then
                        newParams.AppendFormat("{0}{1}{2}", param.Substring(0, inParamName.Length), inParamValue, "|")
                    Else
                        newParams.AppendFormat("{0}{1}", param, "|")
                    End If
                End If
            End If
        Next
        If forceAddParam And Not paramAdded Then newParams.AppendFormat("{0}{1}{2}", inParamName, inParamValue, "|")
        ' Drops the final "|". When nothing was written, [params] keeps only the new-line
        ' replacement done above.
        If newParams.ToString > "" Then
            [params] = Left(newParams.ToString, newParams.ToString.Length - 1)
        End If
    End Sub

    ''' <summary>
    ''' Update provision parameters string including XML params
    ''' </summary>
    ''' <remarks></remarks>
    Public Shared Function GetXmlParams() As ArrayList
        ' Only groups with enabled=1 are read, each in turn. Rows of types 1 to 5 give their
        ' "name=value" text as a pair. Rows of type 9 give a pair whose name slot holds the value
        ' text up to its first "=", and whose value slot holds the xwcg_param_Text column. When no
        ' groups are returned, the list is empty.
        Dim xmlParamsList As New ArrayList

        ' The integers become strings in the array, and the array fills placeholders {0} to {4} of
        ' the format as one argument list.
        Dim paramsType() As String = {1, 4, 2, 3, 5}
        Dim filter As String = String.Format("type={0} OR type={1} OR type={2} OR type={3} OR type={4}", paramsType)
        Dim filterSkipList As String = String.Format("type={0}", 9)

        Dim tGroups As DataTable = XmlParams.getGroups(False, "")
        If Not tGroups Is Nothing Then
            For Each groupRow As DataRow In tGroups.Select("enabled=1")
                Dim tParams As DataTable = XmlParams.getGroupParams(groupRow("groupId"))
                For Each row As DataRow In tParams.Select(filter)
                    Dim value As String = row("value")
                    If value > "" AndAlso value.IndexOf("=") > -1 Then
                        Dim paramName As String = Left(value, value.IndexOf("="))
                        Dim paramValue As String = Right(value, value.Length - value.IndexOf("=") - 1)
                        xmlParamsList.Add(New STRUCT_PARAM(paramName, paramValue))
                    End If
                Next
                For Each row As DataRow In tParams.Select(filterSkipList)
                    Dim value As String = row("value")
                    Dim paramName As String = row("xwcg_param_Text")
                    If value > "" AndAlso value.IndexOf("=") > -1 Then
                        value = Left(value, value.IndexOf("="))
                    End If
                    xmlParamsList.Add(New STRUCT_PARAM(value, paramName))
                Next
            Next
        End If

        Return xmlParamsList
    End Function

    ''' <summary>
    ''' Appends NAME=ALWAYS for each XML entry whose name occurs neither in the skip list built so
    ''' far nor anywhere in [params]. The search is by substring, so a name contained in a longer
    ''' one counts as present. For example, skipList "" with params "\A=1" and XML names "\A" and
    ''' "\B" gives "\B=ALWAYS".
    ''' </summary>
    Private Shared Function AddSkipListFromXML(ByVal [params] As String, ByVal skipList As String, ByVal xmlParams As ArrayList) As String
        Dim result As New System.Text.StringBuilder
        result.Append(skipList)
        For Each xmlParam As STRUCT_PARAM In xmlParams
            If result.ToString.IndexOf(xmlParam.paramName) < 0 And [params].IndexOf(xmlParam.paramName) < 0 Then
                result.AppendFormat("{0}{1}={2}", PARAM_SPLIT, xmlParam.paramName, "ALWAYS")
            End If
        Next
        ' When skipList starts empty, the first appended entry begins with PARAM_SPLIT, and that
        ' separator is removed here.
        If result.ToString.StartsWith(PARAM_SPLIT) Then
            result.Remove(0, PARAM_SPLIT.Length)
        End If

        Return result.ToString
    End Function

    ''' <summary>
    ''' Entries from newSkipList come first and win on matching names; original entries are appended
    ''' only if their name is absent. For example orig "A=NEVER" and "B=NEVER" with new "A=ALWAYS"
    ''' gives "\SkipList=A=ALWAYS", then PARAM_SPLIT, then "B=NEVER".
    ''' </summary>
    Public Shared Function ConcatSkipList(ByVal origSkipList As String, ByVal newSkipList As String) As String
        Dim origParams As ArrayList = GetParamsArray(origSkipList, PARAM_SPLIT)
        Dim newParams As ArrayList = GetParamsArray(newSkipList, PARAM_SPLIT)

        Dim found As Boolean
        For Each origParam As STRUCT_PARAM In origParams
            found = False
            For Each newParam As STRUCT_PARAM In newParams
                If origParam.paramName = newParam.paramName Then
                    found = True
                End If
            Next
            If Not found Then
                newParams.Add(origParam)
            End If
        Next

        Dim result As New StringBuilder
        result.Append("\SkipList=")
        For Each newParam As STRUCT_PARAM In newParams
            result.AppendFormat("{0}={1}{2}", newParam.paramName, newParam.paramValue, PARAM_SPLIT)
        Next
        ' Removes the separator written after the last entry, so the result has no trailing
        ' PARAM_SPLIT, unlike the output of SetSkipValue.
        result.Remove(result.ToString.LastIndexOf(PARAM_SPLIT), PARAM_SPLIT.Length)

        Return result.ToString
    End Function
#End Region

    ''' <summary>
    ''' For example System__Codecs__1080 becomes "\System\Codecs\1080", or "\System\Codecs\1080="
    ''' when appendEquals is set. That matches the names GetParamsArray returns, so the result can
    ''' be passed to GetParamValue.
    ''' </summary>
    Public Shared Function GetParamString(ByVal param As Parameter, ByVal appendEquals As Boolean) As String
        Dim strParam As String = System.Enum.GetName(GetType(Parameter), param)
        strParam = Replace(strParam, "__", "\")
        strParam = strParam.Insert(0, "\")
        If appendEquals Then strParam &= "="
        Return strParam
    End Function
End Class
