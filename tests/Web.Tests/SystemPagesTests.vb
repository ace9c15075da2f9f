Imports System.IO
Imports System.Text
Imports System.Text.RegularExpressions
Imports Xunit

''' <summary>
''' The system pages of the editor menu: licence, configuration and software. No licence can be read here (the
''' crypto stand-in decrypts nothing), so every page runs in its no-valid-licence state.
''' </summary>
<Collection("site")>
Public Class SystemPagesTests
    Private ReadOnly site As SiteFixture

    Public Sub New(site As SiteFixture)
        Me.site = site
    End Sub

    Private ReadOnly Property SiteFolder As String
        Get
            Return Path.GetFullPath(Path.Combine(site.DataFolder, "..", "site"))
        End Get
    End Property

    Private Shared Function Values(ParamArray pairs As String()) As Dictionary(Of String, String)
        Dim d As New Dictionary(Of String, String)
        For i = 0 To pairs.Length - 2 Step 2
            d(pairs(i)) = pairs(i + 1)
        Next
        Return d
    End Function

    <Fact>
    Public Sub LicensePage_FromTheMenu_SaysThereIsNoValidLicence()
        Dim s As New WebSession(site)
        Dim start = s.Login()
        Assert.Contains("system/license.aspx", start.Body)
        Dim page = s.Get("editor/system/license.aspx")
        Assert.Equal(200, page.Status)
        Assert.Contains("License is not valid or can't be found!", page.Body)
    End Sub

    <Fact>
    Public Sub LicenceUpload_RefusesAnotherFileType()
        Dim s As New WebSession(site)
        s.Login()
        Dim answer = s.Upload(s.Get("editor/system/license.aspx"), "upl_Upload", "licence.txt", Encoding.UTF8.GetBytes("txt"), "btn_Load")
        Assert.Contains("Select a valid \"".lic\"" file to upload!", answer.Body)
        Assert.DoesNotContain("License loaded", answer.Body)
    End Sub

    <Fact>
    Public Sub LicenceUpload_StoresAnUnreadableFile_WhichStaysInvalid()
        Dim s As New WebSession(site)
        s.Login()
        Dim content = Encoding.UTF8.GetBytes("not a licence " & Guid.NewGuid().ToString())
        Dim answer = s.Upload(s.Get("editor/system/license.aspx"), "upl_Upload", "mine.LIC", content, "btn_Load")
        Assert.Contains("License loaded successfuly!", answer.Body)
        Assert.Contains("login.aspx", answer.Body)
        Assert.Equal(content, File.ReadAllBytes(Path.Combine(site.DataFolder, "licence.lic")))
        Dim ini = File.ReadAllText(Path.Combine(site.DataFolder, "config.ini"))
        Assert.Contains("<IsSetup>0</IsSetup>", ini)
        Assert.Contains("<connection_string>", ini)
        Assert.Contains("License is not valid or can't be found!", s.Get("editor/system/license.aspx").Body)
    End Sub

    <Fact>
    Public Sub Configuration_ShowsAndSavesTheDownloadSettings()
        Dim s As New WebSession(site)
        s.Login()
        Dim page = s.Get("editor/system/configuration.aspx")
        Assert.Contains("req_page_title", page.Body) ' the fields of system.config
        Dim guid = site.Scalar("SELECT GUID FROM ninja_configuration")
        Assert.Contains(guid, page.Body)
        s.Click(page, "btn_save", Values("tBox_AprTemplatePath", "/tmp/x/template.apr", "tBox_DownloadContentType", "application/x-apr",
                                         "tBox_DownloadFileName", "phone.apr", "cBox_UseCryptedParams", ""))
        Assert.Equal("/tmp/x/template.apr" & vbTab & "application/x-apr" & vbTab & "phone.apr" & vbTab & "0",
                     site.Sql("SELECT AprTemplatePath, DownloadContentType, DownloadFileName, UseCryptedParams FROM ninja_configuration")(0))
        Assert.Contains("/tmp/x/template.apr", s.Get("editor/system/configuration.aspx").Body)
    End Sub

    <Fact>
    Public Sub Configuration_UploadsTheBigLogoAndRemovesIt()
        Dim s As New WebSession(site)
        s.Login()
        Dim logo = Path.Combine(SiteFolder, "images", "LogoBig.jpg")
        Dim jpg As Byte() = {&HFF, &HD8, &HFF, &HE0, 1, 2, 3}
        Dim page = s.Get("editor/system/configuration.aspx")
        s.Upload(page, "upl_LogoBig", "logo.jpg", jpg, "btn_save")
        Assert.Equal(jpg, File.ReadAllBytes(logo))
        Assert.Equal("logo.jpg", site.Scalar("SELECT SettingValue FROM ninja_app_settings WHERE SettingType=1"))
        s.Click(page, "img_RemoveLogoBig")
        Assert.False(File.Exists(logo))
        Assert.Null(site.Scalar("SELECT SettingValue FROM ninja_app_settings WHERE SettingType=1"))
    End Sub

    ''' <summary>Puts a setup (.exe with version info) into the data folder; returns its grid row's button prefix.</summary>
    Private Function AddVersion(s As WebSession, ByRef page As Resp, name As String) As String
        File.Copy(Path.Combine(SiteFolder, "bin", "WebHost.exe"), Path.Combine(site.DataFolder, name), True)
        page = s.Get("editor/system/software.aspx")
        For Each row As Match In Regex.Matches(page.Body, "<tr\b.*?</tr>", RegexOptions.Singleline)
            If row.Value.Contains(">" & name & "<") Then Return Regex.Match(row.Value, "rGrid_brand0\$mtv\$i\d+\$").Value
        Next
        Return Nothing
    End Function

    <Fact>
    Public Sub Software_ListsTheVersionsAndSelectsTheTemplate()
        Dim s As New WebSession(site)
        s.Login()
        Dim page As Resp = Nothing
        Dim row = AddVersion(s, page, "Select_" & Guid.NewGuid().ToString("N") & ".exe")
        Assert.NotNull(row)
        Dim path = site.DataFolder & Regex.Match(page.Body, ">(Select_\w+\.exe)<").Groups(1).Value
        s.Click(page, row & "c4")
        Assert.Equal(path, site.Scalar("SELECT SettingValue FROM ninja_app_settings WHERE SettingType=2"))
    End Sub

    <Fact>
    Public Sub Software_DeletesAVersion()
        Dim s As New WebSession(site)
        s.Login()
        Dim page As Resp = Nothing
        Dim name = "Delete_" & Guid.NewGuid().ToString("N") & ".exe"
        Dim row = AddVersion(s, page, name)
        Dim answer = s.Click(page, row & "c6")
        Assert.False(File.Exists(Path.Combine(site.DataFolder, name)))
        Assert.DoesNotContain(name, answer.Body)
    End Sub

    <Fact>
    Public Sub Software_SetupWithoutASchemeAsksForOne()
        Dim s As New WebSession(site)
        s.Login()
        Dim page As Resp = Nothing
        Dim row = AddVersion(s, page, "Setup_" & Guid.NewGuid().ToString("N") & ".exe")
        Dim answer = s.Click(page, row & "c5")
        ' the warning the setup command shows (the same text stands in the page's script, outside $(function(){...}))
        Assert.Matches("\$\(function\(\)\{showInfobox\('[^']*editor_builder_system_software_011', 1, 0\);\}\);", answer.Body)
        Assert.Contains("text/html", answer.ContentType)
    End Sub

    <Fact>
    Public Sub Software_AnAgentWithoutSchemesIsOfferedNone()
        SchemesTests.NewScheme(site, "0 Not this agent's")
        site.Sql("INSERT INTO ninja_agents (GUID, Active, IsSuperAdmin, Rights, Schemes, LoginName, LoginPsw, Firstname, Lastname, Email, CreatedDate) " &
                 "VALUES ('softAgent', 1, 0, '81', '', 'sa', 'sa', 'Soft', 'Agent', '', NOW())")
        Dim s As New WebSession(site)
        s.Login("sa", "sa")
        Dim list = Regex.Match(s.Get("editor/system/software.aspx").Body, "<select[^>]*dd_brand0_scheme.*?</select>", RegexOptions.Singleline).Value
        Assert.Single(Regex.Matches(list, "<option"))
    End Sub

    <Fact>
    Public Sub Software_WithoutLicenceTheUpdateIsOffAndSaysWhy()
        Dim s As New WebSession(site)
        s.Login()
        Dim page = s.Get("editor/system/software.aspx")
        Dim button = Regex.Match(page.Body, "<input\b[^>]*btn_brand0_UpdateSoftware[^>]*>").Value
        Assert.Contains("aspNetDisabled", button)
        Assert.Contains("sync_.png", button)
        ' the page's text for a brand without software to download (string 6 of the page)
        Assert.Matches("lbl_brand0_DownloadInfo"">[^<]*editor_builder_system_software_006</span>", page.Body)
    End Sub
End Class
