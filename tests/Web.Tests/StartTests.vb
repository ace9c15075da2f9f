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
        Assert.Equal("text/html; charset=utf-8", page.ContentType)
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

    ''' <summary>After a failed login the captcha shows its code: far more pixels stand out from the background (#ddd) than without one.</summary>
    <Fact>
    Public Sub CaptchaShowsItsCodeInAnImageOfTheAskedSize()
        Dim s As New WebSession(site)
        s.Get("editor/builder/login.aspx")
        Dim noCode = Marked(s.Get("editor/builder/captcha.aspx?w=200&h=80"))
        s.Login("1", "wrong")
        Dim img = s.Get("editor/builder/captcha.aspx?w=200&h=80")
        Assert.Equal("image/jpeg", img.ContentType)
        Assert.True(Marked(img) > 3 * noCode, Marked(img) & " / " & noCode)
    End Sub

    Private Shared Function Marked(img As Resp) As Integer
        Using bmp As New Drawing.Bitmap(New IO.MemoryStream(img.Bytes))
            Assert.Equal(200, bmp.Width)
            Assert.Equal(80, bmp.Height)
            For x = 0 To bmp.Width - 1
                For y = 0 To bmp.Height - 1
                    Dim c = bmp.GetPixel(x, y)
                    If Math.Abs(c.R - 221) + Math.Abs(c.G - 221) + Math.Abs(c.B - 221) > 30 Then Marked += 1
                Next
            Next
        End Using
    End Function
End Class
