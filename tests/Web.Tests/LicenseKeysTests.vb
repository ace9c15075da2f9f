Imports System.Text.RegularExpressions
Imports Xunit

''' <summary>The licence-key pages, reached by their URLs (the menu shows them only with a licensing licence).</summary>
<Collection("site")>
Public Class LicenseKeysTests
    Private ReadOnly site As SiteFixture

    Public Sub New(site As SiteFixture)
        Me.site = site
    End Sub

    ''' <summary>Puts a key record into the table and returns its GUID.</summary>
    Private Function AddKey(customerNumber As String, licenseKey As String) As String
        Dim keyGuid = "lk" & System.Guid.NewGuid().ToString("N").Substring(0, 20)
        site.Sql("INSERT INTO ninja_keys_license_codes (GUID, CustomerNumber, InvoiceNumber, SchemeGUID, BrandID, LicenseKey, LicenseCounter, Factor, IsActive, IsTestKey, LicenseDate, ValidUntil, Firstname, Lastname, Company, CustomerNumber2) " &
                 "VALUES (@p0, @p1, CONCAT('INV-', @p1), '', '0', @p2, 3, 1.5, 1, 0, '2024-01-15', '1899-12-31', '', '', '', '')", keyGuid, customerNumber, licenseKey)
        Return keyGuid
    End Function

    <Fact>
    Public Sub FilterByCustomerNumberListsOnlyThatCustomersKeys()
        Dim s As New WebSession(site)
        s.Login()
        AddKey("CU-7001", "KEYAAA7001")
        AddKey("CU-8002", "KEYBBB8002")
        Dim page = s.Get("editor/licensing/licenseKeys.aspx")
        Assert.Contains("KEYBBB8002", page.Body)
        Dim filtered = s.Click(page, "btn_FilterSet", New Dictionary(Of String, String) From {{"tBox_FilterCustomerNumber", "7001"}})
        Assert.Contains("KEYAAA7001", filtered.Body)
        Assert.DoesNotContain("KEYBBB8002", filtered.Body)
        Dim cleared = s.Click(filtered, "btn_FilterClear")
        Assert.Contains("KEYBBB8002", cleared.Body)
    End Sub

    <Fact>
    Public Sub KeyListShowsTheKeysPhoneIDsAndTheirLogs()
        Dim s As New WebSession(site)
        s.Login()
        AddKey("CU-7601", "KEYPHN7601")
        site.Sql("INSERT INTO ninja_keys_license_codes_phoneids (GUID, LicenseKey, PhoneId, MD5, PhoneStatus, SoftwareVersion, LocalIP, WinUser, LastVersionUpdate, CreatedDate) " &
                 "VALUES ('ph7601', @p0, 760100123, 'md5ph7601', 1, '5.1.2', '', 0, NOW(), NOW())", "KEYPHN7601")
        site.Sql("INSERT INTO ninja_keys_license_codes_logs (GUID, LicenseKey, PhoneId, SoftwareVersion, PhoneStatus, Reason, ReasonString, CreatedDate) " &
                 "VALUES ('lg7601', @p0, 760100123, '5.1.2', 1, 7, 'first registration 7601', NOW())", "KEYPHN7601")
        Dim body = s.Get("editor/licensing/licenseKeys.aspx").Body
        Dim keyAt = body.IndexOf("KEYPHN7601")
        ' below the key its phone ID, below that the phone's log
        Assert.True(keyAt > 0)
        Assert.InRange(body.IndexOf(">760100123<"), keyAt, body.IndexOf(">first registration 7601<"))
    End Sub

    <Fact>
    Public Sub DatePickedForARowBecomesItsValidUntil()
        Dim s As New WebSession(site)
        s.Login()
        Dim guid = AddKey("CU-7301", "KEYEEE7301")
        Dim page = s.Get("editor/licensing/licenseKeys.aspx")
        s.PostBack(page, "rCal_ValidUntil", "", New Dictionary(Of String, String) From {{"hid_guid", guid}, {"rCal_ValidUntil", "2027-06-30"}})
        Assert.Equal("2027-06-30 00:00:00", site.Scalar("SELECT ValidUntil FROM ninja_keys_license_codes WHERE GUID=@p0", guid))
    End Sub

    <Fact>
    Public Sub NextPageShowsTheKeysBeyondThePageSize()
        Dim s As New WebSession(site)
        s.Login()
        For i = 10 To 30
            AddKey("CU-74" & i, "KEYPPP74" & i)
        Next
        Dim page = s.Click(s.Get("editor/licensing/licenseKeys.aspx"), "btn_FilterSet", New Dictionary(Of String, String) From {{"tBox_FilterCustomerNumber", "CU-74"}})
        Dim nextLink = Regex.Match(page.Body, "__doPostBack\((?:'|&#39;)([^'&]*\$next)(?:'|&#39;)").Groups(1).Value
        Dim page2 = s.PostBack(page, nextLink)
        ' 21 keys, 20 a page: each key stands on exactly one of the two pages.
        Dim first = Regex.Matches(page.Body, "KEYPPP74\d\d").Cast(Of Match).Select(Function(m) m.Value).ToList()
        Dim second = Regex.Matches(page2.Body, "KEYPPP74\d\d").Cast(Of Match).Select(Function(m) m.Value).ToList()
        Assert.Equal(20, first.Distinct().Count())
        Assert.Equal(1, second.Distinct().Count())
        Assert.DoesNotContain(second(0), first)
    End Sub

    <Fact>
    Public Sub KeyPageShowsTheRecordAndSavesDateAndCounter()
        Dim s As New WebSession(site)
        s.Login()
        Dim guid = AddKey("CU-7101", "KEYCCC7101")
        Dim page = s.Get("editor/licensing/licenseKey.aspx?GUID=" & guid)
        Assert.Contains("CU-7101", page.Body)
        Assert.Contains("KEYCCC7101", page.Body)
        Dim saved = s.Click(page, "btn_save", New Dictionary(Of String, String) From {{"tbox_licenseDate", "2025-03-04"}, {"tbox_licenseCounter", "7"}})
        ' the popup master's flag that makes the key list reload when the popup closes
        Assert.Matches("name=""ctl00\$hid_update""[^>]*value=""1""", saved.Body)
        ' 7 phones on a key without expiry: the code's factor for 6 to 10 phones.
        Assert.Equal("7" & vbTab & "2025-03-04 00:00:00" & vbTab & "1.35",
                     site.Sql("SELECT LicenseCounter, LicenseDate, Factor FROM ninja_keys_license_codes WHERE GUID=@p0", guid)(0))
    End Sub

    <Fact>
    Public Sub GenerateCodeIsRefusedAndTheKeyStays()
        Dim s As New WebSession(site)
        s.Login()
        Dim guid = AddKey("CU-7201", "KEYDDD7201")
        Dim page = s.Get("editor/licensing/licenseKey.aspx?GUID=" & guid)
        Dim result = s.Click(page, "btn_generateCode")
        Assert.Contains("showInfobox('No licence key was made: the licence-code generator refused.', 1,", result.Body)
        Assert.Equal("KEYDDD7201", site.Scalar("SELECT LicenseKey FROM ninja_keys_license_codes WHERE GUID=@p0", guid))
    End Sub
End Class
