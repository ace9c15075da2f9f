Imports System.Text.RegularExpressions
Imports Xunit

''' <summary>
''' The licence calculation pages, begun behind the licence check: a site of their own whose database has had the
''' schema check of a licensed start (the request tables), reached by their URLs.
''' </summary>
Public Class LicenseCalculationTests
    Implements IClassFixture(Of SiteFixture)

    Private ReadOnly site As SiteFixture
    ''' <summary>The first day of the month before last: both it and last month are finished months.</summary>
    Private ReadOnly monthBeforeLast As Date = New Date(Today.Year, Today.Month, 1).AddMonths(-2)

    Public Sub New(site As SiteFixture)
        Me.site = site
        Dim s As New WebSession(site)
        s.Get("editor/builder/login.aspx")
        site.CheckDbTablesAsLicensedStart()
    End Sub

    ''' <summary>A customer with the history of its key in the given scheme: (request type, quantity, date) each.</summary>
    Private Sub AddHistory(customer As String, scheme As String, key As String, ParamArray requests As Object())
        site.Sql("INSERT INTO ninja_keys_request_customers (GUID, IsActive, Company, CreatedDate) VALUES (@p0, 1, @p0, NOW())", customer)
        For i = 0 To requests.Length - 1 Step 3
            site.Sql("INSERT INTO ninja_keys_request_license_history (GUID, CustomerGUID, SchemeGUID, RequestType, InvoiceNumber, CustomerNumber, Quantity, LicenseKey, CreatedDate, ShowIt) " &
                     "VALUES (@p0, @p1, @p2, @p3, @p4, @p5, @p6, @p7, @p8, 1)", customer & i, customer, scheme, requests(i), "INV-" & customer, "CN-" & customer, requests(i + 1), key, requests(i + 2))
        Next
    End Sub

    ''' <summary>The month links of the result table, in month order.</summary>
    Private Shared Function PdfLinks(page As Resp) As String()
        Return Regex.Matches(page.Body, "href=""([^""]*\?pdf=[^""]*)""").Cast(Of Match).Select(Function(m) New Uri(New Uri(page.Url), Net.WebUtility.HtmlDecode(m.Groups(1).Value)).ToString()).ToArray()
    End Function

    ''' <summary>Logs in as 1/1, picks the customer and the scheme on licenseCalculation.aspx and calculates.</summary>
    Private Function Calculate(s As WebSession, customer As String, scheme As String, unitPrice As String) As Resp
        s.Login()
        Dim page = s.PostBack(s.Get("editor/licensing/licenseCalculation.aspx"), "cmb_customers", "", New Dictionary(Of String, String) From {{"cmb_customers", customer}})
        Return s.Click(page, "btn_get", New Dictionary(Of String, String) From {{"cmb_customers", customer}, {"cmb_schemes", scheme}, {"tbox_unitPrice", unitPrice}})
    End Function

    <Fact>
    Public Sub TempDevCalculationStoresTheMonthsAndDownloadsTheirPdf()
        site.Sql("INSERT INTO ninja_schemes (GUID, Description, active, phoneId, ACSServer, Deleted) VALUES ('calcscheme1', 'Calc scheme', 1, 'calcscheme1', '', 0)")
        site.Sql("INSERT INTO ninja_keys_request_license (GUID, CustomerGUID, SchemeGUID, Salt, BrandID, InvoiceNumber, CustomerNumber, Quantity, LicenseKey, CreatedDate) " &
                 "VALUES ('tdreq1', 'tdcus1', 'calcscheme1', '', 0, 'INV-tdcus1', 'CN-tdcus1', 5, 'TDKEY1', @p0)", monthBeforeLast.AddDays(9))
        AddHistory("tdcus1", "calcscheme1", "TDKEY1", 1, 5, monthBeforeLast.AddDays(9))
        Dim s As New WebSession(site)
        Dim page = s.Get("temp_dev/calculation.aspx")
        Dim result = s.Click(page, "btn_get", New Dictionary(Of String, String) From {{"cmb_customers", "tdcus1"}, {"cmb_schemes", "calcscheme1"}})
        ' the order carried into last month with its quantity, at the page's unit price
        Assert.Equal({"TDKEY1" & vbTab & "5" & vbTab & "0.86" & vbTab & monthBeforeLast.AddMonths(1).ToString("yyyy-MM-dd HH:mm:ss")},
                     site.Sql("SELECT LicenseKey, Quantity, UnitPrice, CalculationMonth FROM ninja_keys_request_license_calculation WHERE CustomerGUID='tdcus1'"))
        Dim links = PdfLinks(result)
        Assert.Equal(2, links.Length)
        Dim pdf = s.Get(links(0))
        Assert.StartsWith("%PDF", pdf.Body)
        Assert.Contains("INV-tdcus1 TDKEY1 05 $0.860", pdf.Body)
    End Sub

    <Fact>
    Public Sub SuperAdminCalculatesStoresTheFiguresAndDownloadsThePdf()
        AddHistory("lccus1", "lcscheme1", "LCKEY1", 1, 5, monthBeforeLast.AddMonths(1).AddDays(9))
        Dim s As New WebSession(site)
        s.Login()
        Dim page = s.Get("editor/licensing/licenseCalculation.aspx")
        Assert.Contains("showInfobox('Select a customer first!'", s.Click(page, "btn_get").Body)
        Dim result = Calculate(s, "lccus1", "lcscheme1", "2.5")
        Assert.Equal({"LCKEY1" & vbTab & "5" & vbTab & "2.50" & vbTab & monthBeforeLast.AddMonths(1).ToString("yyyy-MM-dd HH:mm:ss")},
                     site.Sql("SELECT LicenseKey, Quantity, UnitPrice, CalculationMonth FROM ninja_keys_request_license_calculation WHERE CustomerGUID='lccus1'"))
        Dim links = PdfLinks(result)
        Assert.Single(links)
        Dim pdf = s.Get(links(0))
        Assert.StartsWith("%PDF", pdf.Body)
        Assert.Contains("INV-lccus1 LCKEY1 05 $2.500", pdf.Body)
    End Sub

    <Fact>
    Public Sub NewOrderAndUpgradeInOneMonthBillTheAddedUnits()
        AddHistory("lccus2", "lcscheme2", "LCKEY2", 1, 4, monthBeforeLast.AddDays(4), 2, 6, monthBeforeLast.AddDays(19))
        Dim s As New WebSession(site)
        Dim result = Calculate(s, "lccus2", "lcscheme2", "2")
        Assert.Equal(200, result.Status)
        ' one stored row: the order, taken to the upgraded quantity from last month on
        Assert.Equal({"6" & vbTab & monthBeforeLast.AddMonths(1).ToString("yyyy-MM-dd HH:mm:ss")},
                     site.Sql("SELECT Quantity, CalculationMonth FROM ninja_keys_request_license_calculation WHERE CustomerGUID='lccus2'"))
        ' the month of both bills the order and the two added units for the rest of the month
        Dim pdf = s.Get(PdfLinks(result)(0))
        Assert.Contains("INV-lccus2 LCKEY2 04 $2.000", pdf.Body)
        Assert.Contains("INV-lccus2* LCKEY2* 02 $2.000", pdf.Body)
    End Sub

    <Fact>
    Public Sub AgentWithTheCalculationRightsIsRefusedWithoutALicence()
        site.Sql("INSERT INTO ninja_agents (GUID, Active, IsSuperAdmin, Rights, Schemes, LoginName, LoginPsw, Firstname, Lastname, Email, CreatedDate) " &
                 "VALUES ('calcagent', 1, 0, '131;132', '', 'calc', 'calc', 'Cal', 'Agent', '', NOW())")
        Dim s As New WebSession(site)
        s.Login("calc", "calc")
        Assert.Equal("You are not allowed to see this page!", s.Get("editor/licensing/licenseCalculation.aspx").Body)
    End Sub
End Class
