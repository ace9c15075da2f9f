Imports System.Web

Imports HelpersBrileVia.Enums

Public Class Common
    Inherits HelpersBrileVia.Common
    Public Enum GetAutoprovUrlCaller
        NinjaAutoprov
        NinjaAutoprovEditor
    End Enum

    ''' <summary>
    ''' Returns the path unchanged when it is empty, has two or fewer characters, or is already
    ''' rooted; otherwise it prefixes the web application's physical root, e.g. "App_Data\x.db"
    ''' becomes the physical application path followed by "App_Data\x.db".
    ''' </summary>
    Public Shared Function System_GetFilePath(defaultPath As String) As String
        Dim dsPath As String = defaultPath
        ' The Substring(1) check catches drive-letter paths such as "C:\data".
        If dsPath > "" AndAlso dsPath.Length > 2 AndAlso Not dsPath.Substring(1).StartsWith(":\") AndAlso Not IO.Path.IsPathRooted(dsPath) Then
            Dim request As HttpRequest = HttpContext.Current.Request
            dsPath = request.PhysicalApplicationPath & dsPath
        End If

        Return dsPath
    End Function

    ''' <summary>
    ''' Builds an absolute base URL from the server's local IP address and the current request path,
    ''' always using http and ending in "/".
    ''' </summary>
    Public Shared Function GetAutoprovURL(sender As GetAutoprovUrlCaller) As String
        'http://localhost/svn/trunk/web/NinjaAutoprovEditor/default.aspx?neshto=1&neshto=2
        Dim request As HttpRequest = HttpContext.Current.Request

        Dim localAddress As String = request.ServerVariables("LOCAL_ADDR")
        Dim url As String = request.ServerVariables("URL")
        If sender = GetAutoprovUrlCaller.NinjaAutoprov Then
            ' For "/web/NinjaAutoprov/default.aspx" this drops the page name, giving
            ' "/web/NinjaAutoprov".
            url = url.Substring(0, url.LastIndexOf("/"))
        ElseIf sender = GetAutoprovUrlCaller.NinjaAutoprovEditor Then
            ' Cuts just after the first case-insensitive "NinjaAutoprov", so
            ' "/svn/trunk/web/NinjaAutoprovEditor/default.aspx" becomes
            ' "/svn/trunk/web/NinjaAutoprov".
            url = url.Substring(0, url.ToLower().IndexOf("NinjaAutoprov".ToLower()) + "NinjaAutoprov".Length)
        End If

        Return String.Format("http://{0}{1}/", localAddress, url)
    End Function

    ''' <summary>
    ''' Both arguments are ";"-separated lists. The result is True when an entry appears in both
    ''' lists; empty and all-zero entries never count, even when both sides hold them.
    ''' </summary>
    Public Shared Function IsValidCpuId(cpuId As String, holderCpuId As String) As Boolean
        Dim retcode As Boolean = False

        Dim requesterIds() As String = Split(cpuId, ";")
        Dim holderIds() As String = Split(holderCpuId, ";")

        For Each request As String In requesterIds
            For Each holder As String In holderIds
                If request > "" And holder > "" And request <> "0000000000000000" And holder <> "0000000000000000" And request = holder Then
                    retcode = True
                    ' Exit For leaves only the inner loop, so the outer loop keeps scanning, but
                    ' the result stays True.
                    Exit For
                End If
            Next
        Next

        Return retcode
    End Function

    ''' <summary>
    ''' True only when agentType's value is below megaAdmin and customerGUID equals one of the fixed
    ''' values listed.
    ''' </summary>
    Public Shared Function IsGlobalIPTelSuperAdmin(customerGUID As String, agentType As AgentType) As Boolean
        ' The comparison uses the enum's underlying numeric value.
        Dim nextTest As Boolean = (agentType < HelpersBrileVia.Enums.AgentType.megaAdmin)
        Return nextTest And (customerGUID = "www.myprovisioning.de" Or customerGUID = "www.autoprovisioning.com" Or customerGUID = "www.autoprovisioning.de" Or customerGUID = "www.local.devbox.example" Or customerGUID = "7fec1696b10d4e4391bb32060342e503")
    End Function

    Public Shared Function IsMelvaRexSuperAdmin(customerGUID As String, agentType As AgentType) As Boolean
        ' Applies exactly the same rule as IsGlobalIPTelSuperAdmin.
        Return IsGlobalIPTelSuperAdmin(customerGUID, agentType)
    End Function


End Class
