' Keeps shared objects in ASP.NET application state: a helper object, a license object, the
' database connection list, settings read from the INI file and data loaded by global queries.
' InitApplication fills the first entries at startup, SetDbConnections rebuilds the connection
' list and creates a missing local Access database, and the get and set methods read or lazily
' reload single entries by key. Writes take the application lock so requests do not see a
' half-written value, and each entry name is a string key that must match exactly across these
' methods.
Imports System.Web
Imports System.Web.HttpContext
Imports HelpersBrileVia.SQL2

Public Class Application

    ''' <summary>
    ''' Seeds four keys in one locked block so a request never sees only some of them; later reloads
    ''' of the same keys go through SetApplicationGlobalVariable.
    ''' </summary>
    Public Shared Sub InitApplication()
        Dim iHttpApplication As HttpApplicationState = Current.Application
        iHttpApplication.Lock()

        iHttpApplication.Set("Application_NinjaToolsHelper", New NinjaTools.NinjaComToolsClass)
        iHttpApplication.Set("Application_License", New XLicense.Lic(False, True, ""))
        iHttpApplication.Set("AppDbConnections", ReadDbConnections(INI.GetIniFilePath, "NinjaAutoprov", Nothing))
        iHttpApplication.Set("AppAllowCloseDbConnection", True)
        iHttpApplication.UnLock()
    End Sub

    Public Shared Sub SetDbConnections()
        Dim err As Exception = Nothing

        Dim dbconns As List(Of DB_Connection) = ReadDbConnections(INI.GetIniFilePath, "NinjaAutoprov", err)

        'Take care if it is first start and system is not ready for inserting into db
        For Each db As DB_Connection In dbconns
            ' For internal Access databases the connection string is treated as a file path. If no
            ' file exists, one is created and the app_init INI value is reset to 0. Creation
            ' errors come back as text in err2 and are only logged, and the loop goes on with the
            ' next connection.
            If db.DBType = dbTypes.ADODB_Access_Internal Then
                If Not System.IO.File.Exists(db.ConnectionString) Then
                    Dim err2 As String = ""
                    CreateADODatabase(db.ConnectionString, err2)
                    INI.SetValue(INI.VarTypes.app_init, 0)
                    If err2 > "" Then
                        Log.WriteLog("CreateADODatabase", err2)
                    End If
                End If
            End If
        Next

        ' The list is swapped in as a whole under the lock, after all file checks, so readers get
        ' either the old list or the new one.
        Dim iHttpApplication As HttpApplicationState = Current.Application
        iHttpApplication.Lock()
        iHttpApplication.Set("AppDbConnections", dbconns)
        iHttpApplication.UnLock()
    End Sub

    ''' <summary>
    ''' Returns the stored value. For five known keys it builds a fresh fallback when the entry is
    ''' empty; that fallback is returned but not stored, so the next call builds it again. Any other
    ''' missing key returns Nothing.
    ''' </summary>
    Public Shared Function GetApplicationGlobalVariable(ByVal varName As String) As Object
        Dim res As Object
        res = Current.Application(varName)

        If res Is Nothing Then
            Select Case varName
                Case "Application_NinjaToolsHelper"
                    res = New NinjaTools.NinjaComToolsClass
                Case "Application_License"
                    ' Side effect: this also stores a helper object if none is cached yet, since
                    ' reloadValue False loads only when the entry is empty.
                    SetApplicationGlobalVariable("Application_NinjaToolsHelper", False)
                    res = New XLicense.Lic(False, True, "")
                Case "Application_AutoBackup"
                    res = CBool(INI.GetValue(INI.VarTypes.auto_backup, 0))
                Case "Application_AutoBackupTimer"
                    res = CInt(INI.GetValue(INI.VarTypes.auto_backup_timer, 0))
                Case "Application_PollCounterTimer"
                    res = CInt(INI.GetValue(INI.VarTypes.poll_counter_timer, 120))
            End Select
        End If

        Return res
    End Function

    ''' <summary>
    ''' Loads the entry for varName into application state when it is empty or reloadValue is True;
    ''' a name not in the Select list is stored as Nothing. Errors, including those thrown by
    ''' queries, are logged and swallowed, so callers cannot tell a failed load from a successful
    ''' one.
    ''' </summary>
    Public Shared Sub SetApplicationGlobalVariable(ByVal varName As String, ByVal reloadValue As Boolean)
        Dim iHttpApplication As HttpApplicationState = Current.Application

        Try
            ' A cached poll DataSet is discarded when it has fewer than six tables or any table
            ' without columns, which forces the reload below even with reloadValue False.
            If varName = "Application_PollData" Then
                If Not iHttpApplication(varName) Is Nothing AndAlso TypeOf iHttpApplication(varName) Is DataSet Then
                    Dim _ds As DataSet = iHttpApplication(varName)
                    'Prevent Operation attempted on a Closed object error!
                    'https://msdn.microsoft.com/en-us/library/ms130694.aspx
                    If _ds.Tables.Count < 6 Then
                        iHttpApplication(varName) = Nothing 'dt not in correct shape because merge not completed yet
                    Else
                        For Each dt As DataTable In _ds.Tables
                            If dt.Columns.Count = 0 Then iHttpApplication(varName) = Nothing : Exit For
                        Next
                    End If
                End If
            End If

            If iHttpApplication(varName) Is Nothing Or reloadValue = True Then
                Dim objLoadVal As Object = Nothing
                ' The lock covers both the load and the store. Finally releases it even when a
                ' query throws, before the outer Catch logs the error.
                iHttpApplication.Lock()
                Try
                Select Case varName
                    Case "Application_NinjaToolsHelper"
                        objLoadVal = New NinjaTools.NinjaComToolsClass
                    Case "Application_License"
                        objLoadVal = New XLicense.Lic(False, True, "")
                    Case "AppAllowCloseDbConnection"
                        objLoadVal = True
                    Case "Application_AutoBackup"
                        objLoadVal = CBool(INI.GetValue(INI.VarTypes.auto_backup, 0))
                    Case "Application_AutoBackupTimer"
                        objLoadVal = CInt(INI.GetValue(INI.VarTypes.auto_backup_timer, 0))
                    Case "Application_PollCounterTimer"
                        objLoadVal = CInt(INI.GetValue(INI.VarTypes.poll_counter_timer, 120))
                    Case "Application_Context"
                        ' Stores the HttpContext of the request that made this call.
                        objLoadVal = Current
                    Case "Application_PollData"
                        objLoadVal = Queries.GlobalQueries.GetPollData
                    Case "Application_BrandParamSalts"
                        objLoadVal = Queries.GlobalQueries.GetBrandsParamSalts
                    Case "Application_Profiles"
                        objLoadVal = Queries.GlobalQueries.GetAllProfiles
                End Select
                ' Assigning through the indexer adds the key if it is absent or replaces the old
                ' value.
                iHttpApplication(varName) = objLoadVal
                Finally
                    iHttpApplication.UnLock()
                End Try
            End If
        Catch ex As Exception
            Log.WriteLog("SetApplicationGlobalVariable", String.Format("Application({0}). Error: {1}", varName, ex.Message))
        End Try
    End Sub
End Class
