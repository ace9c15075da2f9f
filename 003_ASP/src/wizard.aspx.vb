Imports HelpersAutoprov
Imports HelpersBrileVia
Imports HelpersBrileVia.SQL2

Partial Public Class editor_wizard_wizard
	Inherits System.Web.UI.Page

#Region "Global variables"

	Private _license As HelpersAutoprov.XLicense.Lic
	Private _ctrl_dbConnection As ASP.editor_system_dbconnection_ascx

#End Region

#Region "Properties"

	Protected WithEvents hid_dbType As System.Web.UI.WebControls.HiddenField
	Protected WithEvents div_wizardHolder As System.Web.UI.HtmlControls.HtmlGenericControl
	Protected WithEvents tbl_holder As System.Web.UI.HtmlControls.HtmlTable
	Protected WithEvents btn_save As System.Web.UI.WebControls.Button
	Protected WithEvents tbl_save As System.Web.UI.HtmlControls.HtmlTable

#End Region

#Region "Page Load"

	Protected Sub Page_Init(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Init

		' Fetch the license from the application object
		_license = CType(Me.Application.Item("Application_License"), XLicense.Lic)

		' The wizard is designed to populate the autoprovisioning database from scratch... if we are on 
		' a fallback server, then that database already exists
		If _license.serverType = XLicense.Enums.ServerType.Fallback Then
			' Response.Redirect ends the response here, so a fallback server never reaches the
			' connection loading below.
			Response.Redirect("../../editor/wizard/wizard_fallback.aspx")
		End If

		' Load the list of database connections
		Dim oSqlError As System.Exception = Nothing
		Dim oDbConnections As List(Of SQL2.DB_Connection) = SQL2.ReadDbConnections(INI.GetIniFilePath, "NinjaAutoprov", oSqlError)

		' An error couldn't be catched here (since we are at the Page_Init level
		' and the DB errors are catched at App level)

		' Select the connection for the current server
		Dim oDbConnection As DB_Connection = Nothing
		' The loop does not stop at a match, so if several connections share the server GUID the
		' last one wins. With no match the control receives Nothing.
		For Each _conn As DB_Connection In oDbConnections
			If _license.serverGUID = _conn.ServerID Then
				oDbConnection = _conn
			End If
		Next

		' Create the server control with the available database connection string
		_ctrl_dbConnection = CType(Page.LoadControl("../../editor/system/dbConnection.ascx"), ASP.editor_system_dbconnection_ascx)
		_ctrl_dbConnection.isFallBack = False
		_ctrl_dbConnection.licenseServerGUID = _license.serverGUID
		_ctrl_dbConnection.btn_save_clientID = btn_save.ClientID
		_ctrl_dbConnection.dbConnection = oDbConnection

		' Adding tbl_save after the connection control moves the save table out of its place in
		' the markup, so it renders below the fields.
		div_wizardHolder.Controls.Add(_ctrl_dbConnection)
		div_wizardHolder.Controls.Add(tbl_save)

		LoadLabels()

	End Sub

	Private Sub LoadLabels()
		btn_save.Text = "Save configuration"
	End Sub

#End Region

#Region "Button actions"

	Protected Sub btn_save_Click(sender As Object, e As System.EventArgs) Handles btn_save.Click

		' Create the database connections object
		Dim oDbConnections As New ArrayList
		Dim oDbConnection As DB_Connection

		' Add the database connection
		oDbConnection = _ctrl_dbConnection.SaveValues(0)
		' Only this server's connection is saved, always at index 0.
		oDbConnections.Add(oDbConnection)

		' Save the information to file
		If SaveDbConnections(INI.GetIniFilePath, "NinjaAutoprov", oDbConnections) Then

			' Save the current service state
			INI.SetValue(HelpersAutoprov.INI.VarTypes.Service_State, "0")
			INI.SetValue(HelpersAutoprov.INI.VarTypes.ConfigurationDone, "1")

			' Reload the connection strings as variables of the Application object
			Application.Lock()
			' The lock keeps other requests from touching application state while the list is
			' swapped in.
			Application.Set("AppDbConnections", oDbConnections.Cast(Of DB_Connection).ToList)
			Application.UnLock()

			' Redirect to the user/password login
			Response.Redirect("../../editor/builder/login.aspx")

		End If

	End Sub

#End Region

End Class
