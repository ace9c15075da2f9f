' Builds AutoprovProfile objects from scheme and parameter tables, and looks up profiles cached in
' HttpApplicationState under "Application_Profiles". GetAllProfiles pairs each scheme row with its
' active default-values row and its active group-parameter row. GetProfile and GetSchemes only
' read that cached list, so they need a current HTTP request, and they return empty results until
' the list has been stored.
Imports System.Collections.Generic
Imports System.Web

Public Class Profiles
    Public Shared Function GetAllProfiles(ByVal dtSchemes As System.Data.DataTable, ByVal dtParams As System.Data.DataTable) As List(Of Structures.AutoprovProfile)
        Dim aprProfiles As New List(Of Structures.AutoprovProfile)
        Dim newAtpProfile01 As Structures.AutoprovProfile
        Dim sDefaultValues As String
        Dim sSkipList As String

        For Each drSchemes As DataRow In dtSchemes.Rows
            sDefaultValues = ""
            sSkipList = ""
            Dim drValues As DataRow() = dtParams.Select(String.Format("Active=1 AND SchemeGUID='{0}' AND ParamsType={1}", drSchemes("GUID"), Structures.AutoprovProfile.ValuesType.DefaultValues))
            Dim drSkipList As DataRow() = dtParams.Select(String.Format("Active=1 AND SchemeGUID='{0}' AND ParamsType={1}", drSchemes("GUID"), Structures.AutoprovProfile.ValuesType.GroupParams))
            ' If several rows are active for a scheme, only the first is used; if none is, an
            ' empty string is passed.
            If drValues.Length > 0 Then sDefaultValues = drValues(0)("Params")
            ' The GroupParams row supplies the skip-list text given to the constructor.
            If drSkipList.Length > 0 Then sSkipList = drSkipList(0)("Params")

            newAtpProfile01 = New Structures.AutoprovProfile(drSchemes, sDefaultValues, sSkipList)

            aprProfiles.Add(newAtpProfile01)
        Next drSchemes

        Return aprProfiles
    End Function

    Public Shared Function GetProfile(ByVal schemeGUID As String) As Structures.AutoprovProfile
        ' HttpContext.Current is Nothing outside an ASP.NET request, so this line needs a request
        ' to be running.
        Dim app As HttpApplicationState = HttpContext.Current.Application
        Dim aprProfiles As List(Of Structures.AutoprovProfile) = app.Item("Application_Profiles")
        ' When no cached profile has the GUID or the list is absent, a freshly constructed profile
        ' is returned rather than Nothing.
        Dim newAtpProfile As New Structures.AutoprovProfile

        If aprProfiles IsNot Nothing Then
            For Each profileItem As Structures.AutoprovProfile In aprProfiles
                If profileItem.Scheme.GUID = schemeGUID Then
                    newAtpProfile = profileItem
                    Exit For
                End If
            Next profileItem
        End If

        Return newAtpProfile
    End Function

    ''' <summary>
    ''' Returns the schemes in cache order, or an empty list when nothing is cached.
    ''' </summary>
    Public Shared Function GetSchemes() As List(Of Structures.Scheme)
        Dim newSchemeList As New List(Of Structures.Scheme)
        Dim app As HttpApplicationState = HttpContext.Current.Application
        Dim aprProfiles As List(Of Structures.AutoprovProfile) = app.Item("Application_Profiles")

        If Not aprProfiles Is Nothing Then
            For Each profileItem As Structures.AutoprovProfile In aprProfiles
                newSchemeList.Add(profileItem.Scheme)
            Next profileItem
        End If

        Return newSchemeList
    End Function
End Class
