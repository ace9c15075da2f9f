' Lists, adds, edits and marks as deleted the global-set parameter records of one scheme in a
' RadGrid. Setup runs once per page instance from whichever of Page_Init or rGrid_Init fires
' first. It loads the session agent, its show and edit rights, and the localised labels that the
' grid columns are built from. The scheme GUID comes from the sid query string on the first
' request and is then carried in the hidden field. From there it feeds both the data query and
' every save. Parameter text is shown with a break after each :: separator, and a break directly
' after :: is removed again before saving.
Imports HelpersBrileVia, HelpersLanbeVia, Queries2

Partial Class editor_phone_params_params
    Inherits System.Web.UI.Page
    Implements System.Web.SessionState.IRequiresSessionState

    ''' <summary>
    ''' Read from the session in _initPage and written back in Page_Unload, so the same object is
    ''' stored at the end of each request.
    ''' </summary>
    Protected vars As SessionVars

    ''' <summary>
    ''' Lets _initPage run only once per page instance, even though both Page_Init and rGrid_Init
    ''' call it.
    ''' </summary>
    Private _pageInitialized As Boolean = False
    Private _rightShow, _rightEdit As Boolean 'PageRights

    ''' <summary>
    ''' Filled in rGrid_Init and passed to RenderTableView and RenderColumnCreated to build and
    ''' style the grid's columns.
    ''' </summary>
    Private _gridCols As New List(Of RadGrid.GridColumn)

    Private _rAjaxManager As Telerik.Web.UI.RadAjaxManager
    Private _rAjaxLoadPanel As Telerik.Web.UI.RadAjaxLoadingPanel

    'Const
    Private Const _dataMember As String = "Params"

    ''' <summary>
    ''' These command names are also the column unique names that ItemDataBound and ItemCommand look
    ''' up.
    ''' </summary>
    Private Const _c_Edit As String = "COMMAND_Edit"
    Private Const _c_Delete As String = "COMMAND_Delete"

    ''' <summary>
    ''' Data field names. GUID and boolActive are also the table view's data key names.
    ''' </summary>
    Private Const _i_GUID As String = "GUID"
    Private Const _i_boolActive As String = "boolActive"
    Private Const _i_params As String = "params"
    'Resources

    Private _t_addNew As String
    Private _t_edit As String
    Private _t_setActivated As String
    Private _t_setDesactivated As String
    Private _t_delete As String
    Private _t_restore As String
    Private _t_remove As String
    Private _a_delete As String
    Private _a_remove As String
    Private _a_dataSaved As String
    Private _t_noRecords As String

    Private _h_active As String
    Private _h_params As String

    Private _e_checkInput As String
    Private _e_emptyParams As String

    Private Sub _initPage()
        If (_pageInitialized = False) Then
            'Because of an ASP.NET bug, sometimes Page_Init is executed 2nd time after an postback
            _pageInitialized = True

            vars = CType(Session("SessionVariables"), SessionVars)
            ' A missing session object or an empty agent GUID sends the user to the error page
            ' before any rights are checked.
            If vars Is Nothing OrElse vars.agent.GUID = "" Then Response.Redirect("../../editor/builder/error.aspx")

            With vars.agent
                ' The edit right gates the edit, active and delete columns, the Add command row,
                ' and every save or delete.
                _rightShow = PageRights.HasRight(vars.agent, Consts.Rights.Params_Show)
                _rightEdit = PageRights.HasRight(vars.agent, Consts.Rights.Params_Edit)

                PageRights.HasPageRights(vars.agent, _rightShow, _rightEdit, "You are not allowed to see this page!")
            End With
            ' Labels must be ready here because rGrid_Init builds the column headers and tooltips
            ' from them right afterwards.
            LoadLabels()
        End If
    End Sub

    Protected Sub Page_Init(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Init
        _initPage()
    End Sub

    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        ' Runs on every request, postbacks included, so the grid's AJAX setting is always
        ' registered.
        LoadAjax()

        If Not IsPostBack Then
            'Save the scheme GUID
            hid_SchemeGUID.Value = Request.QueryString("sid")

            ' Without a scheme GUID the page controls are cleared through
            ' PageRights.ClearPageControls.
            If hid_SchemeGUID.Value = "" Then
                PageRights.ClearPageControls("")
            End If
        End If
    End Sub

    Protected Sub Page_Unload(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Unload
        If Not vars Is Nothing Then Session("SessionVariables") = vars
    End Sub

    Private Sub LoadLabels()

        ' Each text is read by page id, category and index. Index 1 is handed to SetGridStrings,
        ' which fills the shared grid texts. Indexes 6, 7, 11 and 12 give the check-input and
        ' empty-params messages and the two column headers.
        Dim ResourceMan As System.Resources.ResourceManager = Resources.GetResourceManager(vars.Language)
        Dim IdCheck As String = "editor_builder_phone_params_params"
        Dim Category As String = ""
        Dim strXml As String = Resources.GetString(ResourceMan, IdCheck, Category, 1, False)

        Resources.SetGridStrings(ResourceMan, strXml, _t_addNew, _t_edit, "", "", _t_delete, _a_delete, _t_restore, _t_remove, _a_remove, _t_setActivated, _t_setDesactivated, _a_dataSaved, _t_noRecords)

        _e_checkInput = Resources.GetString(ResourceMan, IdCheck, Category, 6, True)
        _e_emptyParams = Resources.GetString(ResourceMan, IdCheck, Category, 7, True)

        _h_active = Resources.GetString(ResourceMan, IdCheck, Category, 11, True)
        _h_params = Resources.GetString(ResourceMan, IdCheck, Category, 12, True)

    End Sub

    Private Sub LoadAjax()
        ' The AJAX manager and loading panel live on the master page, so they are found by ID
        ' there rather than declared on this page.
        _rAjaxManager = DirectCast(Master.FindControl("rAjaxManager"), Telerik.Web.UI.RadAjaxManager)
        _rAjaxLoadPanel = DirectCast(Master.FindControl("rAjaxLoadPanel"), Telerik.Web.UI.RadAjaxLoadingPanel)

        ' The grid is both trigger and updated control, so its commands refresh only the grid,
        ' with the loading panel shown meanwhile.
        _rAjaxManager.AjaxSettings.AddAjaxSetting(rGrid, rGrid, _rAjaxLoadPanel)
    End Sub

#Region "rGrid"
    Protected Sub rGrid_Init(ByVal sender As Object, ByVal e As System.EventArgs) Handles rGrid.Init
        ' Can run before Page_Init, so rights and labels are loaded here before any column is
        ' defined.
        _initPage()

        'General Style
        RadGrid.SetGeneralSettings(rGrid, True, "Default", 0, 0)

        'Control Style
        Style.RadGrid.SetStyle_Autoprov()

        RadGrid.ImgFolder = Consts.URLs.Images.FolderPath
        RadGrid.ImgURLEdit = "ico16_edit.png"
        RadGrid.ImgURLUpdate = "ico16_update.png"
        RadGrid.ImgURLCancel = "ico16_cancel.png"

        With rGrid
            'Columns
            'Data Columns
            _gridCols.Add(New RadGrid.GridColumn(_i_GUID, False, "", 0, System.Web.UI.WebControls.HorizontalAlign.NotSet, System.Web.UI.WebControls.HorizontalAlign.NotSet))
            _gridCols.Add(New RadGrid.GridColumn(_c_Edit, _rightEdit, 1, Telerik.Web.UI.GridButtonColumnType.ImageButton, _t_edit))
            _gridCols.Add(New RadGrid.GridColumn(_i_boolActive, _rightEdit, _h_active))
            'logical, not editable param
            _gridCols.Add(New RadGrid.GridColumn(_i_params, True, _h_params, 0, System.Web.UI.WebControls.HorizontalAlign.NotSet, System.Web.UI.WebControls.HorizontalAlign.NotSet))
            'Command Columns
            _gridCols.Add(New RadGrid.GridColumn(_c_Delete, _rightEdit, "", 1, Telerik.Web.UI.GridButtonColumnType.ImageButton, _t_delete, _a_delete, "ico16_delete.png"))

            'Inserting Columns
            RadGrid.RenderTableView(.MasterTableView, _gridCols)

            With .MasterTableView
                ' ItemCommand reads the GUID key of a row to tell an update from an insert.
                .DataKeyNames = New String() {_i_GUID, _i_boolActive}
                .DataMember = _dataMember


                ' The Add command row appears only for users with the edit right.
                .CommandItemDisplay = CType(IIf(_rightEdit, Telerik.Web.UI.GridCommandItemDisplay.Top, Telerik.Web.UI.GridCommandItemDisplay.None), Telerik.Web.UI.GridCommandItemDisplay)
                .EditFormSettings.ColumnNumber = 3
                .EditMode = Telerik.Web.UI.GridEditMode.EditForms
            End With

        End With
    End Sub

    Protected Sub rGrid_NeedDataSource(ByVal source As Object, ByVal e As Telerik.Web.UI.GridNeedDataSourceEventArgs) Handles rGrid.NeedDataSource
        ' Called again on every Rebind. It queries the scheme from the hidden field, limited to
        ' the global parameter set type.
        rGrid.DataSource = Queries2.Params.getParams_DT(hid_SchemeGUID.Value, AutoprovConsts.ParamsTypes.GlobalSet, False)
    End Sub

    Protected Sub rGrid_ColumnCreated(ByVal sender As Object, ByVal e As Telerik.Web.UI.GridColumnCreatedEventArgs) Handles rGrid.ColumnCreated
        RadGrid.RenderColumnCreated(_gridCols, e.OwnerTableView.Columns)
    End Sub

    Protected Sub rGrid_ItemCreated(ByVal sender As Object, ByVal e As Telerik.Web.UI.GridItemEventArgs) Handles rGrid.ItemCreated
        ' Only the command row is customised, giving it the Add label and the large add icon.
        If TypeOf e.Item Is Telerik.Web.UI.GridCommandItem Then
            With DirectCast(e.Item, Telerik.Web.UI.GridCommandItem)
                RadGrid.RenderCommandRow(DirectCast(e.Item, Telerik.Web.UI.GridCommandItem), _t_addNew, "", "ico32_add.png")
            End With
        End If
    End Sub

    Protected Sub rGrid_ItemDataBound(ByVal sender As Object, ByVal e As Telerik.Web.UI.GridItemEventArgs) Handles rGrid.ItemDataBound
        If TypeOf e.Item Is Telerik.Web.UI.GridDataItem Then
            With DirectCast(e.Item, Telerik.Web.UI.GridDataItem)
                If .IsInEditMode = True Then
                    'EDIT
                    'ButtonColumn
                    .Item(_c_Edit).Width = System.Web.UI.WebControls.Unit.Pixel(35)

                    Dim editItem As Telerik.Web.UI.GridEditableItem = CType(e.Item, Telerik.Web.UI.GridEditableItem)
                    Dim editMananger As Telerik.Web.UI.GridEditManager = editItem.EditManager
                    ' In edit mode the params editor becomes a large multi-line box with one
                    ' separator per line. For example, a::b::c is shown as a::, b:: and c on three
                    ' lines.
                    Dim editColumn As Telerik.Web.UI.GridTextBoxColumnEditor = CType(editMananger.GetColumnEditor(_i_params), Telerik.Web.UI.GridTextBoxColumnEditor)
                    With editColumn.TextBoxControl
                        .TextMode = System.Web.UI.WebControls.TextBoxMode.MultiLine
                        .Columns = 120
                        .Rows = 18

                        Dim tbValue As String = .Text
                        tbValue = Replace(tbValue, "::", "::" & Environment.NewLine)
                        .Text = tbValue
                    End With
                Else
                    'VIEW
                    Dim paramsValue As String = Server.HtmlEncode(Server.HtmlDecode(.Item(_i_params).Text))
                    paramsValue = Replace(paramsValue, Environment.NewLine, "<br>")
                    paramsValue = Replace(paramsValue, "::", "::<br>")

                    .Item(_i_params).Text = paramsValue

                    'checkBoxes
                    Dim checked As Boolean = CType(.Item(_i_boolActive).Controls(0), System.Web.UI.WebControls.CheckBox).Checked
                    Dim imageUrl As String = String.Format(Consts.URLs.Images.Icons.x16.true_false, CStr(checked).ToLower)
                    Dim alt As String = CStr(IIf(checked, _t_setDesactivated, _t_setActivated))

                    .Item(_i_boolActive).Controls.Clear()
                    .Item(_i_boolActive).Text = HTML.ImageTag(imageUrl, alt, "", "")
                End If
            End With
        End If
    End Sub

    Protected Sub rGrid_ItemCommand(ByVal source As Object, ByVal e As Telerik.Web.UI.GridCommandEventArgs) Handles rGrid.ItemCommand
        Dim schemeGUID As String = hid_SchemeGUID.Value
        Dim AccessTypeGUID As String = ""
        Dim ok As Boolean = False
        ' Items without a row index give no key, so AccessTypeGUID stays empty. An empty value
        ' later marks the save as an insert.
        If e.Item.ItemIndex > -1 Then
            AccessTypeGUID = RadGrid.GetKeyValue(e.Item, _i_GUID)
        End If

        Select Case e.CommandName
            Case "InitInsert"
                ' Starting an insert closes any open edit form, so only one form is shown at a
                ' time.
                e.Item.OwnerTableView.OwnerGrid.EditIndexes.Clear()
            Case _c_Edit
                ' Opening an edit form closes a pending insert form.
                e.Item.OwnerTableView.IsItemInserted = False
            Case "PerformInsert", "Update"
                'SaveData
                Dim InsUpd As String = ""
                Dim ht As New Hashtable
                'Extract new information
                e.Item.OwnerTableView.ExtractValuesFromItem(ht, CType(e.Item, Telerik.Web.UI.GridEditableItem))
                ' An empty key means a new record, so a new GUID is generated for it.
                If AccessTypeGUID = "" Then
                    AccessTypeGUID = HelpersBrileVia.Common.NewGUID(32)
                End If

                Dim boolActive As Integer = 0
                ' Stored as 1 or 0. A missing value in the hashtable converts to False and gives
                ' 0.
                If CBool(ht(_i_boolActive)) Then boolActive = 1
                Dim idx As Integer = -1

                'Save paramsValue
                Dim paramsValue As String = CStr(ht(_i_params))
                ' Only a break directly after "::" is removed (a browser posts its breaks as CR LF). Any other line breaks
                ' the user typed are saved as they are.
                paramsValue = Replace(paramsValue, "::" & vbCrLf, "::")

                'CHECK INPUT
                Dim hasError As Boolean = False
                Dim errors As New ArrayList
                ' Empty text is the only rejected input. Cancelling the command keeps the form
                ' open and shows the check-input warning.
                If paramsValue = "" Then
                    hasError = True
                    errors.Add(_e_emptyParams)
                End If

                If hasError Then
                    e.Canceled = True
                    InfoBox.ShowInfobox(_e_checkInput, InfoBox.InfoBoxType.WARNING, 5)
                ElseIf _rightEdit Then
                    'Save
                    ok = Queries2.Params.Save(AccessTypeGUID, schemeGUID, boolActive, AutoprovConsts.ParamsTypes.GlobalSet, "0", paramsValue, idx, 0, False)
                End If

            Case _c_Delete
                ' Short-circuits when the edit right is missing. Otherwise it passes the params
                ' table, this row's GUID and the GUID key field to SetAsDeleted.
                ok = _rightEdit AndAlso Queries2.Common.SetAsDeleted(AutoprovConsts.dbTables.ninja_params, AccessTypeGUID, _i_GUID)
        End Select
        ' Only a successful save or delete rebinds the grid, which raises NeedDataSource again,
        ' and shows the confirmation.
        If ok Then
            e.Item.OwnerTableView.OwnerGrid.Rebind()
            InfoBox.ShowInfobox(_a_dataSaved, InfoBox.InfoBoxType.CONFIRMATION, 3)
        End If
    End Sub
#End Region

End Class
