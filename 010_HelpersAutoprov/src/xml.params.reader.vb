' Reads base_params.xml from the data folder into a DataSet and returns selected tables from it.
' XmlParamsReader can first refresh that file from the application's App_Data folder. Every
' XmlParams getter rereads the file and returns either a whole table or a filtered copy built with
' Clone and ImportRow. getGroupParams calls getGroups to turn a group id into the row position its
' parameter rows refer to.
Imports System.Data
Imports System.IO

Imports System.Web


Friend Class XmlParamsReader
    ''' <summary>
    ''' Never returns Nothing. A failed read leaves an empty DataSet and puts the exception message
    ''' in err, replacing any copy error set earlier. The refresh step needs an HttpContext and runs
    ''' only when createXmlIfNotFound is True.
    ''' </summary>
    Friend Shared Function ReadTemplateXml(createXmlIfNotFound As Boolean, ByRef err As String) As DataSet
        Dim xmlParamsPath As String = Path.Combine(INI.AppDataFolder, "base_params.xml")

        If createXmlIfNotFound Then
            Dim appPath As String = HttpContext.Current.Request.PhysicalApplicationPath
            Dim appParamsXmlFilePath As String = Path.Combine(appPath, "App_Data", "base_params.xml")
            Dim xmlParamsFi As New FileInfo(xmlParamsPath)
            Dim appParamsFi As New FileInfo(appParamsXmlFilePath)

            If appParamsFi.Exists Then
                ' The App_Data copy overwrites the data-folder file when that file is missing or
                ' has an older write time.
                If Not xmlParamsFi.Exists OrElse xmlParamsFi.LastWriteTime < appParamsFi.LastWriteTime Then
                    Try
                        File.Copy(appParamsXmlFilePath, xmlParamsPath, True)
                    Catch ex As Exception
                        err = String.Format("Cannot write file: {0}", xmlParamsPath)
                    End Try
                End If
            Else
                err = String.Format("File {0} does not exist!", xmlParamsPath)
            End If
        End If

        Dim ds As New DataSet
        Try
            ds.ReadXml(xmlParamsPath)
        Catch ex As Exception
            err = ex.Message
        End Try

        Return ds
    End Function
End Class
Public Class XmlParams
    ''' <summary>
    ''' Returns the radiobox table as read, without refreshing the file, or Nothing when the table
    ''' is absent.
    ''' </summary>
    Public Shared Function getRadios(ByRef err As String) As DataTable
        Dim result As DataTable = Nothing

        Dim ds As DataSet = XmlParamsReader.ReadTemplateXml(False, err)
        If Not ds Is Nothing AndAlso ds.Tables.Contains("xwcg_baseparams_radiobox") Then
            result = ds.Tables("xwcg_baseparams_radiobox")
        End If

        Return result
    End Function

    Public Shared Function getGroups(creatXmlIfNotFound As Boolean, ByRef err As String) As DataTable
        Dim result As DataTable = Nothing

        Dim ds As DataSet = XmlParamsReader.ReadTemplateXml(creatXmlIfNotFound, err)
        If Not ds Is Nothing AndAlso ds.Tables.Contains("xwcg_group") Then
            result = ds.Tables("xwcg_group")
        End If

        ' isBrand becomes "1" for "1" or any casing of "true" and "0" otherwise. A column added
        ' just above holds nulls, which make the comparison throw and end in the Catch as "0".
        If Not result Is Nothing Then
            If Not result.Columns.Contains("isBrand") Then
                result.Columns.Add(New DataColumn("isBrand", GetType(String)))
            End If

            For Each row As DataRow In result.Rows
                Try
                    If row("isBrand") = "1" Or CStr(row("isBrand")).ToLower() = "true" Then
                        row("isBrand") = "1"
                    Else
                        row("isBrand") = "0"
                    End If
                Catch
                    row("isBrand") = "0"
                End Try
            Next
        End If

        Return result
    End Function

    ''' <summary>
    ''' Passing "" to the ByRef err parameters discards any error message. Returns Nothing without a
    ''' groups table, and an empty copy of the param table when groupId matches no group.
    ''' </summary>
    Public Shared Function getGroupParams(groupId As String) As DataTable
        Dim result As DataTable = Nothing
        Dim xwcg_param As DataTable = Nothing

        Dim ds As DataSet = XmlParamsReader.ReadTemplateXml(False, "")
        If Not ds Is Nothing AndAlso ds.Tables.Contains("xwcg_param") Then
            xwcg_param = ds.Tables("xwcg_param")
        End If

        Dim groups As DataTable = getGroups(False, "")
        result = Nothing

        If Not groups Is Nothing Then
            Dim groupPosition As Integer = -1

            For i As Integer = 0 To groups.Rows.Count - 1
                ' For nested XML, ReadXml links child rows through an xwcg_group_Id numbered from
                ' 0 in parent order, so the index of the first matching group serves as the key.
                If groups.Rows(i)("groupId") = groupId Then
                    groupPosition = i
                    Exit For
                End If
            Next

            If Not xwcg_param Is Nothing Then
                result = xwcg_param.Clone()

                For Each r As DataRow In xwcg_param.Select(String.Format("xwcg_group_Id={0} AND enabled=1", groupPosition))
                    result.ImportRow(r)
                Next

                ' Added after the import so callers can count on these columns; added columns hold
                ' nulls.
                Dim newColumns() As String = {"enabled", "type", "value", "label"}
                For Each nc As String In newColumns
                    If Not result.Columns.Contains(nc) Then
                        result.Columns.Add(New DataColumn(nc, GetType(String)))
                    End If
                Next
            End If
        End If

        Return result
    End Function

    ''' <summary>
    ''' Copies only enabled rows, ordered by position. Clone takes the schema without rows, so the
    ''' table as read stays unchanged.
    ''' </summary>
    Public Shared Function getAudioCodecs() As DataTable
        Dim result As DataTable = Nothing

        Dim ds As DataSet = XmlParamsReader.ReadTemplateXml(False, "")
        If Not ds Is Nothing AndAlso ds.Tables.Contains("xwcg_codec") Then
            Dim dt As DataTable = ds.Tables("xwcg_codec")
            result = dt.Clone()

            For Each r As DataRow In dt.Select("enabled=1", "position ASC")
                result.ImportRow(r)
            Next
        End If

        Return result
    End Function

    ''' <summary>
    ''' Applies the same filter as getAudioCodecs to the video codec table.
    ''' </summary>
    Public Shared Function getVideoCodecs() As DataTable
        Dim result As DataTable = Nothing

        Dim ds As DataSet = XmlParamsReader.ReadTemplateXml(False, "")
        If Not ds Is Nothing AndAlso ds.Tables.Contains("xwcg_video_codec") Then
            Dim dt As DataTable = ds.Tables("xwcg_video_codec")
            result = dt.Clone()

            For Each r As DataRow In dt.Select("enabled=1", "position ASC")
                result.ImportRow(r)
            Next
        End If

        Return result
    End Function
End Class
