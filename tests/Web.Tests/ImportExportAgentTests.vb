Imports Xunit

''' <summary>Import/export of the data sets and the agent popup.</summary>
<Collection("site")>
Public Class ImportExportAgentTests
    Private ReadOnly site As SiteFixture

    Public Sub New(site As SiteFixture)
        Me.site = site
    End Sub

    <Fact>
    Public Sub ExportDownloadHoldsTheAgentsAndImportsBack()
        Dim s As New WebSession(site)
        s.Login()
        site.Sql("INSERT INTO ninja_agents (GUID, Active, IsSuperAdmin, Rights, Schemes, LoginName, LoginPsw, Firstname, Lastname, Email, Deleted) " &
                 "VALUES ('exporttestagent', 1, 0, '', '', 'exporter', 'pw', 'Ex', 'Porter', 'ex@example.org', 0)")
        Dim page = s.Get("editor/system/importExport.aspx")
        Dim file = s.Click(page, "btn_Export")
        Assert.Contains("attachment", file.Headers("content-disposition"))
        Assert.True(file.Bytes.Length > 0)

        site.Sql("DELETE FROM ninja_agents WHERE GUID='exporttestagent'")
        Dim result = s.Upload(page, "upl_Import", "export.bin", file.Bytes, "btn_Import")
        Assert.Matches("showInfobox\('[^']*', 0,", result.Body)
        Assert.Equal("exporter", site.Scalar("SELECT LoginName FROM ninja_agents WHERE GUID='exporttestagent'"))
    End Sub

    <Fact>
    Public Sub ImportOfAWrongFileIsRefused()
        Dim s As New WebSession(site)
        s.Login()
        Dim page = s.Get("editor/system/importExport.aspx")
        Dim agents = site.Scalar("SELECT COUNT(*) FROM ninja_agents")
        Dim result = s.Upload(page, "upl_Import", "wrong.bin", Text.Encoding.UTF8.GetBytes("not an export"), "btn_Import")
        Assert.Matches("showInfobox\('[^']*', 1,", result.Body)
        Assert.Equal(agents, site.Scalar("SELECT COUNT(*) FROM ninja_agents"))
    End Sub

    <Fact>
    Public Sub AgentPageShowsAgentOneWithRightsAndSchemes()
        Dim s As New WebSession(site)
        s.Login()
        site.Sql("INSERT INTO ninja_schemes (GUID, Description, phoneId, ACSServer, Deleted) VALUES ('agenttestscheme1', 'Agent test scheme', 'agenttestphone1', '', 0)")
        site.Sql("UPDATE ninja_agents SET Rights='21;72', Schemes='agenttestscheme1' WHERE LoginName='1'")
        Dim guid = site.Scalar("SELECT GUID FROM ninja_agents WHERE LoginName='1'")
        Dim page = s.Get("editor/system/agent.aspx?GUID=" & guid)
        Assert.Equal(200, page.Status)
        Assert.Matches("<input[^>]*value=""1""[^>]*name=""[^""]*tBox_LoginName""", page.Body)
        Assert.Matches("li_Write_72""[^>]*checked", page.Body)
        Assert.Matches("<option value=""agenttestscheme1"">Agent test scheme</option>", page.Body)
    End Sub
End Class
