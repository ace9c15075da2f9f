Imports System.Text
Imports HelpersAutoprov
Imports HelpersBrileVia
Imports HelpersBrileVia.SQL2
Imports Devart.Data.Universal

''' <summary>
''' The database connection of one server, loaded by the setup wizards: wizard.aspx for this server,
''' wizard_fallback.aspx once per enabled primary server. It shows the fields of the chosen database
''' type, tests a MySQL connection, and SaveValues returns the connection the wizard writes.
''' While MySQL is chosen and its test has not passed (hid_saveDone), the wizard's save button stays
''' disabled.
''' </summary>
Public Class editor_system_dbConnection
    Inherits System.Web.UI.UserControl

#Region "Properties"

    Public isFallBack As Boolean
    Public licenseServerGUID As String
    Public licenseServerDesc As String
    Public licenseServerURL As String
    Public btn_save_clientID As String
    Public dbConnection As DB_Connection

    Protected WithEvents hid_dbType As HiddenField
    Protected WithEvents hid_saveDone As HiddenField
    Protected WithEvents lbl_serverDesc As Label
    Protected WithEvents val_serverDesc As Label
    Protected WithEvents lbl_serverID As Label
    Protected WithEvents val_serverID As Label
    Protected WithEvents lbl_serverURL As Label
    Protected WithEvents val_serverURL As Label
    Protected WithEvents tbl_server As System.Web.UI.HtmlControls.HtmlTable
    Protected WithEvents lbl_dbType As Label
    Protected WithEvents dd_dbType As DropDownList
    Protected WithEvents tbl_db As System.Web.UI.HtmlControls.HtmlTable
    Protected WithEvents lbl_mysql_host As Label
    Protected WithEvents tBox_mysql_host As TextBox
    Protected WithEvents lbl_mysql_port As Label
    Protected WithEvents tBox_mysql_port As TextBox
    Protected WithEvents lbl_mysql_database As Label
    Protected WithEvents tBox_mysql_database As TextBox
    Protected WithEvents lbl_mysql_user As Label
    Protected WithEvents tBox_mysql_user As TextBox
    Protected WithEvents lbl_mysql_password As Label
    Protected WithEvents tBox_mysql_password As TextBox
    Protected WithEvents lbl_mysql_timeout As Label
    Protected WithEvents tBox_mysql_timeout As TextBox
    Protected WithEvents lbl_mysql_check As Label
    Protected WithEvents btn_mysql_check As ImageButton
    Protected WithEvents img_mysql_state As System.Web.UI.WebControls.Image
    Protected WithEvents lbl_mysql_state As Label
    Protected WithEvents tbl_myqsl_check As System.Web.UI.HtmlControls.HtmlTable
    Protected WithEvents tbl_mysql As System.Web.UI.HtmlControls.HtmlTable
    Protected WithEvents lbl_oledb_path As Label
    Protected WithEvents tBox_oledb_path As TextBox
    Protected WithEvents tbl_oledb As System.Web.UI.HtmlControls.HtmlTable
    Protected WithEvents lbl_sqlite_path As Label
    Protected WithEvents tBox_sqlite_path As TextBox
    Protected WithEvents tbl_sqlite As System.Web.UI.HtmlControls.HtmlTable

#End Region

#Region "Page Load"

    Protected Sub Page_Init(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Init
        dd_dbType.Items.Add(New ListItem("MySQL", CInt(dbTypes.MySQL)))
        dd_dbType.Items.Add(New ListItem("OleDB (MS Access)", CInt(dbTypes.OleDB)))
        dd_dbType.Items.Add(New ListItem("SQLite", CInt(dbTypes.SQLite)))
        tBox_mysql_password.TextMode = TextBoxMode.Password
        btn_mysql_check.ImageUrl = Consts.URLs.Images.Icons.x16.link
        btn_mysql_check.AlternateText = "Test"
        tbl_server.Visible = isFallBack
        val_serverDesc.Text = licenseServerDesc
        val_serverID.Text = licenseServerGUID
        val_serverURL.Text = licenseServerURL
        LoadLabels()
        If Not IsPostBack Then LoadValues()
    End Sub

    Private Sub LoadLabels()
        lbl_serverDesc.Text = "Server"
        lbl_serverID.Text = "Server ID"
        lbl_serverURL.Text = "Autoprov URL"
        lbl_dbType.Text = "Database type"
        lbl_mysql_host.Text = "Host"
        lbl_mysql_port.Text = "Port"
        lbl_mysql_database.Text = "Database"
        lbl_mysql_user.Text = "User"
        lbl_mysql_password.Text = "Password"
        lbl_mysql_timeout.Text = "Connect timeout (s)"
        lbl_mysql_check.Text = "Test the connection"
        lbl_oledb_path.Text = "Access file path"
        lbl_sqlite_path.Text = "SQLite file path"
    End Sub

    ''' <summary>
    ''' Fills the fields but the password from the server's saved connection, or from the INI defaults when it has none.
    ''' </summary>
    Private Sub LoadValues()
        Dim dbType As dbTypes = INI.DefaultValues.db_type
        tBox_mysql_host.Text = INI.DefaultValues.mysql_host
        tBox_mysql_port.Text = INI.DefaultValues.mysql_port
        tBox_mysql_database.Text = INI.DefaultValues.mysql_database
        tBox_mysql_user.Text = INI.DefaultValues.mysql_user
        tBox_mysql_password.Text = INI.DefaultValues.mysql_password
        tBox_mysql_timeout.Text = INI.DefaultValues.mysql_timeout
        tBox_oledb_path.Text = INI.DefaultValues.oledb_file_path
        tBox_sqlite_path.Text = INI.DefaultValues.sqlite_database_path

        If dbConnection IsNot Nothing Then
            dbType = dbConnection.DBType
            Dim cs As New System.Data.Common.DbConnectionStringBuilder
            cs.ConnectionString = dbConnection.ConnectionString
            Select Case dbType
                Case dbTypes.MySQL
                    If cs.ContainsKey("Host") Then tBox_mysql_host.Text = cs("Host")
                    If cs.ContainsKey("Port") Then tBox_mysql_port.Text = cs("Port")
                    If cs.ContainsKey("Database") Then tBox_mysql_database.Text = cs("Database")
                    If cs.ContainsKey("User") Then tBox_mysql_user.Text = cs("User")
                    If cs.ContainsKey("Connect Timeout") Then tBox_mysql_timeout.Text = cs("Connect Timeout")
                Case dbTypes.OleDB
                    If cs.ContainsKey("Data Source") Then tBox_oledb_path.Text = cs("Data Source")
                Case dbTypes.SQLite
                    If cs.ContainsKey("Data Source") Then tBox_sqlite_path.Text = cs("Data Source")
            End Select
        End If
        dd_dbType.SelectedValue = CInt(dbType)
        hid_dbType.Value = CInt(dbType)
    End Sub

    Protected Sub Page_PreRender(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.PreRender
        ' A password box renders no value; keep the typed one across the test's postback (the stored one is never shown).
        tBox_mysql_password.Attributes("value") = tBox_mysql_password.Text
        LoadJS()
    End Sub

    ''' <summary>
    ''' Shows the table of the chosen type. The save button is disabled while any connection control
    ''' on the page has MySQL chosen without a passed test; editing a MySQL field resets the test.
    ''' </summary>
    Private Sub LoadJS()
        Dim _sb As New StringBuilder
        Dim _break As String = System.Environment.NewLine
        Dim fn As String = "dbc_" & ClientID

        _sb.Append(_break & "$(document).ready(function(){")
        _sb.AppendFormat(_break & "  function {0}(){{ var t = $('#{1}').val(); $('#{2}').val(t);", fn, dd_dbType.ClientID, hid_dbType.ClientID)
        _sb.AppendFormat(_break & "    $('#{0}').toggle(t == '0'); $('#{1}').toggle(t == '1'); $('#{2}').toggle(t == '2');", tbl_mysql.ClientID, tbl_oledb.ClientID, tbl_sqlite.ClientID)
        _sb.AppendFormat(_break & "    $('#{0}').toggleClass('dbc_pending', t == '0' && $('#{1}').val() != '1');", tbl_db.ClientID, hid_saveDone.ClientID)
        _sb.AppendFormat(_break & "    $('#{0}').prop('disabled', $('.dbc_pending').length > 0); }}", btn_save_clientID)
        _sb.AppendFormat(_break & "  $('#{0}').change({1});", dd_dbType.ClientID, fn)
        _sb.AppendFormat(_break & "  $('#{0} input[type=text], #{0} input[type=password]').change(function(){{ $('#{1}').val('0'); {2}(); }});", tbl_mysql.ClientID, hid_saveDone.ClientID, fn)
        _sb.AppendFormat(_break & "  {0}();", fn)
        _sb.Append(_break & "});")

        Scripts.RegisterBlockHeader(_sb.ToString, fn)
    End Sub

#End Region

#Region "Button actions"

    ''' <summary>
    ''' Opens a connection with the entered MySQL values and shows ok or the error.
    ''' </summary>
    Protected Sub btn_mysql_check_Click(ByVal sender As Object, ByVal e As System.Web.UI.ImageClickEventArgs) Handles btn_mysql_check.Click
        Try
            Using conn As New UniConnection(MySqlConnectionString())
                conn.Open()
                conn.Close()
            End Using
            img_mysql_state.ImageUrl = Consts.URLs.Images.Icons.x16.[true]
            lbl_mysql_state.Text = "Connection ok"
            hid_saveDone.Value = "1"
        Catch ex As Exception
            img_mysql_state.ImageUrl = Consts.URLs.Images.Icons.x16.[false]
            lbl_mysql_state.Text = Server.HtmlEncode(ex.Message)
            hid_saveDone.Value = "0"
        End Try
    End Sub

#End Region

    Private Function MySqlConnectionString() As String
        Return BuildConnectionString_MYSQL(tBox_mysql_host.Text.Trim, Val(tBox_mysql_port.Text), tBox_mysql_database.Text.Trim, tBox_mysql_user.Text.Trim, tBox_mysql_password.Text, Val(tBox_mysql_timeout.Text))
    End Function

    ''' <summary>
    ''' The connection of the chosen type from the entered values, for this server, at the given index.
    ''' </summary>
    Public Function SaveValues(index As Integer) As DB_Connection
        Dim dbType As dbTypes = CInt(dd_dbType.SelectedValue)
        Dim connectionString As String
        Select Case dbType
            Case dbTypes.MySQL
                connectionString = MySqlConnectionString()
            Case dbTypes.OleDB
                connectionString = BuildConnectionString_OLEDB(tBox_oledb_path.Text.Trim)
            Case Else
                connectionString = BuildConnectionString_SQLITE(tBox_sqlite_path.Text.Trim)
        End Select
        Return New DB_Connection(index, licenseServerGUID, dbType, connectionString)
    End Function

End Class
