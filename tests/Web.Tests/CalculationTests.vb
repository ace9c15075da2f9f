Imports System.Text
Imports System.Text.RegularExpressions
Imports Xunit

''' <summary>
''' The licence calculation pages: ~/editor/licensing/licenseCalculation.aspx needs the licensing feature of the licence,
''' so without one it answers "not allowed"; ~/temp_dev/calculation.aspx, the older standalone copy, has no check.
''' </summary>
<Collection("site")>
Public Class CalculationTests
    Private ReadOnly site As SiteFixture

    Public Sub New(site As SiteFixture)
        Me.site = site
    End Sub

    <Fact>
    Public Sub LicenseCalculation_WithoutLicence_RefusesAnAgentHoldingItsRights()
        Dim s As New WebSession(site)
        s.Login()
        site.Sql("INSERT INTO ninja_agents (GUID, Active, IsSuperAdmin, Rights, Schemes, LoginName, LoginPsw, Firstname, Lastname, Email, Deleted) " &
                 "VALUES ('calcagent', 1, 0, '131;132', '', 'calc', 'calc', 'Calc', 'Agent', '', 0)")
        s = New WebSession(site)
        s.Login("calc", "calc")
        Dim page = s.Get("editor/licensing/licenseCalculation.aspx")
        Assert.Equal(200, page.Status)
        Assert.StartsWith("You are not allowed to see this page!", page.Body)
        Assert.DoesNotContain("cmb_customers", page.Body)
    End Sub

    ''' <summary>
    ''' The request tables exist only where the licence sets use_intern_request (CheckDbTables); here the test makes
    ''' them as CheckDB does, with a customer whose new order of 5 licences came on the 10th two months ago.
    ''' </summary>
    <Fact>
    Public Sub TempDevCalculation_StoresTheMonths_AndTheLinkDownloadsThePdf()
        Dim s As New WebSession(site)
        s.Login()
        Dim key = " (GUID VARCHAR(255) NOT NULL, CustomerGUID VARCHAR(255) NOT NULL, SchemeGUID VARCHAR(255) NOT NULL, "
        Dim lic = "InvoiceNumber VARCHAR(255) NOT NULL, CustomerNumber VARCHAR(255) NOT NULL, LicenseKey VARCHAR(255) NOT NULL, "
        Dim tail = ", PRIMARY KEY (GUID)) CHARACTER SET utf8 ENGINE=MyISAM; "
        site.Sql("CREATE TABLE ninja_keys_request_customers (GUID VARCHAR(255) NOT NULL, IsActive TINYINT(1) UNSIGNED NOT NULL DEFAULT 0, " &
                 "Company TEXT NOT NULL, CreatedDate DATETIME NOT NULL" & tail &
                 "CREATE TABLE ninja_keys_request_license" & key & "Salt VARCHAR(255) NOT NULL, BrandID INT NOT NULL DEFAULT 0, " & lic &
                 "Quantity INT NOT NULL DEFAULT 0, CreatedDate DATETIME NOT NULL" & tail &
                 "CREATE TABLE ninja_keys_request_license_history" & key & "RequestType INT NOT NULL DEFAULT 0, " & lic &
                 "Quantity INT NOT NULL DEFAULT 0, CreatedDate DATETIME NOT NULL, ShowIt TINYINT(1) UNSIGNED NOT NULL DEFAULT 0" & tail &
                 "CREATE TABLE ninja_keys_request_license_calculation" & key & lic & "UnitPrice DECIMAL(10,2) NOT NULL DEFAULT 0, " &
                 "Quantity INT NOT NULL DEFAULT 0, CalculationDays INT NOT NULL DEFAULT 0, CalculationMonth DATETIME NOT NULL, " &
                 "IsCancellation INT NOT NULL DEFAULT 0, UpdateQuantity INT NOT NULL DEFAULT 0" & tail &
                 "CREATE TABLE ninja_keys_request_license_calculation_hardcopy" & key & "CalculationMonth DATETIME NOT NULL, PDF LONGBLOB NOT NULL" & tail)
        Dim created = New Date(Today.Year, Today.Month, 10).AddMonths(-2)
        Dim day = created.ToString("yyyy-MM-dd")
        site.Sql("INSERT INTO ninja_keys_request_customers VALUES ('calccus', 1, 'ACME GmbH', NOW()); " &
                 "INSERT INTO ninja_schemes (GUID, Description, phoneId, ACSServer) VALUES ('calcsch', 'Profile One', '', ''); " &
                 "INSERT INTO ninja_keys_request_license VALUES ('calclic', 'calccus', 'calcsch', '', 0, 'INV-1', 'CN-1', 'KEY-1', 5, '" & day & "'); " &
                 "INSERT INTO ninja_keys_request_license_history VALUES ('calchis', 'calccus', 'calcsch', 1, 'INV-1', 'CN-1', 'KEY-1', 5, '" & day & "', 1)")

        Dim page = New WebSession(site).Get("temp_dev/calculation.aspx")
        Assert.Contains("ACME GmbH", page.Body)
        Assert.Contains("Profile One", page.Body)
        Dim result = s.Click(page, "btn_get", New Dictionary(Of String, String) From {{"cmb_customers", "calccus"}, {"cmb_schemes", "calcsch"}})

        ' Two finished months: the first counts the days from the 10th, the next carries the row over at 30 days.
        Assert.Equal("2", site.Scalar("SELECT COUNT(*) FROM ninja_keys_request_license_calculation_hardcopy WHERE CustomerGUID='calccus'"))
        Assert.Equal(created.ToString("yyyy-MM-01 00:00:00"), site.Scalar("SELECT MIN(CalculationMonth) FROM ninja_keys_request_license_calculation_hardcopy WHERE CustomerGUID='calccus'"))
        Assert.Equal("5" & ControlChars.Tab & "30" & ControlChars.Tab & created.AddMonths(1).ToString("yyyy-MM-01 00:00:00"),
                     site.Sql("SELECT Quantity, CalculationDays, CalculationMonth FROM ninja_keys_request_license_calculation WHERE CustomerGUID='calccus'")(0))
        Dim links = Regex.Matches(result.Body, "href=""(calculation\.aspx\?pdf=[^""]+)""")
        Assert.Equal(2, links.Count)

        Dim pdf = s.Get("temp_dev/" & Net.WebUtility.HtmlDecode(links(0).Groups(1).Value))
        Assert.Equal("%PDF", Encoding.ASCII.GetString(pdf.Bytes, 0, 4))
        Assert.Contains("KEY-1", Encoding.ASCII.GetString(pdf.Bytes))
    End Sub
End Class
