Imports System.Resources
Imports System.Web.UI.HtmlControls
Imports Telerik.Web.UI
Imports HelpersBrileVia.PageRights
Imports HelpersBrileVia.Resources

Public Class editor_licensing_licenseKeys
    Inherits System.Web.UI.Page
    Implements System.Web.SessionState.IRequiresSessionState

    Protected WithEvents hid_gridExpands As HiddenField
    Protected WithEvents hid_guid As HiddenField
    Protected WithEvents rCal_ValidUntil As Telerik.Web.UI.RadCalendar
    Protected WithEvents div_datePicker As HtmlGenericControl
    Protected WithEvents lbl_FilterSchemes As Label
    Protected WithEvents dd_FilterSchemes As DropDownList
    Protected WithEvents lbl_FilterCustomerNumber As Label
    Protected WithEvents tBox_FilterCustomerNumber As TextBox
    Protected WithEvents lbl_FilterInvoiceNumber As Label
    Protected WithEvents tBox_FilterInvoiceNumber As TextBox
    Protected WithEvents lbl_FilterLicenseKey As Label
    Protected WithEvents tBox_FilterLicenseKey As TextBox
    Protected WithEvents lbl_FilterPhoneID As Label
    Protected WithEvents tBox_FilterPhoneID As TextBox
    Protected WithEvents rad_TestKey As RadioButtonList
    Protected WithEvents btn_FilterSet As ImageButton
    Protected WithEvents btn_FilterClear As ImageButton
    Protected WithEvents tbl_filterBox As HtmlTable
    Protected WithEvents rGrid As Telerik.Web.UI.RadGrid

    Protected vars As SessionVars

    Private _pageInitialized As Boolean = False
    Private _rightShow, _rightEdit As Boolean
    Private _gridCols, _phoneIDCols, _logCols As New ArrayList
    Private _schemes As DataTable
    Private _t_pageTitle, _t_yes, _t_no, _t_all As String
    Private _h As New Dictionary(Of String, String)

    Private Const _dmLicenseKeys As String = "LicenseKeys"
    Private Const _dmPhoneIDs As String = "PhoneIDs"
    Private Const _dmLogs As String = "Logs"
    Private Const _dmSchemes As String = "Schemes"
    'ITEM KEYS
    Private Const _i_GUID As String = "GUID"
    Private Const _i_SchemeGUID As String = "SchemeGUID"
    Private Const _i_CustomerNumber As String = "CustomerNumber"
    Private Const _i_InvoiceNumber As String = "InvoiceNumber"
    Private Const _i_LicenseKey As String = "LicenseKey"
    Private Const _i_LicenseCounter As String = "LicenseCounter"
    Private Const _i_IsActive As String = "IsActive"
    Private Const _i_IsTestKey As String = "IsTestKey"
    Private Const _i_LicenseDate As String = "LicenseDate"
    Private Const _i_ValidUntil As String = "ValidUntil"
    Private Const _i_PhoneId As String = "PhoneId"
    Private Const _i_CreatedDate As String = "CreatedDate"
    Private ReadOnly _i_PhoneIDCols As String() = {_i_PhoneId, "MD5", "PhoneStatus", "SoftwareVersion", "LocalIP", "LastVersionUpdate", _i_CreatedDate}
    Private ReadOnly _i_LogCols As String() = {"SoftwareVersion", "PhoneStatus", "Reason", "ReasonString", _i_CreatedDate}

    Private Sub _initPage()
        If _pageInitialized Then Exit Sub
        _pageInitialized = True
        vars = CType(Session("SessionVariables"), SessionVars)
        If vars Is Nothing OrElse vars.agent.GUID = "" Then Response.Redirect("../../editor/builder/error.aspx")
        _rightShow = HasRight(vars.agent, 121)
        _rightEdit = HasRight(vars.agent, 122)
        HasPageRights(vars.agent, _rightShow, _rightEdit, "You are not allowed to see this page!")
        LoadLabels()
        Helpers.Common.SetPageTitle(_t_pageTitle)
    End Sub

    Protected Sub Page_Init(sender As Object, e As EventArgs) Handles Me.Init
        _initPage()
    End Sub

    Protected Sub Page_Load(sender As Object, e As EventArgs) Handles Me.Load
        If Not IsPostBack Then LoadObjects()
        ' A date picked for a row (hid_guid) posts back at once and becomes its valid-until date.
        If IsPostBack AndAlso hid_guid.Value > "" AndAlso rCal_ValidUntil.SelectedDate.Year > 1899 Then
            Queries2.Licensing.SetLicenseValidUntil(hid_guid.Value, rCal_ValidUntil.SelectedDate)
            hid_guid.Value = ""
            rGrid.Rebind()
        End If
        rCal_ValidUntil.Attributes("onchange") = ClientScript.GetPostBackEventReference(rCal_ValidUntil, "")
        LoadJS()
    End Sub

    Protected Sub Page_Unload(sender As Object, e As EventArgs) Handles Me.Unload
        If vars IsNot Nothing Then Session("SessionVariables") = vars
    End Sub

    Private Sub LoadLabels()
        Dim rm As ResourceManager = GetResourceManager(vars.Language)
        Const resName As String = "editor_builder_licensing_licenseKeys"
        _t_pageTitle = GetString(rm, resName, "", 2, False)
        _t_yes = GetGeneralString(rm, GeneralStrings.Yes, "", False)
        _t_no = GetGeneralString(rm, GeneralStrings.No, "", False)
        _t_all = GetString(rm, resName, "", 3, False)
        ' column headers: the key list 10-18, its phone IDs 20-26, their logs 30-34
        Dim i As Integer = 10
        For Each col As String In {_i_SchemeGUID, _i_CustomerNumber, _i_InvoiceNumber, _i_LicenseKey, _i_LicenseCounter, _i_IsActive, _i_IsTestKey, _i_LicenseDate, _i_ValidUntil}
            _h(col) = GetString(rm, resName, "", i, True)
            i += 1
        Next
        For i = 0 To _i_PhoneIDCols.Length - 1
            _h(_dmPhoneIDs & _i_PhoneIDCols(i)) = GetString(rm, resName, "", 20 + i, True)
        Next
        For i = 0 To _i_LogCols.Length - 1
            _h(_dmLogs & _i_LogCols(i)) = GetString(rm, resName, "", 30 + i, True)
        Next
        For Each ctrl As System.Web.UI.Control In New System.Web.UI.Control() {lbl_FilterSchemes, lbl_FilterCustomerNumber, lbl_FilterInvoiceNumber, lbl_FilterLicenseKey, lbl_FilterPhoneID}
            GetControlString(rm, resName, "", True, ctrl)
        Next
        GetControlString(rm, resName, "", False, btn_FilterSet)
        GetControlString(rm, resName, "", False, btn_FilterClear)
    End Sub

    Private Sub LoadObjects()
        dd_FilterSchemes.DataSource = Queries2.Schemes.getSchemesList(True, Nothing)
        dd_FilterSchemes.DataTextField = "Description"
        dd_FilterSchemes.DataValueField = "GUID"
        dd_FilterSchemes.DataBind()
        dd_FilterSchemes.Items.Insert(0, New ListItem(_t_all, ""))
        rad_TestKey.RepeatDirection = RepeatDirection.Horizontal
        rad_TestKey.Items.Add(New ListItem(_t_all, "-1"))
        rad_TestKey.Items.Add(New ListItem(_t_yes, "1"))
        rad_TestKey.Items.Add(New ListItem(_t_no, "0"))
        rad_TestKey.SelectedIndex = 0
        btn_FilterSet.ImageUrl = Consts.URLs.Images.Icons.x16.true
        btn_FilterClear.ImageUrl = Consts.URLs.Images.Icons.x16.delete
    End Sub

    Private Sub LoadJS()
        Dim hid_reqArgs_ClientID As String = CType(Master.FindControl("hid_AjaxRequestArgs"), HiddenField).ClientID
        Dim sb As New Text.StringBuilder
        Dim nl As String = Environment.NewLine
        sb.Append(nl & "function showLicenseKey(guid, title){")
        sb.AppendFormat(nl & "  $('#{0}').val('{1}');", hid_reqArgs_ClientID, rGrid.UniqueID)
        sb.AppendFormat(nl & "  radWin_Open('../../editor/licensing/licenseKey.aspx?GUID=' + guid, title, 720, null, $('#{0}'));", rGrid.ClientID)
        sb.Append(nl & "  return false;")
        sb.Append(nl & "}")
        sb.Append(nl & "function showValidUntil(guid){")
        sb.AppendFormat(nl & "  $('#{0}').val(guid);", hid_guid.ClientID)
        sb.AppendFormat(nl & "  $('#{0}').toggle();", div_datePicker.ClientID)
        sb.Append(nl & "  return false;")
        sb.Append(nl & "}")
        HelpersBrileVia.Scripts.RegisterBlockHeader(sb.ToString, "")
    End Sub

    ''' <summary>The filter the controls hold; the grid pages the keys it gives.</summary>
    Private Function GetFilter() As Structures.Licensing.Filter
        Dim testKey As Integer = -1
        If rad_TestKey.SelectedValue > "" Then testKey = CInt(rad_TestKey.SelectedValue)
        Return New Structures.Licensing.Filter(dd_FilterSchemes.SelectedValue, tBox_FilterCustomerNumber.Text.Trim, tBox_FilterInvoiceNumber.Text.Trim,
                                               tBox_FilterLicenseKey.Text.Trim, tBox_FilterPhoneID.Text.Trim, testKey,
                                               0, Integer.MaxValue)
    End Function

    Protected Sub btn_FilterSet_Click(sender As Object, e As System.Web.UI.ImageClickEventArgs) Handles btn_FilterSet.Click
        rGrid.Rebind()
    End Sub

    Protected Sub btn_FilterClear_Click(sender As Object, e As System.Web.UI.ImageClickEventArgs) Handles btn_FilterClear.Click
        dd_FilterSchemes.SelectedIndex = 0
        tBox_FilterCustomerNumber.Text = ""
        tBox_FilterInvoiceNumber.Text = ""
        tBox_FilterLicenseKey.Text = ""
        tBox_FilterPhoneID.Text = ""
        rad_TestKey.SelectedIndex = 0
        rGrid.Rebind()
    End Sub

#Region "GRID:"
    Protected Sub rGrid_Init(sender As Object, e As EventArgs) Handles rGrid.Init
        _initPage()
        HelpersLanbeVia.RadGrid.SetGeneralSettings(rGrid, True, "Default", 0, 0)
        HelpersLanbeVia.Style.RadGrid.SetStyle_Autoprov()
        _gridCols.Add(New HelpersLanbeVia.RadGrid.GridColumn(_i_GUID, False, "", 0, HorizontalAlign.NotSet, HorizontalAlign.NotSet))
        _gridCols.Add(New HelpersLanbeVia.RadGrid.GridColumn(_i_SchemeGUID, True, _h(_i_SchemeGUID), 0, HorizontalAlign.NotSet, HorizontalAlign.NotSet))
        _gridCols.Add(New HelpersLanbeVia.RadGrid.GridColumn(_i_CustomerNumber, True, _h(_i_CustomerNumber), 0, HorizontalAlign.NotSet, HorizontalAlign.NotSet))
        _gridCols.Add(New HelpersLanbeVia.RadGrid.GridColumn(_i_InvoiceNumber, True, _h(_i_InvoiceNumber), 0, HorizontalAlign.NotSet, HorizontalAlign.NotSet))
        _gridCols.Add(New HelpersLanbeVia.RadGrid.GridColumn(_i_LicenseKey, True, _h(_i_LicenseKey), 0, HorizontalAlign.NotSet, HorizontalAlign.NotSet))
        _gridCols.Add(New HelpersLanbeVia.RadGrid.GridColumn(_i_LicenseCounter, True, _h(_i_LicenseCounter), 0, HorizontalAlign.Center, HorizontalAlign.Center))
        _gridCols.Add(New HelpersLanbeVia.RadGrid.GridColumn(_i_IsActive, True, _h(_i_IsActive)))
        _gridCols.Add(New HelpersLanbeVia.RadGrid.GridColumn(_i_IsTestKey, True, _h(_i_IsTestKey)))
        _gridCols.Add(New HelpersLanbeVia.RadGrid.GridColumn(_i_LicenseDate, True, _h(_i_LicenseDate), 0, HorizontalAlign.Center, HorizontalAlign.Center))
        _gridCols.Add(New HelpersLanbeVia.RadGrid.GridColumn(_i_ValidUntil, True, _h(_i_ValidUntil), 0, HorizontalAlign.Center, HorizontalAlign.Center))
        HelpersLanbeVia.RadGrid.RenderTableView(rGrid.MasterTableView, _gridCols)
        rGrid.PageSize = vars.sys_recordsetCountSchemes
        With rGrid.MasterTableView
            .DataKeyNames = New String() {_i_GUID}
            .DataMember = _dmLicenseKeys
            .CommandItemDisplay = GridCommandItemDisplay.None
            .AllowPaging = True
            .PagerStyle.Mode = GridPagerMode.NextPrevAndNumeric
            .PagerStyle.Position = GridPagerPosition.Top
            .HierarchyDefaultExpanded = True
        End With
        ' each key's phone IDs, and below each phone ID its logs, as GetLicenseKeys gives them
        Dim tvPhoneIDs As GridTableView = AddDetailTable(rGrid.MasterTableView, _dmPhoneIDs, _i_PhoneIDCols, _phoneIDCols, _i_LicenseKey)
        tvPhoneIDs.HierarchyDefaultExpanded = True
        AddDetailTable(tvPhoneIDs, _dmLogs, _i_LogCols, _logCols, _i_LicenseKey, _i_PhoneId)
    End Sub

    Private Function AddDetailTable(parent As GridTableView, dataMember As String, columns As String(), gridCols As ArrayList, ParamArray keys As String()) As GridTableView
        Dim tv As New GridTableView(rGrid)
        For Each key As String In keys
            tv.ParentTableRelation.Add(New GridRelationFields With {.MasterKeyField = key, .DetailKeyField = key})
        Next
        tv.DataMember = dataMember
        tv.DataKeyNames = New String() {_i_GUID}
        For Each col As String In columns
            gridCols.Add(New HelpersLanbeVia.RadGrid.GridColumn(col, True, _h(dataMember & col), 0, HorizontalAlign.NotSet, HorizontalAlign.NotSet))
        Next
        HelpersLanbeVia.RadGrid.RenderTableView(tv, gridCols)
        parent.DetailTables.Add(tv)
        Return tv
    End Function

    Protected Sub rGrid_NeedDataSource(source As Object, e As GridNeedDataSourceEventArgs) Handles rGrid.NeedDataSource
        Dim count As Integer
        Dim DS As DataSet = Queries2.Licensing.GetLicenseKeys(count, _dmLicenseKeys, _dmPhoneIDs, _dmLogs, _dmSchemes, GetFilter())
        _schemes = DS.Tables(_dmSchemes)
        rGrid.DataSource = DS
    End Sub

    Protected Sub rGrid_ColumnCreated(sender As Object, e As GridColumnCreatedEventArgs) Handles rGrid.ColumnCreated
        Dim dm As String = e.OwnerTableView.DataMember
        HelpersLanbeVia.RadGrid.RenderColumnCreated(If(dm = _dmPhoneIDs, _phoneIDCols, If(dm = _dmLogs, _logCols, _gridCols)), e.OwnerTableView.Columns)
    End Sub

    Protected Sub rGrid_ItemDataBound(sender As Object, e As GridItemEventArgs) Handles rGrid.ItemDataBound
        If TypeOf e.Item Is GridDataItem AndAlso e.Item.ItemIndex > -1 AndAlso e.Item.OwnerTableView.DataMember = _dmLicenseKeys Then
            Dim dItem As GridDataItem = CType(e.Item, GridDataItem)
            Dim theGUID As String = CStr(dItem.OwnerTableView.DataKeyValues(dItem.ItemIndex)(_i_GUID))
            Dim schemes As DataRow() = _schemes.Select(String.Format("GUID='{0}'", dItem(_i_SchemeGUID).Text.Replace("'", "''")))
            dItem(_i_SchemeGUID).Text = If(schemes.Length > 0, CStr(schemes(0)("Description")), "&nbsp;")
            ' A key opens its record; the valid-until date opens the calendar.
            Dim title As String = HttpUtility.JavaScriptStringEncode(dItem(_i_CustomerNumber).Text)
            dItem(_i_LicenseKey).Text = String.Format("<a href=""#"" onclick=""return showLicenseKey('{0}', '{1}')"">{2}</a>", theGUID, title, IIf(dItem(_i_LicenseKey).Text = "" Or dItem(_i_LicenseKey).Text = "&nbsp;", "&hellip;", dItem(_i_LicenseKey).Text))
            If _rightEdit Then
                dItem(_i_ValidUntil).Text = String.Format("<a href=""#"" onclick=""return showValidUntil('{0}')"">{1}</a>", theGUID, dItem(_i_ValidUntil).Text)
            End If
        End If
    End Sub
#End Region
End Class
