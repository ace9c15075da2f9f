' Runs a chain of checks in a fixed order at the start of every request. It resets shared
' application variables, translates the config once, sets up database connections, checks the
' connection definition (possibly redirecting to a setup wizard) and verifies the database. Two
' INI flags gate the one-time work, so later requests skip it once it has succeeded. Problems
' found during BeginRequest go into an instance field, and the Error handler later turns that
' field into an HTML error page. After their handler runs, page and XML responses are marked
' non-cacheable, and Disposed clears two application entries.
Imports System.Web
Imports System.Web.HttpContext

Imports HelpersAutoprov

Imports HelpersBrileVia
Imports HelpersBrileVia.SQL2

Imports Telerik.Web.UI

Imports HelpersAutoprov.XLicense
Imports Queries2

Public Class [Global]
    Inherits HttpApplication

    ''' <summary>
    ''' Message describing a startup problem found in BeginRequest; it is cleared at the start of
    ''' each request because HttpApplication instances are reused across requests, and a non-empty
    ''' value is what makes Global_Error write its own error page.
    ''' </summary>
    Private pApplicationErrorString As String = ""

    ''' <summary>
    ''' Translates the config INI into the database only while STARTUP_CONFIGURATION holds something
    ''' other than "1", then sets it to "1" so later requests skip the translation; returns True
    ''' only on the call that did the work, though BeginRequest ignores the result.
    ''' </summary>
    Private Function StartUp() As Boolean
        Dim mReturn As Boolean = False
        If INI.GetValue(INI.VarTypes.STARTUP_CONFIGURATION, "1") <> "1" Then
            INI.TranslateConfigINI()
            mReturn = True
            INI.SetValue(INI.VarTypes.STARTUP_CONFIGURATION, "1")
        End If
        Return mReturn
    End Function

    ''' <summary>
    ''' Verifies the database only after the config has been translated (STARTUP_CONFIGURATION =
    ''' "1") and while STARTUP_VERIFYDATABASE is still "1"; on success it sets that flag to "0" so
    ''' later requests skip the work.
    ''' </summary>
    Private Sub CheckDb()
        If INI.GetValue(INI.VarTypes.STARTUP_CONFIGURATION, "1") = "1" Then
            If INI.GetValue(INI.VarTypes.STARTUP_VERIFYDATABASE, "1") = "1" Then
                Dim boolOk As Boolean
                Dim appLic As Lic
                ' Other requests that call Application.Lock wait here until UnLock, so two
                ' requests cannot run the table checks and the base import at the same time.
                Application.Lock()
                appLic = Application("Application_License")
                boolOk = True
                If appLic.serverType = XLicense.Enums.ServerType.Master Then


                    ' Each check sits in its own Try so a failure is logged and the following
                    ' checks still run; any failure leaves boolOk False, which keeps the verify
                    ' flag at "1" so every check is retried on the next request.
                    Try
                        HelpersAutoprov.Queries.CheckDB.CheckDbTables(XLicense.Enums.ServerType.Master, appLic.Licensing.UseInternRequest)
                        If HelpersAutoprov.Queries.CheckDB.ImportBaseConfiguration Then
                            ImportExport.ImportData(HelpersAutoprov.Queries.CheckDB.BaseConfigurationData, False, 0, 0, 0, 0, False, False)
                        End If
                    Catch ex As Exception
                        boolOk = False
                        HelpersAutoprov.Log.WriteLog("Global.HelpersAutoprov.Queries.CheckDB.CheckDbTables()", ex.Message)
                    End Try

                    Try
                        HelpersAutoprov.Queries.CheckDB.CheckDefaultConfig()
                    Catch ex As Exception
                        boolOk = False
                        HelpersAutoprov.Log.WriteLog("Global.HelpersAutoprov.Queries.CheckDB.CheckDefaultConfig()", ex.Message)
                    End Try


                    Try
                        HelpersAutoprov.Queries.CheckDB.CheckDefaultAgent()
                    Catch ex As Exception
                        boolOk = False
                        HelpersAutoprov.Log.WriteLog("Global.HelpersAutoprov.Queries.CheckDB.CheckDefaultAgent()", ex.Message)
                    End Try
                End If

                ' Servers that are not Master skip all checks, so boolOk stays True and the flag
                ' is cleared on their first pass.
                If boolOk Then
                    INI.SetValue(INI.VarTypes.STARTUP_VERIFYDATABASE, "0")
                End If
                Application.UnLock()
            End If
        End If
    End Sub
#Region "Database Connection"

    ''' <summary>
    ''' Needs the license and AppDbConnections in application state, so it runs after
    ''' SetDbConnections in BeginRequest; a Master with no database type set, or a Slave with fewer
    ''' connections than enabled primaries, is sent to a wizard page.
    ''' </summary>
    Private Sub CheckDbConnectionDefinition()
        Dim appLic As Lic = Application("Application_License")
        If appLic.serverType = XLicense.Enums.ServerType.Master Then
            '################################################################################################
            'Server is a Master Server so the Database Connection is defined in the Config.ini
            '################################################################################################
            If GetDbType() = dbTypes.NotSet Then RedirectToWizard("../../editor/wizard/wizard.aspx")
        ElseIf appLic.serverType = XLicense.Enums.ServerType.Slave Then
            '################################################################################################
            'Server is a Slave Server so check if the database connections must be updated because the number
            'of primary servers got higher then the number of database connections
            '################################################################################################

            Dim Connections As List(Of DB_Connection) = Application("AppDbConnections")

            ' Counts only enabled primaries, e.g. three primaries with two enabled and one
            ' connection gives 2 > 1 and triggers the fallback wizard.
            Dim mCounter As Integer = 0
            For Each primary In appLic.PrimaryServers
                mCounter += IIf(primary.Enabled, 1, 0)
            Next
            If mCounter > Connections.Count Then
                RedirectToWizard("../../editor/wizard/wizard_fallback.aspx")
            End If
        End If
    End Sub

    Private Sub RedirectToWizard(wizardUrl As String)
        Dim redirUrl As String = Request.Url.AbsoluteUri
        Dim reqPath As String = Request.Url.AbsolutePath.ToLower
        ' Does nothing when the request already targets the wizard page or one of its resources;
        ' otherwise every wizard request would redirect again.
        If reqPath.EndsWith(wizardUrl.Substring(wizardUrl.LastIndexOf("/"))) OrElse (reqPath.Contains("/editor/wizard/") AndAlso Not reqPath.EndsWith(".aspx")) Then
            Return
        Else
            ' Cuts the URL either just before "/editor/wizard/" or after its last slash, then
            ' appends the wizard path without its "../" parts; for a request to
            ' /app/editor/builder/page.aspx this yields
            ' /app/editor/builder/editor/wizard/wizard.aspx, which the next Replace collapses to
            ' /app/editor/wizard/wizard.aspx.
            Dim pos As Integer = IIf(redirUrl.LastIndexOf("/editor/wizard/") > 0, redirUrl.LastIndexOf("/editor/wizard/"), redirUrl.LastIndexOf("/"))
            redirUrl = Left(Request.Url.AbsoluteUri, pos + 1)
            redirUrl += Replace(wizardUrl, "../", "")
            redirUrl = Replace(redirUrl, "/editor/builder/editor/", "/editor/")

            ' Response.Redirect ends the current request, so nothing after
            ' CheckDbConnectionDefinition runs for a redirected request.
            Response.Redirect(HTTP.Replace_HTTP_HOST(redirUrl))
        End If
    End Sub

#End Region

#Region "Handle Web Request"
    ''' <summary>
    ''' Loads the tools helper, the licence and the database connections once, before the first
    ''' request's BeginRequest.
    ''' </summary>
    Protected Sub Application_Start(ByVal sender As Object, ByVal e As System.EventArgs)
        HelpersAutoprov.Application.InitApplication()
    End Sub

    Private Sub Global_PostRequestHandlerExecute(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.PostRequestHandlerExecute

        Try
            ' Exceptions here are swallowed, so a path that GetExtension cannot parse simply
            ' leaves caching headers unchanged.
            Dim ext = System.IO.Path.GetExtension(Current.Request.Path)

            ' match only page extension 
            If ext.EndsWith(("aspx"), StringComparison.InvariantCulture) _
                Or ext.EndsWith(("xml"), StringComparison.InvariantCulture) Then
                Response.Cache.SetCacheability(HttpCacheability.Server)
                Response.Cache.SetExpires(Now.AddHours(-1.0))
                Response.Cache.SetNoStore()
                Response.Cache.SetNoServerCaching()
                Response.Cache.SetAllowResponseInBrowserHistory(False)
            End If
        Catch
        End Try

    End Sub

    Private Sub Global_BeginRequest(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.BeginRequest
        ' Cleared before any check so a message from an earlier request on this reused instance
        ' cannot leak into this one.
        pApplicationErrorString = ""
        '################################################################################################
        'Reset Application Variables
        '################################################################################################
        HelpersAutoprov.Application.SetApplicationGlobalVariable("Application_BaseURL", False)
        HelpersAutoprov.Application.SetApplicationGlobalVariable("Application_NinjaToolsHelper", False)
        HelpersAutoprov.Application.SetApplicationGlobalVariable("Application_License", False)
        HelpersAutoprov.Application.SetApplicationGlobalVariable("AppAllowCloseDbConnection", False)
        HelpersAutoprov.Application.SetApplicationGlobalVariable("Application_Context", False)

        '################################################################################################
        'Translate Config.ini into DataBase (only once)
        '################################################################################################
        StartUp()

        '################################################################################################
        'Set up the database connections
        '################################################################################################
        HelpersAutoprov.Application.SetDbConnections()

        '################################################################################################
        'Check database connection definition
        '################################################################################################
        CheckDbConnectionDefinition()

        '################################################################################################
        'Verify DB Structure
        '################################################################################################
        CheckDb()

        ' Both checks write the same field, so when both fail the later missing-agent message
        ' replaces the inaccessible-database message.
        If SQL2.DbIsAccessible = False Then
            '################################################################################################
            'Database is not accessible. Check the config.ini and the wizard
            '################################################################################################
            pApplicationErrorString = "Data base is not accessible!<br>Please start the autoprovisioning editor to difine database connection or chech the config.ini file!"
        End If

        If Queries.GlobalQueries.GetFirstAgentGUID = "" Then
            '################################################################################################
            'First agent is missing, check if the dbconnection works
            '################################################################################################
            pApplicationErrorString = "No data could be requested from database<br>DevArt connector is not registered!"
        End If

        '################################################################################################
        'For Help only
        '################################################################################################
        Dim mService As Services.Service = HelpersAutoprov.Service.GetServiceType()
        ' Only Help requests store the license with True; every request first called it with False
        ' at the top of this handler.
        If mService = Services.Service.Help Then
            '################################################################################################
            'Set the application Variable to all other services can use it for faster executions
            '################################################################################################
            HelpersAutoprov.Application.SetApplicationGlobalVariable("Application_License", True)
        End If
    End Sub

    Private Sub Global_EndRequest(ByVal sender As Object, ByVal e As EventArgs) Handles Me.EndRequest
    End Sub

    Private Sub Global_Error(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.[Error]
        ' String comparison with "" is True for any non-empty message, so errors raised while no
        ' startup problem is recorded fall through to normal ASP.NET handling.
        If pApplicationErrorString > "" Then
            Dim currentContext As HttpContext = HttpContext.Current
            Dim lastError As Exception = currentContext.Server.GetLastError
            Dim strMsg As New System.Text.StringBuilder
            ' The startup message is inserted unencoded so its <br> tags render, while the URL,
            ' source, message and stack trace are HTML-encoded and stack-trace newlines become
            ' <br>.
            strMsg.AppendFormat("Error:<br>{0}", pApplicationErrorString)
            strMsg.AppendFormat("<br><br>URL: {0}", HttpUtility.HtmlEncode(currentContext.Request.Url.ToString))
            strMsg.AppendFormat("<br><br>Source: {0}", HttpUtility.HtmlEncode(lastError.Source))
            strMsg.AppendFormat("<br><br>Message: {0}", HttpUtility.HtmlEncode(lastError.Message))
            strMsg.AppendFormat("<br><br>Stack trace:<br>{0}", Replace(HttpUtility.HtmlEncode(lastError.StackTrace), Environment.NewLine, "<br>"))
            currentContext.Response.Clear()
            currentContext.Response.Write(strMsg)
            currentContext.Response.End()
            currentContext.Server.ClearError()
        End If
    End Sub

    Private Sub Global_Disposed(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Disposed
        ' Clears the tools helper and license under the application lock so other requests do not
        ' read the entries while they are being reset.
        Application.Lock()
        Application.Contents("Application_NinjaToolsHelper") = Nothing
        Application.Contents("Application_License") = Nothing
        Application.UnLock()
    End Sub

#End Region

End Class
