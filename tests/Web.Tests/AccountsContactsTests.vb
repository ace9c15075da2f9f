Imports System.Text
Imports Xunit

''' <summary>
''' The scheme popups accounts.aspx, account.aspx, contacts.aspx and its contact.ascx form, opened by URL (?sid=):
''' without a licence the schemes grid hides the contacts icon, and the pages keep no check of their own.
''' </summary>
<Collection("site")>
Public Class AccountsContactsTests
    Private ReadOnly site As SiteFixture

    Public Sub New(site As SiteFixture)
        Me.site = site
    End Sub

    ''' <summary>Logs in (the first request makes the schema) and stores a scheme with groups g1 (accounts) and g2.</summary>
    Private Function Scheme(s As WebSession, ParamArray accounts As String()) As String
        s.Login()
        Dim sid = "s" & Guid.NewGuid().ToString("N").Substring(0, 12)
        site.Sql("INSERT INTO ninja_groups (GUID,SchemeGUID,active,description,priorPoll,pollIndex,params,Deleted) VALUES " &
                 "(CONCAT(@p0,'g1'),@p0,1,'Sales',0,0,'',0),(CONCAT(@p0,'g2'),@p0,1,'Support',0,0,'',0)", sid)
        For Each name In accounts
            site.Sql("INSERT INTO ninja_accounts (GUID,SchemeGUID,GroupGUID,active,description,pollIndex,intUsername,intPassword,pcInfo,CostUnit,Deleted) " &
                     "VALUES (CONCAT(@p0,@p1),@p0,CONCAT(@p0,'g1'),1,@p1,0,'','','','',0)", sid, name)
            site.Sql("INSERT INTO ninja_account_credentials (GUID,AccountGUID,CredentialsIndex,DisplayName,Username,AuthUsername,Password) " &
                     "VALUES (CONCAT(@p0,@p1,'c'),CONCAT(@p0,@p1),0,CONCAT(@p1,' display'),CONCAT(@p1,'-user'),'','')", sid, name)
        Next
        Return sid
    End Function

    Private Shared Function Values(ParamArray pairs As String()) As Dictionary(Of String, String)
        Dim d As New Dictionary(Of String, String)
        For i = 0 To pairs.Length - 2 Step 2
            d(pairs(i)) = pairs(i + 1)
        Next
        Return d
    End Function

    <Fact>
    Public Sub AccountsGridListsGroupsAndAccounts_FilterAndAlphaIndexNarrowIt()
        Dim s As New WebSession(site)
        Dim sid = Scheme(s, "Alice", "Bob")
        Dim page = s.Get("editor/phone_params/accounts.aspx?sid=" & sid)
        Assert.Contains("Sales", page.Body)
        Assert.Contains("Support", page.Body)
        Assert.Contains("Alice", page.Body)
        Assert.Contains("Bob", page.Body)

        Dim alpha = s.Get("editor/phone_params/accounts.aspx?sid=" & sid & "&alphaIndex=B")
        Assert.DoesNotContain(">Alice<", alpha.Body)
        Assert.Contains(">Bob<", alpha.Body)

        Dim filtered = s.Click(page, "btn_setFilter", Values("dd_filter", "1", "tBox_filter", "alice display"))
        Assert.Contains(">Alice<", filtered.Body)
        Assert.DoesNotContain(">Bob<", filtered.Body)
        Dim cleared = s.Click(filtered, "btn_clearFilter")
        Assert.Contains(">Alice<", cleared.Body)
        Assert.Contains(">Bob<", cleared.Body)
    End Sub

    <Fact>
    Public Sub AccountIsReassignedToAnotherGroup()
        Dim s As New WebSession(site)
        Dim sid = Scheme(s, "Alice")
        Dim page = s.Get("editor/phone_params/accounts.aspx?sid=" & sid)
        Dim dialog = s.Click(page, "rGrid$mtv$n0_0$d0_0$i0$c5")
        Assert.Contains("dd_Groups", dialog.Body)
        s.Click(dialog, "btn_ReassignAccount", Values("dd_Groups", sid & "g2"))
        Assert.Equal(sid & "g2", site.Scalar("SELECT GroupGUID FROM ninja_accounts WHERE GUID=@p0", sid & "Alice"))
    End Sub

    <Fact>
    Public Sub ImportAddsAccountsWithCredentials_RemoveExistingReplacesTheGroupsAccounts()
        Dim s As New WebSession(site)
        Dim sid = Scheme(s, "Alice")
        Dim dialog = s.Click(s.Get("editor/phone_params/accounts.aspx?sid=" & sid), "rGrid$mtv$i0$c5")
        Dim file = Encoding.UTF8.GetBytes("Carol;carol;pw;Carol D;300;300a;secret" & vbCrLf & "Dave" & vbCrLf)
        s.Upload(dialog, "upl_import", "accounts.txt", file, "btn_import")
        Assert.Equal("3", site.Scalar("SELECT COUNT(*) FROM ninja_accounts WHERE GroupGUID=@p0", sid & "g1"))
        Assert.Equal("carol" & vbTab & "pw" & vbTab & "Carol D" & vbTab & "300" & vbTab & "300a" & vbTab & "secret",
                     site.Sql("SELECT a.intUsername,a.intPassword,c.DisplayName,c.Username,c.AuthUsername,c.Password FROM ninja_accounts a " &
                              "JOIN ninja_account_credentials c ON c.AccountGUID=a.GUID WHERE a.description='Carol' AND a.SchemeGUID=@p0", sid)(0))

        s.Upload(dialog, "upl_import", "accounts.txt", Encoding.UTF8.GetBytes("Eve"), "btn_import", Values("cBox_removeExisting", "on"))
        Assert.Equal("Eve", String.Join(",", site.Sql("SELECT description FROM ninja_accounts WHERE GroupGUID=@p0", sid & "g1")))
    End Sub

    <Fact>
    Public Sub WrongOrEmptyImportFileIsRefusedWithThePagesMessage()
        Dim s As New WebSession(site)
        Dim sid = Scheme(s, "Alice")
        Dim dialog = s.Click(s.Get("editor/phone_params/accounts.aspx?sid=" & sid), "rGrid$mtv$i0$c5")
        For Each content In {"", "Frank" & vbLf & "a;b;c;d;e;f;g;h", ";no description"}
            Dim answer = s.Upload(dialog, "upl_import", "accounts.txt", Encoding.UTF8.GetBytes(content), "btn_import")
            Assert.Contains("editor_builder_phone_params_accounts_030", answer.Body)
        Next
        Assert.Equal("1", site.Scalar("SELECT COUNT(*) FROM ninja_accounts WHERE SchemeGUID=@p0", sid))
    End Sub

    <Fact>
    Public Sub AccountSaveStoresItsValuesAndTheSipCredentials()
        Dim s As New WebSession(site)
        Dim sid = Scheme(s, "Alice")
        ' opening the account reads the scheme's installation params, which drops only their empty rows
        site.Sql("INSERT INTO ninja_params (GUID, SchemeGUID, active, paramsType, params) VALUES " &
                 "(CONCAT(@p0,'i1'),@p0,1,2,'\A=long::'),(CONCAT(@p0,'i2'),@p0,1,2,'\B=1::'),(CONCAT(@p0,'i3'),@p0,1,2,'')", sid)
        Dim page = s.Get(String.Format("editor/phone_params/account.aspx?sid={0}&gid={0}g1&aid={0}Alice", sid))
        Assert.Equal("2", site.Scalar("SELECT COUNT(*) FROM ninja_params WHERE SchemeGUID=@p0", sid))
        page = s.Click(page, "btn_Save", Values("tbox_description", "Alice Smith", "tbox_intUsername", "asmith", "tbox_intPassword", "pw1",
                                                "dd_pcInfoType", "2", "tbox_pcInfo", "PC-01", "tbox_costUnit", "CU7", "cbox_active", ""))
        Assert.Equal("Alice Smith" & vbTab & "asmith" & vbTab & "pw1" & vbTab & "wincomputername=PC-01" & vbTab & "CU7" & vbTab & "0",
                     site.Sql("SELECT description,intUsername,intPassword,pcInfo,CostUnit,active FROM ninja_accounts WHERE GUID=@p0", sid & "Alice")(0))

        Dim edit = s.Click(page, "rGrid$mtv$i0$c1")
        s.Click(edit, "rGrid$mtv$i0$c1u", Values("rGrid$mtv$i0$e3", "Alice New", "rGrid$mtv$i0$e6", "sip-pw"))
        Assert.Equal("Alice New" & vbTab & "sip-pw", site.Sql("SELECT DisplayName,Password FROM ninja_account_credentials WHERE AccountGUID=@p0", sid & "Alice")(0))

        ' Save & close stores too (an empty password box keeps the password) and marks the popup for the opener's rebind.
        Dim closed = s.Click(page, "btn_SaveAndClose", Values("tbox_description", "Alice S", "tbox_intPassword", ""))
        Assert.Matches("name=""ctl00\$hid_update"" value=""1""", closed.Body)
        Assert.Equal("Alice S" & vbTab & "pw1", site.Sql("SELECT description,intPassword FROM ninja_accounts WHERE GUID=@p0", sid & "Alice")(0))
    End Sub

    ''' <summary>The popup's icons call radWin_Open: its master defines it, with its window and the close handler that rebinds.</summary>
    <Fact>
    Public Sub AccountsPopupDefinesTheWindowItsIconsOpen()
        Dim s As New WebSession(site)
        Dim page = s.Get("editor/phone_params/accounts.aspx?sid=" & Scheme(s, "Alice")).Body
        Assert.Contains("radWin_Open('account.aspx?sid=", page)
        Assert.Contains("function radWin_Open(", page)
        Assert.Contains("onBeforeClose:'rWinManager_BeforeClose'", page)
        Assert.Contains("function rWinManager_BeforeClose(", page)
    End Sub

    <Fact>
    Public Sub AccountWithoutDescriptionIsRefused()
        Dim s As New WebSession(site)
        Dim sid = Scheme(s, "Alice")
        Dim page = s.Get(String.Format("editor/phone_params/account.aspx?sid={0}&gid={0}g1&aid={0}Alice", sid))
        Dim answer = s.Click(page, "btn_Save", Values("tbox_description", " ", "tbox_intUsername", "changed"))
        Assert.Contains("_general_071", answer.Body)
        Assert.Equal("Alice" & vbTab, site.Sql("SELECT description,intUsername FROM ninja_accounts WHERE GUID=@p0", sid & "Alice")(0))
    End Sub

    <Fact>
    Public Sub ContactFormAddsAndEditsAContact_NamelessIsRefused_CancelCloses()
        Dim s As New WebSession(site)
        Dim sid = Scheme(s)
        Dim form = s.Click(s.Get("editor/phone_params/contacts.aspx?sid=" & sid), "cGrid$mtv$ct$ctl01")
        Const P = "cGrid$mtv$ins$EditFormControl$"
        Dim refused = s.Click(form, P & "btn_save", Values(P & "tBox_Phone1", "111"))
        Assert.Contains("_general_071", refused.Body)
        Assert.Equal("0", site.Scalar("SELECT COUNT(*) FROM ninja_contacts WHERE SchemeGUID=@p0", sid))

        Dim saved = s.Click(refused, P & "btn_save", Values(P & "tBox_Firstname", "John", P & "tBox_Lastname", "Doe", P & "tBox_Company", "ACME",
            P & "tBox_Position", "Boss", P & "tBox_Phone1", "111", P & "tBox_Phone2", "222", P & "tBox_Phone3", "333", P & "tBox_Phone4", "444",
            P & "sdi", "rad_sdiPhone2", P & "cBox_isPresenceRelevant", "on", P & "tBox_Entity", "jd@x", P & "dd_accountSlot", "0"))
        Assert.DoesNotContain("EditFormControl", saved.Body)
        Assert.Equal("John Doe ACME Boss 111 222 333 444 2 1 jd@x 0 User",
                     site.Sql("SELECT CONCAT_WS(' ',Firstname,Lastname,Company,Position,Phone1,Phone2,Phone3,Phone4,SDI,IsPresenceRelevant,Entity,AccountSlot,g.Designation) " &
                              "FROM ninja_contacts c JOIN ninja_contact_groups g ON g.GUID=c.GroupGUID WHERE c.SchemeGUID=@p0", sid)(0))

        Dim edit = s.Click(saved, "cGrid$mtv$i0$c1")
        Assert.Contains("value=""ACME""", edit.Body)
        Assert.DoesNotContain("EditFormControl", s.Click(edit, "cGrid$mtv$f0$EditFormControl$btn_cancel").Body)
        s.Click(edit, "cGrid$mtv$f0$EditFormControl$btn_save", Values("cGrid$mtv$f0$EditFormControl$tBox_Company", "ACME Ltd"))
        Assert.Equal("ACME Ltd", site.Scalar("SELECT Company FROM ninja_contacts WHERE SchemeGUID=@p0", sid))
    End Sub

    <Fact>
    Public Sub ContactsTabsListGroupsAndContacts_FilterByFieldAndGroup()
        Dim s As New WebSession(site)
        Dim sid = Scheme(s)
        Dim page = s.Get("editor/phone_params/contacts.aspx?sid=" & sid)
        Assert.Contains(">Leisure time<", page.Body)
        Dim friends = Text.RegularExpressions.Regex.Match(page.Body, "<option value=""([0-9a-f]+)"">Friends<").Groups(1).Value
        site.Sql("INSERT INTO ninja_contacts (GUID,ExternGUID,SchemeGUID,GroupGUID,Persistent,ReadOnly,Firstname,Lastname,Company,Position,Email,WebSite," &
                 "Street,Zip,City,Country,SDI,Phone1,Phone2,Phone3,Phone4,Entity,AccountSlot,IsPresenceRelevant,Remark) VALUES " &
                 "(CONCAT(@p0,'c1'),'{c1}',@p0,@p1,0,0,'Ann','Lee','','','','','',0,'','',1,'5551','','','','',-99,0,'')," &
                 "(CONCAT(@p0,'c2'),'{c2}',@p0,'other',0,0,'Tom','Fox','','','','','',0,'','',1,'7771','','','','',-99,0,'')", sid, friends)
        page = s.Get("editor/phone_params/contacts.aspx?sid=" & sid)
        Assert.Contains(">Ann<", page.Body)
        Assert.Contains(">Tom<", page.Body)
        Dim byPhone = s.Click(page, "btn_setFilter", Values("dd_filter", "2", "tBox_filter", "777"))
        Assert.DoesNotContain(">Ann<", byPhone.Body)
        Assert.Contains(">Tom<", byPhone.Body)
        Dim byGroup = s.Click(byPhone, "btn_setFilter", Values("tBox_filter", "", "dd_filterGroup", friends))
        Assert.Contains(">Ann<", byGroup.Body)
        Assert.DoesNotContain(">Tom<", byGroup.Body)
        Assert.Contains(">Tom<", s.Click(byGroup, "btn_clearFilter").Body)
    End Sub

    <Fact>
    Public Sub ExportDownloadsTheXml_ImportAddsNewContactsAndOverwritesOnlyWhenAsked()
        Dim s As New WebSession(site)
        Dim sid = Scheme(s)
        Dim form = s.Click(s.Get("editor/phone_params/contacts.aspx?sid=" & sid), "cGrid$mtv$ct$ctl01")
        Dim page = s.Click(form, "cGrid$mtv$ins$EditFormControl$btn_save", Values("cGrid$mtv$ins$EditFormControl$tBox_Lastname", "Doe"))
        Dim download = s.Click(page, "btn_export", Values("dd_exportFormat", "1"))
        Assert.Contains("attachment; filename=contacts_", download.Headers("content-disposition"))
        Dim xml = Encoding.UTF8.GetString(download.Bytes).TrimStart(ChrW(&HFEFF))
        Assert.True(xml.TrimEnd().EndsWith("</Contacts>"), xml)
        Assert.Contains("LastName=""Doe""", xml)

        xml = xml.Replace("LastName=""Doe""", "LastName=""Dow""").Replace("</Contacts>",
            "<Group ID=""{1}"" Persistent=""0"" ReadOnly=""0"" Expanded=""1"" Designation=""Partners""><ContactItem ID=""{2}"" FirstName=""Jane"" " &
            "LastName=""Roe"" SDI=""1"" Phone1=""555""><BuddyInfo Entity=""jr"" AccountSlot=""-99"" IsPresenceRelevant=""1"" /></ContactItem></Group></Contacts>")
        Dim names = "SELECT GROUP_CONCAT(CONCAT(Lastname,'/',g.Designation) ORDER BY Lastname) FROM ninja_contacts c JOIN ninja_contact_groups g ON g.GUID=c.GroupGUID WHERE c.SchemeGUID=@p0"
        s.Upload(page, "file_import", "contacts.xml", Encoding.UTF8.GetBytes(xml), "btn_import")
        Assert.Equal("Doe/User,Roe/Partners", site.Scalar(names, sid))
        s.Upload(page, "file_import", "contacts.xml", Encoding.UTF8.GetBytes(xml), "btn_import", Values("cBox_overwrite", "on"))
        Assert.Equal("Dow/User,Roe/Partners", site.Scalar(names, sid))
    End Sub

    <Fact>
    Public Sub WrongContactsFileIsRefused()
        Dim s As New WebSession(site)
        Dim sid = Scheme(s)
        Dim page = s.Get("editor/phone_params/contacts.aspx?sid=" & sid)
        For Each content In {"", "not xml", "<Accounts/>"}
            Assert.Contains("editor_builder_phone_params_contacts_030", s.Upload(page, "file_import", "c.xml", Encoding.UTF8.GetBytes(content), "btn_import").Body)
        Next
    End Sub
End Class
