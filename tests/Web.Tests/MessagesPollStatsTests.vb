Imports Xunit

''' <summary>The popups of a scheme for its messages and its poll statistics (messageEditor.aspx, pollStats.aspx).</summary>
<Collection("site")>
Public Class MessagesPollStatsTests
    Private ReadOnly site As SiteFixture

    Public Sub New(site As SiteFixture)
        Me.site = site
    End Sub

    Private Function OpenEditor(s As WebSession, schemeGUID As String) As Resp
        s.Login()
        Return s.Get("editor/phone_params/messageEditor.aspx?type=1&sid=" & schemeGUID & "&gid=&aid=")
    End Function

    <Fact>
    Public Sub NextStoresTheMessageWithItsSettings()
        Dim s As New WebSession(site)
        Dim page = OpenEditor(s, "msgScheme1")
        Dim limit = Date.Today.AddDays(2)
        s.Click(page, "btn_Next", New Dictionary(Of String, String) From {
                {"rEditor", Uri.EscapeDataString("<b>Hello phones</b>")}, {"tBox_Width", "500"}, {"tBox_Height", "250"}, {"cBox_Modal", "on"},
                {"tBox_FadeInMS", "300"}, {"rDatePick_DateLimit", limit.ToString("yyyy-MM-dd")},
                {"tBox_MessageDateLimitHour", "13"}, {"tBox_MessageDateLimitMinutes", "45"}})

        Dim rows = site.Sql("SELECT p.MessageLevel, p.MessageDateLimit, m.Message, m.Width, m.Height, m.Modal, m.FadeInMS, m.FormBorder " &
                            "FROM ninja_poll_messages p JOIN ninja_message_editor m ON m.GUID=p.MessageEditorGUID WHERE p.SchemeGUID='msgScheme1'")
        Assert.Single(rows)
        Assert.Equal({"1", limit.ToString("yyyy-MM-dd") & " 13:45:00", "<b>Hello phones</b>", "500", "250", "1", "300", "0"},
                     rows(0).Split(ControlChars.Tab))
    End Sub

    <Fact>
    Public Sub InvalidNumberIsRefused()
        Dim s As New WebSession(site)
        Dim page = OpenEditor(s, "msgScheme2")
        Dim badNumber = s.Click(page, "btn_Next", New Dictionary(Of String, String) From {{"tBox_Width", "wide"}})
        Assert.Contains("messageEditor_001', 1, 0)", badNumber.Body)
        Assert.Equal("0", site.Scalar("SELECT COUNT(*) FROM ninja_poll_messages WHERE SchemeGUID='msgScheme2'"))
    End Sub

    <Fact>
    Public Sub PollCountsOfTheChosenPeriodAppearInGridAndExport()
        Dim s As New WebSession(site)
        s.Login()
        site.Sql("INSERT INTO ninja_poll_counter (GUID, SchemeGUID, PollCount, CreatedDate) VALUES " &
                 "('pcStat1', 'statScheme', 4242, NOW() - INTERVAL 2 HOUR), ('pcStat2', 'statScheme', 3131, NOW() - INTERVAL 3 DAY)")

        Dim day = s.Get("editor/phone_params/pollStats.aspx?sid=statScheme&top_width=1200")
        Assert.Contains(">4242<", day.Body)
        Assert.DoesNotContain("3131", day.Body)
        Dim dayExport = s.Click(day, "btn_export")
        Assert.Contains("attachment", dayExport.Headers("content-disposition"))
        Assert.Contains(";4242", dayExport.Body)
        Assert.DoesNotContain("3131", dayExport.Body)

        Dim week = s.PostBack(day, "rad_period", "", New Dictionary(Of String, String) From {{"rad_period", "7"}})
        Assert.Contains(">3131<", week.Body)
        Assert.Contains(";3131", s.Click(week, "btn_export").Body)
    End Sub
End Class
