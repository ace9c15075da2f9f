' Lists the operations an autoprov server answers and builds the request URL for each. It also
' provides a reload call that sends a bare service request and reports whether HTTP OK came back.
' The URL is the base URL followed by "services.aspx" and a query string whose first item is the
' enum member's name. The exception is download_software_pack, which uses the caller's query
' string alone.
Imports System.Text
Imports System.Net
Imports System.Web


Imports HelpersBrileVia

Public Class Services
    Public Enum Service
        NotSet
        timestamp
        server_vars
        get_app_version
        check_master_license
        download_software_pack
        reload_license
        get_dump
        get_status
        import_data
        receive_data
        db_backup
        download_file
        reload_poll_data
        reload_brand_param_salts
        reload_profiles
        import_accounts
        phone_licensing
        activate_license
        deactivate_license
        unregister_license
        unregister_phoneid
        license_phoneid_list
        tmp_update_phoneids_md5
        tmp_show_profiles
        tmp_show_bps
        tmp_get_anything
        Help
    End Enum

    ''' <summary>
    ''' autoprovURL is appended as given, so it must already end with a separator. Example:
    ''' get_status with serverGUID "g1" and moreQueryString "?a=1" gives autoprovURL &amp;
    ''' "services.aspx?get_status&amp;server_guid=g1&amp;a=1". The leading "?" is dropped and an
    ''' "&amp;" is inserted.
    ''' </summary>
    Public Shared Function BuildServiceURL(autoprovURL As String, serviceType As Service, serverGUID As String, moreQueryString As String) As String
        Dim strBuilder As New Text.StringBuilder()

        strBuilder.Append(autoprovURL)
        strBuilder.Append("services.aspx")
        ' For this service neither the service name nor serverGUID is added, and moreQueryString
        ' is used exactly as passed.
        If serviceType = Service.download_software_pack Then
            strBuilder.AppendFormat("?{0}", moreQueryString)
        Else
            strBuilder.AppendFormat("?{0}", [Enum].GetName(GetType(Service), serviceType))
            If serverGUID > "" Then strBuilder.AppendFormat("&server_guid={0}", serverGUID)
            If moreQueryString > "" Then
                If moreQueryString.StartsWith("?") Then
                    moreQueryString = moreQueryString.Substring(1)
                End If
            End If
            If moreQueryString > "" Then
                If Not moreQueryString.StartsWith("&") Then
                    moreQueryString = moreQueryString.Insert(0, "&")
                End If
                strBuilder.Append(moreQueryString)
            End If
        End If

        Return strBuilder.ToString()
    End Function

    Public Shared Function ReloadAutoprovAppicationData(autoprovURL As String, ServiceType As Service) As Boolean
        Dim result As String
        ' Without a licence's URL, this machine's autoprov URL, as Software.GenerateAPR takes it.
        If autoprovURL = "" Then autoprovURL = Common.GetAutoprovURL(Common.GetAutoprovUrlCaller.NinjaAutoprovEditor)

        Dim url As String = Services.BuildServiceURL(autoprovURL, ServiceType, "", "")

        Dim statusCode As HttpStatusCode = HttpStatusCode.OK
        ' Only the status decides the result; the response body in result is not used.
        result = HTTP.ReadFromURL(statusCode, url, 30)

        Return (statusCode = HttpStatusCode.OK)
    End Function

End Class
