Imports HelpersAutoprov
Imports System.Text
Imports HelpersBrileVia
Imports HelpersBrileVia.SQL2

Partial Public Class editor_wizard_wizard_fallback
	Inherits System.Web.UI.Page

#Region "Global parametres"

	Private _license As HelpersAutoprov.XLicense.Lic

	''' <summary>
	''' Holds the connection controls in creation order. Page_Init rebuilds them on every request,
	''' postbacks included, so the save handler finds them here in the same order.
	''' </summary>
	Private _arr_WizardConnection As New ArrayList

	Private _t_server As String
	Private _t_serverID As String
	Private _t_serverURL As String
	Private _t_dbType As String
	Private _t_oledb_datasource As String
	Private _t_sqlite_datasource As String
	Private _t_mysql_host As String
	Private _t_mysql_port As String
	Private _t_mysql_database As String
	Private _t_mysql_user As String
	Private _t_mysql_password As String
	Private _t_mysql_timeout As String

	' Prefix/suffix to fetch element values
	Private Const _prefix_tr_oledb As String = "tr_oledb_"
	Private Const _prefix_tr_mysql As String = "tr_mysql_"
	Private Const _prefix_tr_sqlite As String = "tr_sqlite_"
	Private Const _prefix_tbl_oledb As String = "tbl_oledb_"
	Private Const _prefix_tbl_mysql As String = "tbl_mysql_"
	Private Const _prefix_tbl_sqlite As String = "tbl_sqlite_"
	Private Const _prefix_hid_dbType As String = "hid_dbType_"
	Private Const _prefix_dd_dbType As String = "dd_dbType_"
	Private Const _prefix_tBox As String = "tBox_"
	Private Const _suffix_dd_dbType As String = "DbType"
	Private Const _suffix_tBox_oledbdatasource As String = "oledb_datasource"
	Private Const _suffix_tBox_sqlitedatasource As String = "sqlite_datasource"
	Private Const _suffix_tBox_host As String = "host"
	Private Const _suffix_tBox_port As String = "port"
	Private Const _suffix_tBox_database As String = "database"
	Private Const _suffix_tBox_user As String = "user"
	Private Const _suffix_tBox_password As String = "password"
	Private Const _suffix_tBox_timeout As String = "timeout"

#End Region

#Region "Properties"

	Protected WithEvents div_wizardHolder As System.Web.UI.HtmlControls.HtmlGenericControl
	Protected WithEvents tbl_holder As System.Web.UI.HtmlControls.HtmlTable
	Protected WithEvents btn_save As System.Web.UI.WebControls.Button

#End Region

#Region "Page Load"

	Protected Sub Page_Init(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Init

		' Fetch the license from the application variables
		_license = CType(Me.Application.Item("Application_License"), XLicense.Lic)

		' Check that this server is a Fallback server
		If _license.serverType = XLicense.Enums.ServerType.Primary Then
			' Response.Redirect ends the response, so a primary server never builds the per-server
			' controls.
			Response.Redirect("../../editor/wizard/wizard.aspx")
		End If

		' Load the labels
		LoadLabels()

		' Load the database connections
		LoadDbConnections()

		' Append the save
		div_wizardHolder.Controls.Add(btn_save)

		' Load the scripts
		LoadJS()

	End Sub

	Private Sub LoadLabels()
		btn_save.Text = "Save connections"
	End Sub

#Region "Database connections"

	Private Sub LoadDbConnections()

		' Load the list of database connections
		Dim oSqlError As System.Exception = Nothing
		Dim oDbConnections As List(Of SQL2.DB_Connection) = SQL2.ReadDbConnections(INI.GetIniFilePath, "NinjaAutoprov", oSqlError)

		' An error couldn't be catched here (since we are at the Page_Init level
		' and the DB errors are catched at App level)


		' Loop through the servers to add one wizard holder per server
		' Add the server holder depending on the enabled option
		For Each _server As XLicense.LicPrimaryServer In _license.PrimaryServers

			' Only create the wizards of the enabled servers
			If _server.Enabled Then

				' For each primary server, search the respective dbConnection object
				Dim oDbConnection As DB_Connection = Nothing
				' The loop does not stop at a match, so if several connections share the server
				' GUID the last one wins. With no match the control receives Nothing.
				For Each _conn As DB_Connection In oDbConnections
					If _server.ServerGUID = _conn.ServerID Then
						oDbConnection = _conn
					End If
				Next

				' Create the server control with the available database connection string
				Dim ctrl_dbConnection As ASP.editor_system_dbconnection_ascx = CType(Page.LoadControl("../../editor/system/dbConnection.ascx"), ASP.editor_system_dbconnection_ascx)
				ctrl_dbConnection.isFallBack = True
				ctrl_dbConnection.licenseServerGUID = _server.ServerGUID
				ctrl_dbConnection.licenseServerDesc = _server.Description
				ctrl_dbConnection.licenseServerURL = _server.AutoprovURL
				ctrl_dbConnection.btn_save_clientID = btn_save.ClientID
				ctrl_dbConnection.dbConnection = oDbConnection

				' The position in this list becomes the index passed to SaveValues when saving.
				_arr_WizardConnection.Add(ctrl_dbConnection)

				' Add the controls dynamically
				Dim _innerDiv As New Global.System.Web.UI.HtmlControls.HtmlGenericControl("div")
				_innerDiv.Controls.Add(ctrl_dbConnection)
				_innerDiv.Attributes.Add("class", "wizardBox2")

				' Add the inner div to the wizard div
				div_wizardHolder.Controls.Add(_innerDiv)

			End If
		Next

	End Sub

#End Region

	Private Sub LoadJS()

		Dim _sb As New StringBuilder
		Dim _break As String = System.Environment.NewLine

		_sb.Append(_break & "$(document).ready(function(){")
		' Doubled braces are escapes in AppendFormat and come out as single braces in the script.
		_sb.AppendFormat(_break & "  $('#{0}').css({{ 'margin':'4px' }});", btn_save.ClientID)
		' Widens the holder by 22 pixels once the page is ready, for example from 600 to 622.
		_sb.AppendFormat(_break & "  $('#{0}').width($('#{0}').width() + 22);", div_wizardHolder.ClientID)
		_sb.Append(_break & "});")

		Scripts.RegisterBlockHeader(_sb.ToString, "js_wizard")

	End Sub

#End Region

#Region "Button actions"

	Protected Sub btn_save_Click(sender As Object, e As System.EventArgs) Handles btn_save.Click

		' Create the database connections object
		Dim oDbConnections As New ArrayList
		Dim oDbConnection As DB_Connection

		' Starts at -1 so the first control saves with index 0. Three enabled servers give indexes
		' 0, 1 and 2.
		Dim _i As Integer = -1

		For Each _wizardControl As ASP.editor_system_dbconnection_ascx In _arr_WizardConnection
			_i += 1

			' Add the database connection
			oDbConnection = _wizardControl.SaveValues(_i)
			oDbConnections.Add(oDbConnection)
		Next

		' Save the information to file
		If oDbConnections.Count > 0 AndAlso SaveDbConnections(INI.GetIniFilePath, "NinjaAutoprov", oDbConnections) Then

			' Save the current service state
			INI.SetValue(HelpersAutoprov.INI.VarTypes.Service_State, "0")
			INI.SetValue(HelpersAutoprov.INI.VarTypes.ConfigurationDone, "1")

			' Reload the connection strings as variables of the Application object
			Application.Lock()
			' The lock keeps concurrent requests from reading or writing application state while
			' the list is replaced.
			Application.Set("AppDbConnections", oDbConnections.Cast(Of DB_Connection).ToList)
			Application.UnLock()

			' Redirect to the user/password login
			Response.Redirect("../../editor/builder/login.aspx")

		End If

	End Sub

#End Region

End Class
