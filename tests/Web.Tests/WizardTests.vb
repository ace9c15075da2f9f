Imports System.IO
Imports Xunit

''' <summary>A site whose config.ini defines no database: the setup wizards' start.</summary>
Public Class WizardSite
    Inherits SiteFixture

    Public Sub New()
        MyBase.New(False)
    End Sub
End Class

''' <summary>
''' The setup wizards: Global sends every request to wizard.aspx while no database is defined; the
''' dbConnection control tests and returns the MySQL connection that the wizard writes to config.ini.
''' </summary>
Public Class WizardTests
    Implements IClassFixture(Of WizardSite)

    Private ReadOnly site As WizardSite
    Private ReadOnly db As New Data.Common.DbConnectionStringBuilder With {
        .ConnectionString = If(Environment.GetEnvironmentVariable("AUTOPROV_TEST_MYSQL"), "Host=127.0.0.1;Port=3306;User=autoprov;Pwd=autoprov")}

    Public Sub New(site As WizardSite)
        Me.site = site
    End Sub

    Private ReadOnly Property ConfigIni As String
        Get
            Return Path.Combine(site.DataFolder, "config.ini")
        End Get
    End Property

    Private Function MySqlFields(password As String) As Dictionary(Of String, String)
        Return New Dictionary(Of String, String) From {
            {"dd_dbType", "0"}, {"tBox_mysql_host", db("Host")}, {"tBox_mysql_port", db("Port")}, {"tBox_mysql_database", site.Database},
            {"tBox_mysql_user", db("User")}, {"tBox_mysql_password", password}, {"tBox_mysql_timeout", "10"}}
    End Function

    <Fact>
    Public Sub RequestWithoutDatabaseGoesToWizard()
        Dim page = New WebSession(site).Get("editor/builder/login.aspx")
        Assert.Contains("/editor/wizard/wizard.aspx", page.Url)
        Assert.Contains("dd_dbType", page.Body)
    End Sub

    <Fact>
    Public Sub FailedConnectionTestShowsTheErrorAndSavesNothing()
        Dim s As New WebSession(site)
        Dim page = s.Click(s.Get("editor/wizard/wizard.aspx"), "btn_mysql_check", MySqlFields("wrong"))
        Assert.Contains("Access denied", page.Body)
        Assert.DoesNotContain("db_connection", File.ReadAllText(ConfigIni))
        page = s.Click(page, "btn_mysql_check", MySqlFields(db("Pwd")))
        Assert.Contains("Connection ok", page.Body)
    End Sub

    <Fact>
    Public Sub SavedConnectionIsWrittenAndLoginWorks()
        Dim before = File.ReadAllText(ConfigIni)
        Try
            Dim s As New WebSession(site)
            Dim page = s.Click(s.Get("editor/wizard/wizard.aspx"), "btn_save", MySqlFields(db("Pwd")))
            Assert.Contains("/editor/builder/login.aspx", page.Url)
            Assert.Contains("Database=" & site.Database & ";", File.ReadAllText(ConfigIni))
            Assert.Contains("/editor/phone_params/schemes.aspx", s.Login().Url)
        Finally
            File.WriteAllText(ConfigIni, before)
        End Try
    End Sub

    ''' <summary>Without a valid licence the server counts as primary: the fallback wizard sends to wizard.aspx and saves nothing.</summary>
    <Fact>
    Public Sub FallbackWizardOnPrimaryServerSendsToWizard()
        Dim before = File.ReadAllText(ConfigIni)
        Dim withDb = String.Format("<?xml version=""1.0"" encoding=""utf-8""?><NinjaAutoprov><db_connections><db_connection><index>0</index><id /><type>0</type>" &
            "<connection_string>provider=MySQL; Host={0}; Port={1}; Database={2}; User={3}; Pwd={4}; Connect Timeout=30; Pooling=false</connection_string>" &
            "</db_connection></db_connections></NinjaAutoprov>", db("Host"), db("Port"), site.Database, db("User"), db("Pwd"))
        Try
            File.WriteAllText(ConfigIni, withDb)
            Dim s As New WebSession(site)
            Dim page = s.Get("editor/wizard/wizard_fallback.aspx")
            Assert.Contains("/editor/wizard/wizard.aspx", page.Url)
            Assert.Matches("<input type=""password""[^>]*value=""""", page.Body) ' the stored password stays out of the page
            page = s.Post(New Uri(New Uri(site.BaseUrl), "editor/wizard/wizard_fallback.aspx").ToString(),
                          New Specialized.NameValueCollection From {{"ctl00$cph_01$btn_save", "Save connections"}})
            Assert.Contains("/editor/wizard/wizard.aspx", page.Url)
            Assert.Contains("Database=" & site.Database & ";", File.ReadAllText(ConfigIni))
            Assert.DoesNotContain("<index>1</index>", File.ReadAllText(ConfigIni))
        Finally
            File.WriteAllText(ConfigIni, before)
        End Try
    End Sub
End Class
