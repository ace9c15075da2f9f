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
        site.Sql("UPDATE ninja_agents SET Rights='21;82', Schemes='agenttestscheme1' WHERE LoginName='1'")
        Dim guid = site.Scalar("SELECT GUID FROM ninja_agents WHERE LoginName='1'")
        Dim page = s.Get("editor/system/agent.aspx?GUID=" & guid)
        Assert.Equal(200, page.Status)
        Assert.Matches("<input[^>]*value=""1""[^>]*name=""[^""]*tBox_LoginName""", page.Body)
        Assert.Matches("li_Write_82""[^>]*checked", page.Body)
        Assert.Matches("<option value=""agenttestscheme1"">Agent test scheme</option>", page.Body)
    End Sub

    <Fact>
    Public Sub AgentPopupSavesNamesRightsAndSchemes()
        Dim s As New WebSession(site)
        s.Login()
        site.Sql("INSERT INTO ninja_agents (GUID, Active, IsSuperAdmin, Rights, Schemes, LoginName, LoginPsw, Firstname, Lastname, Email, Deleted) " &
                 "VALUES ('agenttestagent2', 1, 0, '21', '', 'second', 'pw2', 'Old', 'Name', '', 0)")
        site.Sql("INSERT INTO ninja_schemes (GUID, Description, phoneId, ACSServer, Deleted) VALUES " &
                 "('agenttestscheme2a', 'Scheme 2a', 'agenttestphone2a', '', 0), ('agenttestscheme2b', 'Scheme 2b', 'agenttestphone2b', '', 0)")
        Dim page = s.Get("editor/system/agent.aspx?GUID=agenttestagent2")
        Dim refused = s.Click(page, "btn_Save", New Dictionary(Of String, String) From {{"tBox_LoginName", "1"}, {"tBox_Firstname", "Second"}})
        Assert.Contains("alert(", refused.Body)
        Assert.Equal("Old", site.Scalar("SELECT Firstname FROM ninja_agents WHERE GUID='agenttestagent2'"))

        Dim saved = s.Click(refused, "btn_Save", New Dictionary(Of String, String) From {
            {"tBox_Firstname", "Second"}, {"tBox_Lastname", "Agent"}, {"RB_21", "li_NonE_21"}, {"RB_22", "li_Write_22"}, {"RB_31", "li_Read_31"},
            {"list_availableSchemes", "agenttestscheme2a"}})
        Dim closed = s.Click(saved, "btn_SaveAndClose", New Dictionary(Of String, String) From {{"list_availableSchemes", "agenttestscheme2b"}})
        Assert.Matches("name=""ctl00\$hid_update""[^>]*value=""1""", closed.Body)
        Assert.Contains("w.close(true)", closed.Body)
        Assert.Equal("Second" & vbTab & "Agent" & vbTab & "22;31" & vbTab & "agenttestscheme2a;agenttestscheme2b" & vbTab & "pw2",
                     site.Sql("SELECT Firstname, Lastname, Rights, Schemes, LoginPsw FROM ninja_agents WHERE GUID='agenttestagent2'")(0))
    End Sub

    <Fact>
    Public Sub AgentRightsTableOfAFreshDatabaseListsTheProgramsRights()
        Using fresh As New SiteFixture
            Dim s As New WebSession(fresh)
            s.Login()
            Dim page = s.Get("editor/system/agent.aspx?GUID=" & fresh.Scalar("SELECT GUID FROM ninja_agents WHERE LoginName='1'"))
            For Each right As Consts.Rights In [Enum].GetValues(GetType(Consts.Rights))
                Assert.Contains(String.Format("lbl_func_{0}"">{1}</span>", CInt(right), right), page.Body)
            Next
            Assert.Contains("lbl_availableSchemes"">availableSchemes: " & fresh.Scalar("SELECT COUNT(*) FROM ninja_schemes") & "</span>", page.Body)
        End Using
    End Sub
End Class
