' Checks an agent's numeric rights and, when a page may not be shown, hides its controls. Each
' check comes in two forms. One takes a Structures.Agent, where an AgentType below
' Obnorel.AgentType.Administrator passes every check; the other takes a super-admin flag and an
' ArrayList of right numbers. HasPageRights clears the page on failure, while HasRight only
' reports the result.
Imports System.Web
Imports System.Web.UI
Imports System.Web.UI.WebControls

Public Class PageRights
    Public Shared Sub HasPageRights(ByVal agent As Structures.Agent, ByVal hasShowRight As Integer, ByVal hasEditRight As Integer, ByVal noRightText As String)
        ' The two arguments are treated as flags, not right numbers. For example, 0 and 0 give
        ' CBool(0) = False, so an agent whose type is not below Administrator sees the page
        ' cleared; any nonzero value keeps the page.
        If (Not CBool(hasShowRight Or hasEditRight)) AndAlso (Not agent.AgentType < Obnorel.AgentType.Administrator) Then
            ClearPageControls(noRightText)
        End If
    End Sub

    Public Shared Sub HasPageRights(ByVal agentIsSuperAdmin As Boolean, ByVal agentRights As ArrayList, ByVal showRight As Integer, ByVal editRight As Integer, ByVal noRightText As String)
        Dim a As Boolean = agentIsSuperAdmin
        a = a Or agentRights.Contains(showRight)
        a = a Or agentRights.Contains(editRight)

        If Not a Then
            ClearPageControls(noRightText)
        End If

    End Sub

    Public Shared Function HasRight(ByVal agent As Structures.Agent, ByVal right As Integer) As Boolean
        Return (agent.AgentType < Obnorel.AgentType.Administrator) Or agent.Rights.Contains(right)
    End Function

    Public Shared Function HasRight(ByVal agent As Structures.Agent, ByVal rightShow As Integer, ByVal rightEdit As Integer) As Boolean
        Return (agent.AgentType < Obnorel.AgentType.Administrator) Or agent.Rights.Contains(rightShow) Or agent.Rights.Contains(rightEdit)
    End Function

    Public Shared Function HasRight(ByVal agentIsSuperAdmin As Boolean, ByVal agentRights As ArrayList, ByVal right As Integer) As Boolean
        Return agentIsSuperAdmin Or agentRights.Contains(right)
    End Function

    Public Shared Function HasRight(ByVal agentIsSuperAdmin As Boolean, ByVal agentRights As ArrayList, ByVal rightShow As Integer, ByVal rightEdit As Integer) As Boolean
        Return agentIsSuperAdmin Or agentRights.Contains(rightShow) Or agentRights.Contains(rightEdit)
    End Function

    ''' <summary>
    ''' Only the page's top-level controls are hidden, which also stops their children from
    ''' rendering. The current handler must be a Page.
    ''' </summary>
    Public Shared Sub ClearPageControls(ByVal noRightText As String)
        Dim p As Page = CType(HttpContext.Current.Handler, Page)

        For Each c As Control In p.Controls
            c.Visible = False
        Next

        If noRightText > "" Then p.Response.Write(noRightText)
    End Sub

End Class
