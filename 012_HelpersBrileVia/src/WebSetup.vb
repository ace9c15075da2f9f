' Provides installer-time helpers for setting up an ASP.NET application under IIS. Log appends
' tab-separated lines to a file, and it does so only after Init has set both WriteLogs to True and
' LogFilePath to a non-empty value. SetupInstaller reads custom-action parameters and runs
' aspnet_regiis for the virtual directory. It also creates an application pool and assigns the
' directory to it through the IIS metabase, grants Modify rights on folders, and manages a desktop
' shortcut. Almost every step catches its own exceptions and logs them, so one failed step does
' not stop the rest of the setup.
Imports System.IO
Imports System.Text
Imports System.Web.HttpContext
Imports System.Configuration.Install
Imports System.Security.AccessControl
Imports Microsoft.Win32
Imports System.Diagnostics
Imports System.Threading
Imports System.DirectoryServices

Public Class WebSetup
    ''' <summary>
    ''' Shared for the whole process and set only through Init; Log reads these two fields on every
    ''' call.
    ''' </summary>
    Private Shared _writeLogs As Boolean
    Private Shared _logFilePath As String

    Public Class Init
        Public Shared WriteOnly Property WriteLogs As Boolean
            Set(value As Boolean)
                _writeLogs = value
            End Set
        End Property
        Public Shared WriteOnly Property LogFilePath As String
            Set(value As String)
                _logFilePath = value
            End Set
        End Property
    End Class
    Public Class Log
        Public Shared Sub WriteLine(name As String, value As String)
            ' Logging stays silent unless both switches are set, and SetupInstaller depends on
            ' this so it can call Log freely.
            If _writeLogs = False Then Exit Sub
            If _logFilePath = "" Then Exit Sub
            Try
                Dim writer As StreamWriter
                Try
                    ' Opens in append mode; if the file cannot be opened, the entry is dropped
                    ' with no error.
                    writer = New StreamWriter(_logFilePath, True)
                Catch ex As Exception
                    Exit Sub
                End Try
                Dim output As New StringBuilder
                ' Line layout is timestamp (yyyy-MM-dd HH:mm:ss), a tab, the name, three tabs,
                ' then the value and a newline.
                output.AppendFormat("{0}{1}", Format(Now, "yyyy-MM-dd HH:mm:ss"), vbTab)
                output.AppendFormat("{0}{1}{1}{1}", name, vbTab)
                output.AppendFormat("{0}{1}", value, Environment.NewLine)
                Try
                    writer.Write(output.ToString)
                    writer.Flush()
                Finally
                    writer.Close()
                End Try
            Catch ex As Exception

            End Try
        End Sub
    End Class
    Public Class SetupInstaller
        Public Shared Function GetContextParamValue(context As InstallContext, paramName As String) As String
            ' A missing parameter yields Nothing, which VB compares as equal to "", so it is
            ' logged too. The value is returned unchanged either way, and callers must handle
            ' Nothing.
            Dim value As String = context.Parameters(paramName)
            If value Is DBNull.Value OrElse value = "" Then
                Dim msg As String = String.Format("""{0}"" not specified, see properties of installer primary output in custom actions and params in ""CustomActionData"".", paramName)
                Log.WriteLine("GetContextParamValue", msg)
            End If
            Return value
        End Function

        Public Shared Function GetMetabasePathVDir(targetSite As String, targetVDir As String) As String
            If targetSite.StartsWith("/LM/") Then targetSite = targetSite.Substring(4)

            Return String.Format("IIS://localhost/{0}/Root/{1}", targetSite, targetVDir)
        End Function

        Public Shared Sub SetIISApplicationPool(AppPoolName As String, targetSite As String, targetVDir As String)
            ' The whole setup runs only when targetSite carries the "/LM/" prefix; any other value
            ' makes this method do nothing.
            If targetSite.StartsWith("/LM/") Then
                targetSite = targetSite.Substring(4)
                '-----------------------------------------------------------------
                '-- Create new app pool for this vd
                '-----------------------------------------------------------------
                Dim info As New ProcessStartInfo()
                ' The tool is found under %SystemRoot% in the Framework v2.0.50727 folder; that
                ' folder must exist on the target machine.
                info.FileName = Path.Combine(Environment.GetEnvironmentVariable("SystemRoot"), "Microsoft.NET\Framework\v2.0.50727\aspnet_regiis.exe")
                ' With site "/LM/W3SVC/1" and vdir "MyApp", the arguments become "-s
                ' W3SVC/1/ROOT/MyApp". The -s switch installs ASP.NET script maps at that path.
                info.Arguments = String.Format("-s {0}/ROOT/{1}", targetSite, targetVDir)
                info.CreateNoWindow = True
                info.UseShellExecute = False
                Log.WriteLine("SetIISApplicationPool", "info.FileName = " + info.FileName)
                Log.WriteLine("SetIISApplicationPool", "info.Arguments = " + info.Arguments)
                ' The process is started but not waited on, so it may still be running while the
                ' pool is created and assigned.
                Process.Start(info)

                ' Pool creation and assignment each have their own Try, so a failure to create the
                ' pool still lets assignment be attempted.
                Try
                    ' create the application pool
                    CreateApplicationPool("IIS://localhost/W3SVC/AppPools", AppPoolName)
                Catch ex As Exception
                    Log.WriteLine("CreateApplicationPool", ex.Message)
                End Try

                Try
                    ' assign the virtual directory to the application pool
                    Dim metabasePath_vdir As String = GetMetabasePathVDir(targetSite, targetVDir)
                    AssignVDirToAppPool(metabasePath_vdir, AppPoolName)
                Catch ex As Exception
                    Log.WriteLine("AssignVDirToAppPool", ex.Message)
                End Try
            End If
        End Sub
        Public Shared Sub CreateApplicationPool(metabasePath As String, appPoolName As String)
            Try
                If metabasePath.EndsWith("/W3SVC/AppPools") Then
                    Dim poolExists As Boolean = AppPoolExists(metabasePath, appPoolName)

                    If poolExists Then
                        Log.WriteLine("CreateApplicationPool", "AppPoolExists. MetabasePath=""" + metabasePath + """, AppPoolName=""" + appPoolName + """")
                    Else
                        Using appPools As DirectoryEntry = New DirectoryEntry(metabasePath)
                            ' Adds a child of schema class IIsApplicationPool, and CommitChanges
                            ' writes it to the metabase before the entries are disposed.
                            Using newAppPool As DirectoryEntry = appPools.Children.Add(appPoolName, "IIsApplicationPool")
                                newAppPool.CommitChanges()
                            End Using
                        End Using
                        Log.WriteLine("CreateApplicationPool", "AppPoolCreated. MetabasePath=""" + metabasePath + """, AppPoolName=""" + appPoolName + """")
                    End If
                Else
                    Log.WriteLine("CreateApplicationPool", "Application pools can only be created in the */W3SVC/AppPools node.")
                End If
            Catch ex As Exception
                Dim msg As String = String.Format("Failed to create AppPool ""{0}"", MetabasePath: ""{1}"", Exception: {2}", appPoolName, metabasePath, ex.Message)
                Log.WriteLine("CreateApplicationPool", msg)
            End Try
        End Sub
        Public Shared Sub AssignVDirToAppPool(metabasePath As String, appPoolName As String)
            Dim objVdir As DirectoryEntry = Nothing
            Try
                objVdir = New DirectoryEntry(metabasePath)
                ' A virtual directory entry has a schema class such as "IIsWebVirtualDir", which
                ' passes the EndsWith("VirtualDir") check.
                Dim schemaClassName As String = objVdir.SchemaClassName.ToString()

                If schemaClassName.EndsWith("VirtualDir") Then
                    ' New Object(2) allocates three slots, indices 0 to 2. They are passed in
                    ' order to the metabase method AppCreate3: the integer 0, the pool name and
                    ' True.
                    Dim objParams As Object() = New Object(2) {}
                    objParams(0) = 0
                    objParams(1) = appPoolName
                    objParams(2) = True
                    objVdir.Invoke("AppCreate3", objParams)
                    ' Sets AppIsolated to "2" after the application is created. It is stored only
                    ' by the CommitChanges that follows.
                    objVdir.Properties("AppIsolated")(0) = "2"
                    objVdir.CommitChanges()
                    Log.WriteLine("AssignVDirToAppPool", "AppPoolAssigned. objVdir.Name=""" + objVdir.Name + """, objVdir.Path=""" + objVdir.Path + """")
                Else
                    Log.WriteLine("AssignVDirToAppPool", "Only virtual directories can be assigned to application pools")
                End If
            Catch ex As Exception
                Log.WriteLine("AssignVDirToAppPool", "Failed in AssignVDirToAppPool with the following exception: " + ex.Message)
            Finally
                ' Disposes the metabase entry on success and on failure alike.
                If objVdir IsNot Nothing Then objVdir.Dispose()
            End Try
        End Sub
        Private Shared Function AppPoolExists(metabasePath As String, appPoolName As String) As Boolean
            metabasePath &= "/" & appPoolName

            Return DirectoryEntry.Exists(metabasePath)
        End Function

        Public Shared Sub SetAccessRights(DIRs As ArrayList)
            ' The InetStp key records the installed IIS version. If it is absent, the exception
            ' reaches the caller, because this code is outside the per-directory Try.
            Dim regKey As RegistryKey = Registry.LocalMachine.OpenSubKey("Software\Microsoft\InetStp")
            Dim MajorVersion As String = CType(regKey.GetValue("MajorVersion"), String)
            Dim MinorVersion As String = CType(regKey.GetValue("MinorVersion"), String)
            ' The string version is converted for the numeric comparison. "7" selects IIS_IUSRS,
            ' while "6" or lower selects ASPNET.
            Dim ntAccountName As String = CType(IIf(MajorVersion > 6, "IIS_IUSRS", "ASPNET"), String)

            ' Each folder is handled on its own; a failure is logged and the loop moves on to the
            ' next entry.
            For Each DIR As String In DIRs
                Try
                    GrantModifyAccessToFolder(ntAccountName, DIR)
                    Log.WriteLine("SetAccessRights", String.Format("Directory: ""{0}""", DIR))
                Catch ex As Exception
                    Log.WriteLine("SetAccessRights Error", String.Format("Directory: ""{0}"", Exception: {1}", DIR, ex.Message))
                End Try
            Next
        End Sub
        Private Shared Sub GrantModifyAccessToFolder(windowsAccountUserName As String, folderName As String)
            Dim folder As DirectoryInfo = Nothing
            Dim permissions As DirectorySecurity = Nothing
            Dim accessRule As FileSystemAccessRule = Nothing

            folder = New DirectoryInfo(folderName)
            permissions = folder.GetAccessControl()
            ' Modify is granted on the folder itself and inherited by its subfolders and files.
            accessRule = New FileSystemAccessRule(windowsAccountUserName, FileSystemRights.Modify, InheritanceFlags.ContainerInherit Or InheritanceFlags.ObjectInherit, PropagationFlags.None, AccessControlType.Allow)
            ' SetAccessRule replaces any existing Allow rules for the account with this one
            ' instead of adding a second rule.
            permissions.SetAccessRule(accessRule)
            folder.SetAccessControl(permissions)
        End Sub

        Public Shared Sub CreateWebAppShortcut(shortcutFileName As String, targetVDir As String)
            Dim filePath As String = GetDesktopFilePath(shortcutFileName)
            Dim fileContents As String
            Dim url As String = String.Format("http://localhost/{0}/", targetVDir)

            ' Produces the two-line Internet Shortcut format, with the [InternetShortcut] section
            ' followed by the URL= line.
            fileContents = String.Format("[InternetShortcut]{0}URL={1}", vbCrLf, url)

            ' Any existing shortcut is deleted first; errors during deletion are ignored.
            RemoveWebAppShortcut(shortcutFileName)
            Try
                Dim writer As StreamWriter = New StreamWriter(filePath)
                writer.Write(fileContents)
                writer.Close()
            Catch ex As Exception
                Log.WriteLine("CreateWebAppShortcut", "Exception: " + ex.Message)
            End Try
        End Sub
        Public Shared Sub RemoveWebAppShortcut(shortcutFileName As String)
            Dim filePath As String = GetDesktopFilePath(shortcutFileName)

            Try
                If IO.File.Exists(filePath) Then
                    IO.File.Delete(filePath)
                End If
            Catch ex As Exception
            End Try
        End Sub
        Private Shared Function GetDesktopFilePath(shortcutFileName As String) As String
            ' Resolves the desktop of the account running the installer process.
            Dim desktopPath As String = Environment.GetFolderPath(Environment.SpecialFolder.Desktop)
            Dim filePath As String = Path.Combine(desktopPath, shortcutFileName)
            Return filePath
        End Function
    End Class

End Class
