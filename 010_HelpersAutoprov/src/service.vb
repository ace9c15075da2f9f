' Maps the first query-string token of the current request to a Services.Service value that
' selects which service action to run. Only the token before the first '&' is looked at, and it is
' compared case-insensitively. The file also defines PollCounters, a plain pair of a scheme GUID
' and a poll count.
Imports HelpersBrileVia
Imports System.Web.HttpContext
Imports System.Web
Imports HelpersBrileVia.Services

Public Class Service

    ''' <summary>
    ''' Public fields, with a parameterless constructor and a second constructor that fills both
    ''' fields.
    ''' </summary>
    Public Class PollCounters
        Public SchemeGUID As String
        Public PollCount As Integer

        Public Sub New()
        End Sub

        Public Sub New(_schemeGUID As String, _pollCount As Integer)
            Me.SchemeGUID = _schemeGUID
            Me.PollCount = _pollCount
        End Sub
    End Class

    ''' <summary>
    ''' Returns NotSet when there is no request URL, no query or an empty first token. A known token
    ''' gives its matching value, and any other token gives download_software_pack.
    ''' </summary>
    Public Shared Function GetServiceType() As Services.Service
        Dim res As Services.Service = Services.Service.NotSet

        Dim qs As String = ""
        ' Reading the URL can throw when there is no current request; the error is ignored and qs
        ' stays empty, which gives NotSet.
        Try
            qs = Current.Request.Url.Query
        Catch ex As Exception
        End Try
        If qs > "" AndAlso qs.StartsWith("?") Then
            qs = qs.Substring(1)
            ' For "?Get_Status&id=7" the parts are "Get_Status" and "id=7", and only the first is
            ' used.
            Dim parts() As String = Split(qs, "&")
            ' An empty first part, as in "?&timestamp", gives NotSet.
            If parts.Length > 0 AndAlso parts(0) > "" Then
                ' Lowercasing makes "GET_STATUS" and "get_status" equal; otherwise the token must
                ' match a case exactly.
                Select Case parts(0).ToLower
                    Case "timestamp"
                        res = Services.Service.timestamp

                    Case "get_app_version"
                        res = Services.Service.get_app_version

                    Case "check_master_license"
                        res = Services.Service.check_master_license

                    Case "server_vars"
                        res = Services.Service.server_vars

                    Case "reload_license"
                        res = Services.Service.reload_license

                    Case "get_dump"
                        res = Services.Service.get_dump

                    Case "get_status"
                        res = Services.Service.get_status

                    Case "import_data"
                        res = Services.Service.import_data

                    Case "receive_data"
                        res = Services.Service.receive_data

                    Case "download_file"
                        res = Services.Service.download_file

                    Case "db_backup"
                        res = Services.Service.db_backup

                    Case "reload_poll_data"
                        res = Services.Service.reload_poll_data

                    Case "reload_brand_param_salts"
                        res = Services.Service.reload_brand_param_salts

                    Case "reload_profiles"
                        res = Services.Service.reload_profiles

                    Case "import_accounts"
                        res = Services.Service.import_accounts

                    Case "phone_licensing"
                        res = Services.Service.phone_licensing
                    Case "activate_license"
                        res = Services.Service.activate_license
                    Case "deactivate_license"
                        res = Services.Service.deactivate_license
                    Case "unregister_license"
                        res = Services.Service.unregister_license
                    Case "unregister_phoneid"
                        res = Services.Service.unregister_phoneid

                    Case "license_phoneid_list"
                        res = Services.Service.license_phoneid_list

                    Case "tmp_update_phoneids_md5"
                        res = Services.Service.tmp_update_phoneids_md5
                    Case "tmp_show_profiles"
                        res = Services.Service.tmp_show_profiles
                    Case "tmp_show_bps"
                        res = Services.Service.tmp_show_bps
                    Case "tmp_get_anything"
                        res = Services.Service.tmp_get_anything

                    ' Any unrecognized non-empty token selects download_software_pack rather than
                    ' NotSet. This includes a misspelled token or one carrying a value, e.g.
                    ' "?timestamp=5" gives the part "timestamp=5", which matches no case.
                    Case Else
                        res = Services.Service.download_software_pack

                End Select

            End If

        End If

        Return res
    End Function

End Class
