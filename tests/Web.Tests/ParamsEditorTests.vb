Imports Xunit

''' <summary>The params editor popup of a scheme (paramsEditor.aspx with one paramsEditorGroup.ascx per tab).</summary>
<Collection("site")>
Public Class ParamsEditorTests
    Private ReadOnly site As SiteFixture

    Public Sub New(site As SiteFixture)
        Me.site = site
    End Sub

    <Fact>
    Public Sub SavedValueLandsInTheSchemesParams()
        Dim s As New WebSession(site)
        s.Login()
        Dim url = "editor/phone_params/paramsEditor.aspx?sid=peScheme&top_width=1200"
        Dim page = s.Get(url)
        Assert.Contains("Max proxies", page.Body)

        s.Click(page, "btn_Save", New Dictionary(Of String, String) From {{"grp_system$tBox_0", "4"}})
        Dim params = site.Scalar("SELECT params FROM ninja_params WHERE SchemeGUID='peScheme' AND paramsType=0 AND active=1 AND Deleted=0")
        Assert.Contains("MaxProxies=4|", params)
        Assert.Contains("value=""4""", s.Get(url).Body)

        ' the scheme's accounts get one SIP row per proxy
        site.Sql("INSERT INTO ninja_accounts (GUID,SchemeGUID,GroupGUID,active,description,pollIndex,intUsername,intPassword,pcInfo,CostUnit,Deleted) " &
                 "VALUES (@p0,@p1,@p2,1,'A',0,'','','','',0)", "peAccount", "peScheme", "peGroup")
        Dim account = s.Get("editor/phone_params/account.aspx?sid=peScheme&gid=peGroup&aid=peAccount").Body
        Assert.Contains("rGrid$mtv$i3$", account)
        Assert.DoesNotContain("rGrid$mtv$i4$", account)
    End Sub
End Class
