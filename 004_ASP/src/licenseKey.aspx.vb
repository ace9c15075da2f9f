Imports ObnorelPhone
Imports System.Resources
Imports HelpersBrileVia.InfoBox
Imports HelpersBrileVia.PageRights
Imports HelpersBrileVia.Resources
Imports HelpersSoldeTia
Imports HelpersAutoprov

Partial Class editor_licensing_licenseKey
    Inherits CMSEditors

    Protected vars As SessionVars

    Dim _rightShow, _rightEdit As Boolean
    Dim _license As HelpersAutoprov.XLicense.Lic
    Dim _a_dataSaved As String
    Const _a_noKeyGenerated As String = "No licence key was made: the licence-code generator refused."
    Const _e_checkInput As String = "Check the date (yyyy-MM-dd) and the counter!"

    Protected Sub Page_Init(sender As Object, e As System.EventArgs) Handles Me.Init
        ' Without a session object or with an empty agent GUID the request is redirected to the
        ' error page, so the rest of the page can use vars.agent.
        vars = CType(Session("SessionVariables"), SessionVars)
        If (vars Is Nothing) OrElse (vars.agent.GUID = "") Then Response.Redirect("../../editor/builder/error.aspx")

        ' Both rights are read once per request; _rightEdit later enables or disables the two
        ' buttons.
        _rightShow = HasRight(vars.agent, 121)
        _rightEdit = HasRight(vars.agent, 122)
        HasPageRights(vars.agent, _rightShow, _rightEdit, "You are not allowed to see this page!")

        ' The application-wide licence object is needed only when a new code is generated, for its
        ' trial days and salt key.
        _license = CType(Application("Application_License"), HelpersAutoprov.XLicense.Lic)
        LoadLabels()
    End Sub

    Protected Sub Page_Load(sender As Object, e As System.EventArgs) Handles Me.Load
        If Not IsPostBack Then
            ' The GUID from the query string is kept in a hidden field, so save and generate
            ' postbacks reload the same record through GetJugglerKey.
            hid_GUID.Value = Request.QueryString("GUID")
            LoadObjects()
            LoadValues()
        End If
    End Sub

    Protected Sub Page_Unload(sender As Object, e As System.EventArgs) Handles Me.Unload
        ' The session object is written back at the end of every request in which it was loaded.
        If vars IsNot Nothing Then Session("SessionVariables") = vars
    End Sub

    Private Sub LoadLabels()
        Dim rm As ResourceManager = GetResourceManager(vars.Language)
        Const resName As String = "editor_builder_licensing_licenseKey"

        ' Only this message and the labels come from the language's resources; the two message
        ' constants stay in English.
        _a_dataSaved = GetGeneralString(rm, GeneralStrings.DataSaved, "", False)
        For Each ctrl As System.Web.UI.Control In New System.Web.UI.Control() {lbl_customerNumber, lbl_invoiceNumber, lbl_licenseKey, lbl_licenseDate, lbl_licenseCounter, lbl_params}
            GetControlString(rm, resName, "", True, ctrl)
        Next
        GetControlString(rm, resName, "", False, btn_generateCode)
        GetControlString(rm, resName, "", False, btn_save)
    End Sub

    Private Sub LoadObjects()
        btn_generateCode.ImageUrl = Consts.URLs.Images.Icons.x48.sync
        ' Without edit rights the save button shows the alternative save icon and, like the
        ' generate button, is disabled.
        btn_save.ImageUrl = IIf(_rightEdit, Consts.URLs.Images.Icons.x48.save, Consts.URLs.Images.Icons.x48.save_)
        btn_generateCode.Enabled = _rightEdit
        btn_save.Enabled = _rightEdit
        tbox_params.TextMode = System.Web.UI.WebControls.TextBoxMode.MultiLine
        tbox_params.Rows = 8
    End Sub

    Private Sub LoadValues()
        Dim key As KeysLicense.Autoprovisioning.JugglerKey = GetJugglerKey()
        If key Is Nothing Then Exit Sub
        val_customerNumber.Text = key.CustomerNumber
        val_invoiceNumber.Text = key.InvoiceNumber
        val_licenseKey.Text = key.LicenseKey
        ' A year of 1899 or earlier counts as "no date", so Date.MinValue, which save stores when
        ' the box is empty, shows as an empty box again.
        tbox_licenseDate.Text = IIf(key.LicenseDate.Year > 1899, Format(key.LicenseDate, "yyyy-MM-dd"), "")
        ' The box shows the original counter, while save writes whatever counter is typed here.
        tbox_licenseCounter.Text = CStr(key.LicenseCounterOrig)
        tbox_params.Text = Queries2.Licensing.GetLicenseKeyParams(key.GUID)
    End Sub

    ''' <summary>The licence-key record of the page (?GUID=), or Nothing.</summary>
    Private Function GetJugglerKey() As KeysLicense.Autoprovisioning.JugglerKey
        ' The record is read from the database on every call, so each click works on current data,
        ' not on what the page first showed.
        Dim DR As DataRow = Queries2.Licensing.GetLicenseKey(hid_GUID.Value)
        If DR Is Nothing Then Return Nothing
        Return New KeysLicense.Autoprovisioning.JugglerKey(DR, New DataTable, Queries2.Licensing.GetLicenseKeyParams(hid_GUID.Value))
    End Function

    Protected Sub btn_save_Click(sender As Object, e As System.Web.UI.ImageClickEventArgs) Handles btn_save.Click
        Dim key As KeysLicense.Autoprovisioning.JugglerKey = GetJugglerKey()
        Dim counter As Integer
        Dim licenseDate As Date = Date.MinValue
        ' Input fails on a missing record, a non-integer counter such as "12a" or a non-empty date
        ' Date.TryParse rejects; an empty date passes and leaves licenseDate at Date.MinValue.
        If key Is Nothing OrElse Not Integer.TryParse(tbox_licenseCounter.Text, counter) OrElse
           (tbox_licenseDate.Text > "" AndAlso Not Date.TryParse(tbox_licenseDate.Text, licenseDate)) Then
            ShowInfobox(_e_checkInput, InfoBoxType.Error, 5)
            Exit Sub
        End If
        ' The key text is kept as it is; the factor is recomputed from the test flag and the new
        ' counter.
        If Queries2.Licensing.SetLicenseNewValues(key.GUID, key.LicenseKey, counter, KeysLicense.GetFactor(key.IsTestKey, counter), licenseDate) Then
            ' Parameters are changed only after the values were stored; an empty box removes them
            ' instead of saving empty text.
            If tbox_params.Text > "" Then
                Queries2.Licensing.SaveLicenseParams(key.GUID, tbox_params.Text)
            Else
                Queries2.Licensing.RemoveLicenseParams(key.GUID)
            End If
            CType(Master.FindControl("hid_update"), HiddenField).Value = "1" ' the master's flag, which the opener reads on close
            ShowInfobox(_a_dataSaved, InfoBoxType.Info, 3)
        End If
    End Sub

    ''' <summary>A new code comes from the licence-code generator through KeysLicense; the record keeps its key when none is made.</summary>
    Protected Sub btn_generateCode_Click(sender As Object, e As System.Web.UI.ImageClickEventArgs) Handles btn_generateCode.Click
        Dim key As KeysLicense.Autoprovisioning.JugglerKey = GetJugglerKey()
        If key Is Nothing Then Exit Sub
        ' A generator is built for each click from the licence settings and the three licence-code
        ' table names.
        Dim keys As New KeysLicense(_license.Licensing.TrialDays, _license.saltKey,
                                    DB.GetTableName(AutoprovConsts.dbTables.ninja_keys_license_codes),
                                    DB.GetTableName(AutoprovConsts.dbTables.ninja_keys_license_codes_phoneids),
                                    DB.GetTableName(AutoprovConsts.dbTables.ninja_keys_license_codes_params))
        Dim newKey As String = ""
        Try
            ' Any exception is swallowed, so newKey stays empty and the error message below is
            ' shown instead.
            newKey = keys.GenerateLicenseKey(True, False, False, False, False, False, False, False, False, False, False, key.IsTestKey)
        Catch ex As Exception
        End Try
        If newKey = "" Then
            ShowInfobox(_a_noKeyGenerated, InfoBoxType.Error, 5)
        ElseIf Queries2.Licensing.SetLicenseNewValues(key.GUID, newKey, key.LicenseCounterOrig, key.Factor, Now) Then
            val_licenseKey.Text = newKey
            CType(Master.FindControl("hid_update"), HiddenField).Value = "1" ' the master's flag, which the opener reads on close
            ShowInfobox(_a_dataSaved, InfoBoxType.Info, 3)
        End If
    End Sub
End Class
