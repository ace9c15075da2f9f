Imports System.IO
Imports Xunit

''' <summary>The scheme popups params.aspx (GlobalSet params), brandFiles.aspx and brandSetup.aspx.</summary>
<Collection("site")>
Public Class BrandTests
    Private ReadOnly site As SiteFixture

    Public Sub New(site As SiteFixture)
        Me.site = site
        Call New WebSession(site).Get("editor/builder/login.aspx") ' the first request makes the schema
    End Sub

    Private Function Open(s As WebSession, page As String, schemeGUID As String) As Resp
        s.Login()
        Return s.Get("editor/phone_params/" & page & ".aspx?sid=" & schemeGUID & "&top_width=1000")
    End Function

    Private Function GlobalSet(guid As String) As String
        Return site.Sql("SELECT active, params, Deleted FROM ninja_params WHERE paramsType=3 AND GUID=@p0", guid)(0)
    End Function

    <Fact>
    Public Sub ParamsInsertIsListed()
        Dim s As New WebSession(site)
        Dim form = s.Click(Open(s, "params", "parIns"), "mtv$ct$ctl01")
        Dim page = s.Click(form, "mtv$ins$u", New Dictionary(Of String, String) From {{"mtv$ins$e2", "on"}, {"mtv$ins$e3", "\A\B=1::\C=2"}})
        Assert.Equal("1" & vbTab & "\A\B=1::\C=2" & vbTab & "0", site.Sql("SELECT active, params, Deleted FROM ninja_params WHERE paramsType=3 AND SchemeGUID='parIns'")(0))
        Assert.Contains("\A\B=1::<br>\C=2", page.Body)
    End Sub

    <Fact>
    Public Sub EmptyParamsAreRefused()
        Dim s As New WebSession(site)
        Dim form = s.Click(Open(s, "params", "parEmpty"), "mtv$ct$ctl01")
        Dim page = s.Click(form, "mtv$ins$u")
        Assert.Contains("params_006'", page.Body)
        Assert.Equal("0", site.Scalar("SELECT COUNT(*) FROM ninja_params WHERE SchemeGUID='parEmpty'"))
    End Sub

    <Fact>
    Public Sub ParamsEditFormSavesTheText()
        site.Sql("INSERT INTO ninja_params (GUID, SchemeGUID, active, paramsType, params) VALUES ('parUpd', 'parUpdS', 1, 3, 'old')")
        Dim s As New WebSession(site)
        Dim edit = s.Click(Open(s, "params", "parUpdS"), "mtv$i0$c1")
        s.Click(edit, "mtv$f0$u", New Dictionary(Of String, String) From {{"mtv$f0$e2", "on"}, {"mtv$f0$e3", "new"}})
        Assert.Equal("1" & vbTab & "new" & vbTab & "0", GlobalSet("parUpd"))
    End Sub

    <Fact>
    Public Sub ParamsEditFormKeepsTheStoredValue()
        site.Sql("INSERT INTO ninja_params (GUID, SchemeGUID, active, paramsType, params) VALUES ('parKeep', 'parKeepS', 1, 3, @p0)", "\X=10::\Y=2")
        Dim s As New WebSession(site)
        s.Click(s.Click(Open(s, "params", "parKeepS"), "mtv$i0$c1"), "mtv$f0$u")
        Assert.Equal("1" & vbTab & "\X=10::\Y=2" & vbTab & "0", GlobalSet("parKeep"))
    End Sub

    <Fact>
    Public Sub ParamsDeleteMarksThemDeleted()
        site.Sql("INSERT INTO ninja_params (GUID, SchemeGUID, active, paramsType, params) VALUES ('parDel', 'parDelS', 1, 3, 'gone')")
        Dim s As New WebSession(site)
        s.Click(Open(s, "params", "parDelS"), "mtv$i0$c4")
        Assert.Equal("1" & vbTab & "gone" & vbTab & "1", GlobalSet("parDel"))
    End Sub

    <Fact>
    Public Sub UploadedFileIsListedOnce()
        Dim s As New WebSession(site)
        Dim page = Open(s, "brandFiles", "bfUp")
        Dim listed = s.Upload(page, "upl_file", "logo.png", {1, 2, 3}, "btn_Upload")
        Assert.Equal("logo.png" & vbTab & "3", site.Sql("SELECT FileName, FileSize FROM ninja_files WHERE SchemeGUID='bfUp'")(0))
        Assert.Contains(">logo.png</td>", listed.Body)
        Dim again = s.Upload(page, "upl_file", "logo.png", {4}, "btn_Upload")
        Assert.Contains("brandFiles_014'", again.Body)
        s.Upload(page, "upl_file", "", {}, "btn_Upload")
        Assert.Equal("1", site.Scalar("SELECT COUNT(*) FROM ninja_files WHERE SchemeGUID='bfUp'"))
    End Sub

    <Fact>
    Public Sub FileDownloadsAndDeletes()
        site.Sql("INSERT INTO ninja_files (GUID, SchemeGUID, FileName, FileSize, FileBytes) VALUES ('bfF', 'bfDl', 'a.txt', 5, 'hello')")
        Dim s As New WebSession(site)
        Dim page = Open(s, "brandFiles", "bfDl")
        Dim file = s.Click(page, "mtv$i0$c3")
        Assert.Equal("attachment; filename=a.txt", file.Headers("content-disposition"))
        Assert.Equal("hello", file.Body)
        s.Click(page, "mtv$i0$c4")
        Assert.Equal("0", site.Scalar("SELECT COUNT(*) FROM ninja_files WHERE SchemeGUID='bfDl'"))
    End Sub

    <Fact>
    Public Sub SetupShowsLastBuildAndGivesItsLink()
        Dim guid = SchemesTests.NewScheme(site, "Setup scheme")
        Dim s As New WebSession(site)
        Assert.Contains("No version data available!", Open(s, "brandSetup", guid).Body)
        Directory.CreateDirectory(Path.Combine(site.DataFolder, guid))
        File.WriteAllText(Path.Combine(site.DataFolder, guid, "2.1.0___345___setup.exe"), "MZ")
        Dim page = Open(s, "brandSetup", guid)
        Assert.Contains("version: <b>2.1.0</b> - build: <b>345</b>", page.Body)
        Dim link = s.Click(page, "btn_GenerateLink")
        Assert.Contains("/services.aspx?scheme=" & guid & ".exe</td>", link.Body)
    End Sub

    <Fact>
    Public Sub SetupAndZipWithoutAprGiveTheCodesMessage()
        Dim guid = SchemesTests.NewScheme(site, "No APR scheme")
        Dim s As New WebSession(site)
        Dim page = Open(s, "brandSetup", guid)
        Assert.Contains("'Empty APR buffer'", s.Click(page, "btn_GenerateSoftware").Body)
        Assert.Contains("'Empty APR buffer'", s.Click(page, "btn_GenerateSoftwareZip").Body)
        Assert.Contains("Can not find scheme in the DB!", s.Click(Open(s, "brandSetup", "noSuchScheme"), "btn_GenerateSoftware").Body)
    End Sub

    <Fact>
    Public Sub SetupAttemptTakesThisMachinesAutoprovUrl()
        Dim s As New WebSession(site)
        s.Click(Open(s, "brandSetup", SchemesTests.NewScheme(site, "Autoprov URL scheme")), "btn_GenerateSoftware")
        ' the footer shows the licence's autoprov URL, which the attempt takes from the request (Common.GetAutoprovURL)
        Assert.Contains("autoprov url: http://127.0.0.1/NinjaAutoprov/", s.Get("editor/phone_params/schemes.aspx").Body)
    End Sub
End Class
