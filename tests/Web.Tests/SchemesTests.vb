Imports System.Text.RegularExpressions
Imports Xunit

''' <summary>The schemes page (the page login lands on): its grid, filters, commands and popups.</summary>
<Collection("site")>
Public Class SchemesTests
    Private ReadOnly site As SiteFixture
    ' Names start with a digit: the alpha index "0-9" then lists only this class's schemes.
    Private Const List As String = "editor/phone_params/schemes.aspx?alphaIndex=0"

    Public Sub New(site As SiteFixture)
        Me.site = site
        Call New WebSession(site).Get("editor/builder/login.aspx") ' the first request makes the schema
    End Sub

    ''' <summary>A scheme row as the page stores it; returns its GUID.</summary>
    Friend Shared Function NewScheme(site As SiteFixture, description As String, Optional deleted As Integer = 0) As String
        Dim guid = Global.System.Guid.NewGuid().ToString("N")
        site.Sql("INSERT INTO ninja_schemes (GUID, Description, active, phoneId, ACSServer, Deleted) VALUES (@p0, @p1, 1, @p0, '', @p2)", guid, description, deleted)
        Return guid
    End Function

    ''' <summary>The name prefix of the grid row that shows this scheme, e.g. "mtv$i2$".</summary>
    Private Shared Function Row(page As Resp, guid As String) As String
        Dim at = page.Body.IndexOf(">" & guid & "</td>")
        Dim m = Regex.Matches(page.Body.Substring(0, at), "_mtv_i(\d+)""")
        Return "mtv$i" & m(m.Count - 1).Groups(1).Value & "$"
    End Function

    Private Function Open(s As WebSession) As Resp
        s.Login()
        Return s.Get(List)
    End Function

    <Fact>
    Public Sub InsertFormAddsAListedScheme()
        Dim s As New WebSession(site)
        Dim form = s.Click(Open(s), "mtv$ct$ctl01")
        Dim page = s.Click(form, "mtv$ins$c0u", New Dictionary(Of String, String) From {{"mtv$ins$e13", "0 Added scheme"}})
        Dim row = site.Sql("SELECT active, Deleted, LENGTH(phoneId) FROM ninja_schemes WHERE Description='0 Added scheme'")
        Assert.Equal({"1" & vbTab & "0" & vbTab & "32"}, row)
        Assert.Contains(">0 Added scheme</td>", page.Body)
    End Sub

    <Fact>
    Public Sub EmptyOrTakenNameIsRefused()
        NewScheme(site, "0 Taken")
        Dim s As New WebSession(site)
        Dim form = s.Click(Open(s), "mtv$ct$ctl01")
        Dim empty = s.Click(form, "mtv$ins$c0u")
        Assert.Contains("schemes_038'", empty.Body)
        Dim taken = s.Click(form, "mtv$ins$c0u", New Dictionary(Of String, String) From {{"mtv$ins$e13", "0 Taken"}})
        Assert.Contains("schemes_040'", taken.Body)
        Assert.Equal("1", site.Scalar("SELECT COUNT(*) FROM ninja_schemes WHERE Description IN ('', '0 Taken')"))
    End Sub

    <Fact>
    Public Sub InlineEditSavesTheScheme()
        Dim guid = NewScheme(site, "0 Before edit")
        Dim s As New WebSession(site)
        Dim page = Open(s)
        Dim r = Row(page, guid)
        Dim edit = s.Click(page, r & "c0")
        Assert.Contains("zclip_copy=""" & guid & """", edit.Body)
        s.Click(edit, r & "c0u", New Dictionary(Of String, String) From {{r & "e13", "0 After edit"}, {r & "tBox_validUntil", "2031-02-03"}})
        Assert.Equal("0 After edit" & vbTab & "2031-02-03 00:00:00", site.Sql("SELECT Description, validUntil FROM ninja_schemes WHERE GUID=@p0", guid)(0))
    End Sub

    <Fact>
    Public Sub DeleteMarksTheSchemeAndRestoreClearsIt()
        Dim guid = NewScheme(site, "0 To delete")
        Dim s As New WebSession(site)
        Dim page = Open(s)
        Dim deleted = s.Click(page, Row(page, guid) & "c37")
        Assert.Equal("1", site.Scalar("SELECT Deleted FROM ninja_schemes WHERE GUID=@p0", guid))
        s.Click(deleted, Row(deleted, guid) & "c37")
        Assert.Equal("0", site.Scalar("SELECT Deleted FROM ninja_schemes WHERE GUID=@p0", guid))
    End Sub

    <Fact>
    Public Sub RemoveDropsADeletedSchemeWithItsParamsAndGroups()
        Dim guid = NewScheme(site, "0 To remove", 1)
        site.Sql("INSERT INTO ninja_params (GUID, SchemeGUID, params) VALUES ('rmP', @p0, 'x'); INSERT INTO ninja_groups (GUID, SchemeGUID, description, params) VALUES ('rmG', @p0, 'g', '')", guid)
        Dim s As New WebSession(site)
        Dim page = Open(s)
        s.Click(page, Row(page, guid) & "c38")
        Assert.Equal("0", site.Scalar("SELECT (SELECT COUNT(*) FROM ninja_schemes WHERE GUID=@p0) + (SELECT COUNT(*) FROM ninja_params WHERE SchemeGUID=@p0) + (SELECT COUNT(*) FROM ninja_groups WHERE SchemeGUID=@p0)", guid))
    End Sub

    <Fact>
    Public Sub ExportDownloadsTheSchemeAsBin()
        Dim guid = NewScheme(site, "0 Exported")
        Dim s As New WebSession(site)
        Dim page = Open(s)
        Dim file = s.Click(page, Row(page, guid) & "c36")
        Assert.Matches("attachment; filename=export_scheme_.*\.bin", file.Headers("content-disposition"))
        Assert.True(file.Bytes.Length > 0)
        Assert.NotEqual(AscW("<"c), CInt(file.Bytes(0)))
    End Sub

    <Fact>
    Public Sub DuplicateCopiesParamsGroupsAndAccounts()
        Dim guid = NewScheme(site, "0 Original")
        site.Sql("INSERT INTO ninja_params (GUID, SchemeGUID, active, paramsType, params) VALUES ('dupP', @p0, 1, 0, 'A=1'); " &
                 "INSERT INTO ninja_groups (GUID, SchemeGUID, description, params) VALUES ('dupG', @p0, 'Group', ''); " &
                 "INSERT INTO ninja_accounts (GUID, SchemeGUID, GroupGUID, description, intUsername, intPassword, pcInfo, CostUnit) VALUES ('dupA', @p0, 'dupG', 'Acc', 'u', 'p', '', '')", guid)
        ' an account of a deleted group is left out of the copy
        site.Sql("INSERT INTO ninja_groups (GUID, SchemeGUID, description, params, Deleted) VALUES ('dupD', @p0, 'Gone', '', 1); " &
                 "INSERT INTO ninja_accounts (GUID, SchemeGUID, GroupGUID, description, intUsername, intPassword, pcInfo, CostUnit) VALUES ('dupB', @p0, 'dupD', 'Acc gone', 'u', 'p', '', '')", guid)
        Dim s As New WebSession(site)
        s.Click(Open(s), "btn_DuplicateScheme", New Dictionary(Of String, String) From {{"hid_ExportSchemeGUID", guid}, {"rad_DuplicateScheme", "3"}})
        Dim copy = site.Scalar("SELECT GUID FROM ninja_schemes WHERE Description='0 Original [DUPL]'")
        Assert.NotNull(copy)
        Assert.Equal("A=1", site.Scalar("SELECT params FROM ninja_params WHERE SchemeGUID=@p0", copy))
        Assert.Equal("Acc" & vbTab & "Group", site.Sql("SELECT a.description, g.description FROM ninja_accounts a JOIN ninja_groups g ON g.GUID=a.GroupGUID WHERE a.SchemeGUID=@p0 AND g.SchemeGUID=@p0", copy)(0))
        Assert.Equal("1", site.Scalar("SELECT COUNT(*) FROM ninja_accounts WHERE SchemeGUID=@p0", copy))
    End Sub

    <Fact>
    Public Sub AgentFilterShowsOnlyTheAgentsSchemes()
        Dim mine = NewScheme(site, "0 Agent owns"), other = NewScheme(site, "0 Agent lacks")
        site.Sql("INSERT INTO ninja_agents (GUID, Active, IsSuperAdmin, Rights, Schemes, LoginName, LoginPsw, Firstname, Lastname, Email, CreatedDate) " &
                 "VALUES ('filterAgent', 1, 0, '21', @p0, 'fa', 'fa', 'Fil', 'Ter', '', NOW())", mine)
        Dim s As New WebSession(site)
        Dim page = s.PostBack(Open(s), "dd_Agents", "", New Dictionary(Of String, String) From {{"dd_Agents", "filterAgent"}})
        Assert.Contains(">0 Agent owns</td>", page.Body)
        Assert.DoesNotContain(">0 Agent lacks</td>", page.Body)
    End Sub

    <Fact>
    Public Sub AlphaIndexFiltersTheList()
        NewScheme(site, "0 Digit scheme")
        NewScheme(site, "Q letter scheme")
        Dim s As New WebSession(site)
        s.Login()
        Dim q = s.Get("editor/phone_params/schemes.aspx?alphaIndex=Q")
        Assert.Contains(">Q letter scheme</td>", q.Body)
        Assert.DoesNotContain(">0 Digit scheme</td>", q.Body)
    End Sub

    <Fact>
    Public Sub RowIconsOpenThePopupsOfTheScheme()
        Dim guid = NewScheme(site, "0 Popups")
        Dim quoted = NewScheme(site, "0 Bob's popups")
        Dim s As New WebSession(site)
        Dim page = Open(s)
        Assert.Contains("showDuplicateScheme('" & quoted & "', '0 Bob&amp;#39;s popups')", page.Body)
        Assert.Contains("xwcg.aspx?", page.Body)
        Assert.Contains("showMessageEditor(false, 1, '" & guid & "'", page.Body)
        For Each popup In {"params", "paramsEditor", "accounts", "contacts", "brandFiles", "brandSetup", "pollStats"}
            Dim type = Regex.Match(page.Body, "if \(type==(\d+)\) url = ""../../editor/phone_params/" & popup & ".aspx""").Groups(1).Value
            Assert.Contains("showDetails(" & type & ", '" & guid & "', '0 Popups')", page.Body)
            Dim window = s.Get("editor/phone_params/" & popup & ".aspx?sid=" & guid & "&top_width=1000")
            Assert.Equal(200, window.Status)
            Assert.Contains("value=""" & guid & """", window.Body)
        Next
    End Sub

    <Fact>
    Public Sub HiddenPollReloadDoesNothingWithoutLicence()
        Dim guid = NewScheme(site, "0 No reload")
        Dim s As New WebSession(site)
        Dim page = Open(s)
        ' Without a licence the poll-reload column is not visible; its button, posted anyway, is refused.
        Dim reload = Regex.Match(page.Body, "name=""([^""]*" & Regex.Escape(Row(page, guid)) & "c\d+)""[^>]*ico16_reload\.png").Groups(1).Value
        Assert.NotEqual("", reload)
        s.Click(page, reload)
        Assert.Equal("0", site.Scalar("SELECT COUNT(*) FROM ninja_poll_reload WHERE SchemeGUID=@p0", guid))
    End Sub
End Class
