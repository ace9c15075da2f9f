Imports Xunit

''' <summary>The program starts: first request, login, the session gate, the captcha.</summary>
<Collection("site")>
Public Class StartTests
    Private ReadOnly site As SiteFixture

    Public Sub New(site As SiteFixture)
        Me.site = site
    End Sub

    <Fact>
    Public Sub FirstRequestCreatesSchemaAndDefaultAgent()
        Dim page = New WebSession(site).Get("editor/builder/login.aspx")
        Assert.Equal(200, page.Status)
        Assert.Equal("1", site.Scalar("SELECT COUNT(*) FROM ninja_agents WHERE LoginName='1' AND LoginPsw='1' AND Deleted=0"))
        Assert.Equal("1", site.Scalar("SELECT COUNT(*) FROM ninja_configuration"))
    End Sub

    <Fact>
    Public Sub LoginLandsOnSchemesInsideTheEditorMaster()
        Dim page = New WebSession(site).Login()
        Assert.Contains("/editor/phone_params/schemes.aspx", page.Url)
        Assert.Contains("system/configuration.aspx", page.Body)
    End Sub

    <Fact>
    Public Sub WrongPasswordStaysOnLogin()
        Dim page = New WebSession(site).Login("1", "wrong")
        Assert.Contains("/editor/builder/login.aspx", page.Url)
        Assert.DoesNotContain("system/configuration.aspx", page.Body)
    End Sub

    <Fact>
    Public Sub PageWithoutSessionGoesToErrorPage()
        Dim page = New WebSession(site).Get("editor/phone_params/schemes.aspx")
        Assert.Contains("/editor/builder/error.aspx", page.Url)
    End Sub

    <Fact>
    Public Sub CaptchaIsAnImageOfTheAskedSize()
        Dim s As New WebSession(site)
        s.Get("editor/builder/login.aspx")
        Dim img = s.Get("editor/builder/captcha.aspx?w=80&h=30")
        Assert.Equal("image/jpeg", img.ContentType)
        Using bmp As New Drawing.Bitmap(New IO.MemoryStream(img.Bytes))
            Assert.Equal(80, bmp.Width)
            Assert.Equal(30, bmp.Height)
        End Using
    End Sub
End Class
