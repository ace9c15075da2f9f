Imports System
Imports System.DirectoryServices
Imports System.Web

Public Class Installer

    ''' <summary>
    ''' The path must end in "/W3SVC/AppPools". An existing pool is left untouched. Every failure,
    ''' including the path check below, reaches callers as a plain Exception carrying the original
    ''' message prefixed.
    ''' </summary>
    Public Shared Sub CreateApplicationPool(ByVal strMetabasePath As String, ByVal strAppPoolName As String)
        Try
            If strMetabasePath.EndsWith("/W3SVC/AppPools") Then
                'Validate on the strMetabasePath.
                'If it is not the metabase path for the Application Pools, then...
                Dim PoolExists As Boolean = AppPoolExists(strMetabasePath, strAppPoolName)

                If Not PoolExists Then
                    Using objAppPools As DirectoryEntry = New DirectoryEntry(strMetabasePath)
                    ' The pool exists only after CommitChanges.
                    Using objAppPool As DirectoryEntry = objAppPools.Children.Add(strAppPoolName, "IIsApplicationPool")

                    objAppPool.CommitChanges()
                    End Using
                    End Using
                End If
            Else
                Throw New Exception("Application pools can only be created in the */W3SVC/AppPools node.")
            End If
        Catch e As Exception
            Throw New Exception("Failed in CreateAppPool with the following exception: " + e.Message)
        End Try
    End Sub

    ''' <summary>
    ''' The path must point to an entry whose schema class ends in "VirtualDir". Any failure is
    ''' rethrown as a plain Exception with a prefixed message.
    ''' </summary>
    Public Shared Sub AssignVDirToAppPool(ByVal strMetabasePath As String, ByVal strAppPoolName As String)
        Try
            Using objVDir As DirectoryEntry = New DirectoryEntry(strMetabasePath)

            Dim objClass As String = objVDir.SchemaClassName.ToString()

            If objClass.EndsWith("VirtualDir") Then
                Dim objParams(2) As Object
                'AppCreate3 has the ability to specify an existing app pool.
                objParams(0) = 0
                objParams(1) = strAppPoolName
                objParams(2) = True

                objVDir.Invoke("AppCreate3", objParams)

                'We need this in order to change the AppIsolated property to 2.
                'This tells IIS that your ASP.NET application will run in an isolated process. 2 = Pooled.
                objVDir.Properties("AppIsolated")(0) = "2"
                objVDir.CommitChanges()

            Else
                Throw New Exception("Only virtual directories can be assigned to application pools")
            End If
            End Using
        Catch e As Exception
            Throw New Exception("Failed in AssignVDirToAppPool with the following exception: " + e.Message)
        End Try
    End Sub


    Private Shared Function AppPoolExists(ByVal strMetabasePath As String, ByVal strAppPoolName As String) As Boolean
        ' The pool is looked up as a child entry "<path>/<name>".
        strMetabasePath = (strMetabasePath + "/") + strAppPoolName

        Dim bRet As Boolean = False

        If DirectoryEntry.Exists(strMetabasePath) Then
            bRet = True
        End If

        Return bRet
    End Function
End Class
