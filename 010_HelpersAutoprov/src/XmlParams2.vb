' Reads parameter, group, codec and list tables from the DataSet returned by
' XmlParamsReader.ReadTemplateXml and reshapes them for callers. Each public function re-reads
' that DataSet and returns Nothing, or an empty string, when the table it needs is missing. The
' getters filter rows on enabled=1, copy them into schema-only clones and add or rewrite columns.
' overwriteParams and its private parser merge text blocks of "name=value" lines.
Imports System
Imports System.Xml
Imports System.Web
Imports System.Text

Public Class XmlParams2

    Public Shared Function getParamValue(ByVal paramName As String) As String
        Dim retVal As String = ""

        Dim ds As DataSet = XmlParamsReader.ReadTemplateXml(False, "")
        If ds IsNot Nothing AndAlso ds.Tables.Contains("xwcg_param") Then

            ' The filter value>'' drops rows whose value is empty or null, so an enabled row with
            ' no text is never matched.
            Dim rows() As DataRow = ds.Tables("xwcg_param").Select("enabled=1 AND value>''")

            Dim row As DataRow
            For i As Integer = 0 To rows.Length - 1
                row = rows(i)

                ' Each value holds a whole "name=value" line and the match is a case-insensitive
                ' prefix of the name followed by "=". The first enabled row that matches wins.
                If CStr(row("value")).ToLower.StartsWith(paramName.ToLower & "=") Then
                    retVal = CStr(row("value"))
                    Exit For
                End If
            Next
        End If

        ' Only the part after the first "=" is returned, so "Timeout=30" yields "30" and "a=b=c"
        ' yields "b=c"; with no match the result stays "".
        If retVal > "" AndAlso retVal.IndexOf("=") > -1 Then retVal = retVal.Substring(retVal.IndexOf("=") + 1)
        Return retVal
    End Function


    Public Shared Function getRadios(ByRef err As String) As DataTable
        Dim retVal As DataTable = Nothing

        Dim ds As DataSet = XmlParamsReader.ReadTemplateXml(False, err)
        If ds IsNot Nothing AndAlso ds.Tables.Contains("xwcg_baseparams_radiobox") Then
            ' The err string is passed by reference to the reader, so anything it writes there
            ' reaches the caller.
            retVal = ds.Tables("xwcg_baseparams_radiobox")
        End If

        Return retVal
    End Function

    Public Shared Function getGroups(ByVal creatXmlIfNotFound As Boolean, ByRef err As String) As DataTable
        Dim retVal As DataTable = Nothing

        Dim ds As DataSet = XmlParamsReader.ReadTemplateXml(creatXmlIfNotFound, err)
        If ds IsNot Nothing AndAlso ds.Tables.Contains("xwcg_group") Then
            retVal = ds.Tables("xwcg_group")
        End If

        If retVal IsNot Nothing Then
            ' The column is added when absent so the loop below can always write "1" or "0" to
            ' every row.
            If Not retVal.Columns.Contains("isBrand") Then retVal.Columns.Add(New DataColumn("isBrand", GetType(String)))

            ' fix bag ca isBrand trebuia 1/0 iar in XML apare true/false
            For Each r As DataRow In retVal.Rows
                Try
                    If r("isBrand") = "1" Or CStr(r("isBrand")).ToLower = "true" Then
                        r("isBrand") = "1"
                    Else
                        r("isBrand") = "0"
                    End If
                Catch
                    ' Any value that fails the comparison or conversion above is stored as "0".
                    r("isBrand") = "0"
                End Try
            Next
        End If

        Return retVal
    End Function

    Public Shared Function getGroupParams(ByVal groupId As String) As DataTable
        Dim ds As DataSet

        Dim dt_xwcg_param As DataTable = Nothing
        Dim dt_xwcg_param_groupped As DataTable = Nothing

        ds = XmlParamsReader.ReadTemplateXml(False, "")
        If ds IsNot Nothing AndAlso ds.Tables.Contains("xwcg_param") Then
            dt_xwcg_param = ds.Tables("xwcg_param")
        End If

        Dim dt_groups As DataTable = getGroups(False, "")

        If dt_groups IsNot Nothing Then
            Dim groupIndex As Integer = -1
            For i As Integer = 0 To dt_groups.Rows.Count - 1
                ' The group's row position in the groups table, not its groupId, is what the param
                ' rows carry as xwcg_group_Id.
                If dt_groups.Rows(i)("groupId") = groupId Then
                    groupIndex = i
                    Exit For
                End If
            Next

            ' If groupId matched no group, groupIndex stays -1 and the filter below uses that
            ' value.
            If dt_xwcg_param IsNot Nothing Then

                'only the columns, not the data
                dt_xwcg_param_groupped = dt_xwcg_param.Clone

                'copy existing data of the group
                Dim rows() = dt_xwcg_param.Select(String.Format("xwcg_group_Id={0} AND enabled=1", groupIndex))
                Dim row As DataRow
                For i As Integer = 0 To rows.Length - 1
                    row = rows(i)
                    dt_xwcg_param_groupped.ImportRow(row)
                Next

                'this will set the order in the select ddl
                Dim myColumns() As String = {"enabled", "type", "value", "label", "xwcg_list"}

                ' Columns that already exist keep their place; only missing ones are appended, in
                ' the order of myColumns.
                For Each colName As String In myColumns
                    If Not dt_xwcg_param_groupped.Columns.Contains(colName) Then
                        Try
                            dt_xwcg_param_groupped.Columns.Add(New DataColumn(colName, GetType(System.String)))
                        Catch ex As Exception
                        End Try
                    End If
                Next

            End If
        End If

        Return dt_xwcg_param_groupped
    End Function

    Public Shared Function getAudioCodecs() As DataTable
        Dim retVal As DataTable = Nothing

        Dim ds As DataSet = XmlParamsReader.ReadTemplateXml(False, "")
        If ds IsNot Nothing AndAlso ds.Tables.Contains("xwcg_codec") Then
            Dim dtSource As DataTable = ds.Tables("xwcg_codec")
            retVal = dtSource.Clone

            ' Only enabled rows are copied, ordered by position, into a clone that has the
            ' source's columns but none of its rows.
            Dim rows() As DataRow = dtSource.Select("enabled=1", "position ASC")
            Dim row As DataRow
            For i As Integer = 0 To rows.Length - 1
                row = rows(i)
                retVal.ImportRow(row)
            Next
        End If

        Return retVal
    End Function

    Public Shared Function getVideoCodecs() As DataTable
        Dim retVal As DataTable = Nothing

        Dim ds As DataSet = XmlParamsReader.ReadTemplateXml(False, "")
        If ds IsNot Nothing AndAlso ds.Tables.Contains("xwcg_video_codec") Then
            Dim dtSource As DataTable = ds.Tables("xwcg_video_codec")
            retVal = dtSource.Clone

            ' Same filtering and ordering as the audio codecs, applied to the video codec table.
            Dim rows() As DataRow = dtSource.Select("enabled=1", "position ASC")
            Dim row As DataRow
            For i As Integer = 0 To rows.Length - 1
                row = rows(i)
                retVal.ImportRow(row)
            Next
        End If

        Return retVal
    End Function

    Public Shared Function getLists() As DataTable
        Dim ds As DataSet

        Dim retVal As DataTable = Nothing

        ds = XmlParamsReader.ReadTemplateXml(False, "")
        If ds IsNot Nothing AndAlso (ds.Tables.Contains("xwcg_list") And ds.Tables.Contains("list_item")) Then
            Dim listIds As New ArrayList

            For Each r As DataRow In ds.Tables("xwcg_list").Rows
                ' Each entry pairs a list id with its name so item rows can be relabelled below.
                listIds.Add(New String() {r("xwcg_list_Id"), r("name")})
            Next

            Dim dtItems As DataTable = ds.Tables("list_item")
            retVal = dtItems.Clone

            ' The type can be changed here only because the clone has no rows yet; it must become
            ' String before names are written into this column.
            retVal.Columns("xwcg_list_Id").DataType = GetType(System.String)

            For Each r As DataRow In dtItems.Rows
                ' replace the "xwcg_list_Id" with "name"
                Dim listName As String = ""
                ' No Exit For, so if several lists share an id the last one's name is used; with
                ' no match the name stays "".
                For Each aList() As String In listIds
                    If aList(0) = r("xwcg_list_Id") Then
                        listName = aList(1)
                    End If
                Next

                retVal.ImportRow(r)
                ' The row just imported is the last one, so its id is replaced by the list name.
                retVal.Rows(retVal.Rows.Count - 1)("xwcg_list_Id") = listName
            Next

        End If

        Return retVal
    End Function


    ''' <summary>
    ''' Names are compared case-sensitively. For orig "a=1", "b=2" and new "b=3", "c=4" the result
    ''' is "a=1", "b=3", "c=4", each followed by a newline.
    ''' </summary>
    Public Shared Function overwriteParams(ByVal origParams As String, ByVal newParams As String) As StringBuilder
        Dim paramsSeparator As String = Environment.NewLine

        Dim orig As ArrayList = paramsToArrayList(origParams, paramsSeparator)
        Dim nou As ArrayList = paramsToArrayList(newParams, paramsSeparator)

        Dim existingParams As New ArrayList

        For Each o() As String In orig
            For Each n() As String In nou
                ' The arrays held in orig are updated in place, so the new value shows up when
                ' orig is written out; if a name repeats in newParams, the last value wins.
                If o(0) = n(0) Then
                    o(1) = n(1)
                    existingParams.Add(n(0))
                End If
            Next
        Next

        For Each n() As String In nou
            ' Names from newParams that are not in origParams are appended after the original
            ' entries, in their own order.
            If Not existingParams.Contains(n(0)) Then orig.Add(n)
        Next

        Dim retVal As New StringBuilder
        For Each o() As String In orig
            retVal.AppendFormat("{0}={1}{2}", o(0), o(1), paramsSeparator)
        Next
        Return retVal
    End Function

    Private Shared Function paramsToArrayList(ByVal params As String, ByVal paramsSeparator As String) As ArrayList
        Dim retVal As New ArrayList

        ' Lines that are empty or have no "=" are dropped, so an empty input gives an empty list.
        For Each s As String In Split(params, paramsSeparator)
            If s > "" AndAlso s.IndexOf("=") > -1 Then
                Dim paramName As String = Left(s, s.IndexOf("="))
                ' The name ends at the first "=", so "x=1=2" splits into "x" and "1=2".
                Dim paramValue As String = Right(s, s.Length - paramName.Length - 1)

                retVal.Add(New String() {paramName, paramValue})
            End If
        Next

        Return retVal
    End Function
End Class
