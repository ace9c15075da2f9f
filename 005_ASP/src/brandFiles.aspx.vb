Imports HelpersAutoprov.AutoprovConsts
Imports Consts
Imports HelpersBrileVia
Imports HelpersLanbeVia

Partial Public Class editor_phone_params_brandFiles
    Inherits System.Web.UI.Page
    Implements System.Web.SessionState.IRequiresSessionState
    ''' <summary>
    ''' Session state for the signed-in agent and language, read in InitPage and written back to the
    ''' session in Page_Unload.
    ''' </summary>
    Protected vars As SessionVars

#Region " Web Form Designer Generated Code "

    ''' <summary>
    ''' Guard that lets InitPage run its body once per request, even though both the grid's Init and
    ''' the page's Init call it.
    ''' </summary>
    Dim pageInitialized As Boolean = False

    ''' <summary>
    ''' Loads the session, checks page rights, sets _rightEdit and reads the labels. This must
    ''' happen before the grid builds its columns, because the column setup uses _rightEdit and the
    ''' label texts.
    ''' </summary>
    Private Sub InitPage()
        If Not pageInitialized Then
            pageInitialized = True
            '---- init code ----

            ' check session variables
            Try
                ' If the session value is missing or of another type, the cast may throw; the
                ' empty Catch leaves vars as Nothing so the redirect below handles it.
                vars = CType(Session("SessionVariables"), SessionVars)
            Catch
            End Try
            ' OrElse stops vars.agent from being read when vars is Nothing. Response.Redirect ends
            ' the current request by default, so the rights check below is not reached.
            If (vars Is Nothing) OrElse (vars.agent.GUID = "") Then
                Response.Redirect("../../editor/builder/error.aspx")
            End If

            ' check rights
            PageRights.HasPageRights(vars.agent, Rights.BrandFile_Show, Rights.BrandFile_Edit, "You are not allowed to see this page!")

            ' set rights
            _rightEdit = PageRights.HasRight(vars.agent, Rights.BrandFile_Edit)

            ' load lng
            LoadLabels()
        End If

    End Sub
    ''' <summary>
    ''' In ASP.NET, child controls raise Init before the page does, so rGrid_Init has normally run
    ''' InitPage already and this call is skipped by the guard.
    ''' </summary>
    Protected Overloads Sub Page_Init(ByVal sender As Object, ByVal e As EventArgs) Handles MyBase.Init
        InitPage()
    End Sub

#End Region

    Protected WithEvents hid_SchemeGUID As System.Web.UI.WebControls.HiddenField
    Protected WithEvents upl_file As System.Web.UI.HtmlControls.HtmlInputFile
    Protected WithEvents btn_Upload As System.Web.UI.WebControls.ImageButton
    Protected WithEvents tr_upload As System.Web.UI.HtmlControls.HtmlTableRow
    Protected WithEvents rGrid As Telerik.Web.UI.RadGrid

#Region "Grid сonsts & vars"
    ''' <summary>
    ''' Column definitions filled in rGrid_Init and used again in rGrid_ColumnCreated, so the two
    ''' handlers must see the same list.
    ''' </summary>
    Private _gridCols As New ArrayList
    ''' <summary>
    ''' Command names for the grid's button columns; rGrid_ItemCommand matches e.CommandName against
    ''' these.
    ''' </summary>
    Private Const _c_Delete As String = "COMM_delete"
    Private Const _c_download As String = "COMM_Download"

    ''' <summary>
    ''' Data field names of the file rows; GUID is also the grid's data key.
    ''' </summary>
    Private Const _i_GUID As String = "GUID"
    Private Const _i_FileName As String = "FileName"
    Private Const _i_FileSize As String = "FileSize"

    Private _t_noRecords As String
    Private _t_download As String
    Private _t_delete As String
    Private _a_delete As String
    Private _t_fileDeleted As String
    Private _t_filesUploaded As String
    Private _t_fileExists As String
    Private _t_fileTooBig As String
#End Region

    'rights
    Private _rightEdit As Boolean = False

    Private Sub LoadLabels()

        '-=# load language labels #=-
        Dim rm As System.Resources.ResourceManager = Resources.GetResourceManager(vars.Language)

        Dim s_langPrefix As String = "editor_builder_" + "phone_params_brandFiles"
        Dim s_itemLabelPrefix As String = "" 'labels on the content
        ' Resource entry 1 holds the grid texts, which SetGridStrings splits into the delete
        ' tooltip, the delete confirmation and the no-records text.
        Dim s_gridText As String = Resources.GetString(rm, s_langPrefix, s_itemLabelPrefix, 1, False)

        '-=# page specifics #=-

        ' - grid -
        Resources.SetGridStrings(rm, s_gridText, _
            "", "", _
            "", "", _
            _t_delete, _a_delete, _
                      "", "", _
                      "", "", _
                      "", "", _
                      _t_noRecords)

        ' - buttons -
        'image buttons
        Resources.GetControlString(rm, s_langPrefix, s_itemLabelPrefix, False, btn_Upload)
        ' Entries 11 to 15 are message templates. The file-exists template gets the file name as
        ' argument 0, the too-big template gets the formatted size limit, and the uploaded
        ' template gets the file count.
        _t_download = Resources.GetString(rm, s_langPrefix, s_itemLabelPrefix, 11, False)
        _t_fileDeleted = Resources.GetString(rm, s_langPrefix, s_itemLabelPrefix, 12, False)
        _t_filesUploaded = Resources.GetString(rm, s_langPrefix, s_itemLabelPrefix, 13, False)
        _t_fileExists = Resources.GetString(rm, s_langPrefix, s_itemLabelPrefix, 14, False)
        _t_fileTooBig = Resources.GetString(rm, s_langPrefix, s_itemLabelPrefix, 15, False)

    End Sub

    ''' <summary>
    ''' Runs only on the first request that has a scheme id, so the upload row's visibility and the
    ''' image settings must survive postbacks through view state.
    ''' </summary>
    Private Sub LoadObjetcs()

        '- display upload -
        tr_upload.Visible = _rightEdit

        '- images -
        btn_Upload.ImageUrl = URLs.Images.Icons.x32.upload
        upl_file.Attributes.Add("size", "62")

    End Sub

#Region "upload"

    Protected Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        'Put user code to initialize the page here
        If Not IsPostBack Then

            ' The scheme id comes from the "sid" query string. The upload, list, download and
            ' delete code reads it from the query string again instead of from this hidden field.
            hid_SchemeGUID.Value = CType(Request.QueryString("sid"), String)
            ' Without a scheme id the page controls are cleared and the upload row is never set
            ' up.
            If "" = hid_SchemeGUID.Value Then
                PageRights.ClearPageControls("")
            Else
                LoadObjetcs()
            End If
        End If

    End Sub

#End Region


    Protected Sub Page_Unload(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Unload
        If Not vars Is Nothing Then
            ' Stores vars back into the session so that changes made during the request carry over
            ' to later requests.
            Session("SessionVariables") = vars
        End If
    End Sub


    '-------------- UPLOAD ---------------
    Protected Sub btn_Upload_Click(ByVal sender As Object, ByVal e As System.Web.UI.ImageClickEventArgs) Handles btn_Upload.Click

        'set the maxRequestLength attribute of the httpRuntime element (web.config) to 5MB (1MB = 1024)

        If Not _rightEdit Then Exit Sub

        ' Only the first posted file is handled, so a multi-file post stores just one file.
        Dim coll As System.Web.HttpFileCollection = Request.Files

        If coll.Count > 0 Then

            Dim fName As String = coll(0).FileName
            Dim fSize As Integer = coll(0).ContentLength
            ' Some browsers send the full client path, so only the part after the last backslash
            ' is kept. For example, "C:\docs\logo.png" has its last backslash at index 7, which
            ' gives "logo.png".
            If fName.IndexOf("\") > -1 Then fName = fName.Substring(fName.LastIndexOf("\") + 1)

            '- check if file exists - 
            If Queries2.Files.FileExists(CStr(Request.QueryString("sid")), fName) Then
                ' An upload with the same name under the same scheme is rejected before the size
                ' check.
                Dim t_info As String = String.Format(_t_fileExists, fName)
                InfoBox.ShowInfobox(t_info, InfoBox.InfoBoxType.error, 0)
                Exit Sub

                '- check file size -
            ElseIf fSize > 5 * 1024 * 1024 Then
                ' The limit is 5 * 1024 * 1024 = 5,242,880 bytes. A file of exactly that size
                ' passes, and one byte more is rejected.
                Dim t_info As String = String.Format(_t_fileTooBig, Common.GetFileSize(5 * 1024 * 1024, True))
                InfoBox.ShowInfobox(t_info, InfoBox.InfoBoxType.error, 0)
                Exit Sub
            End If

            ' An empty file name, for example when no file was picked, skips the save.
            If (fName > "") Then
                '- save file to db -
                Dim fileBytes() As Byte = InOut.StreamToByteArray(coll(0).InputStream, fSize)
                ' The whole upload is read into memory and saved with the scheme id, name and
                ' size.
                Dim i As Boolean = Queries2.Files.SaveFile(CStr(Request.QueryString("sid")), fName, fSize, fileBytes)
                If i Then
                    Dim t_info As String = String.Format(_t_filesUploaded, 1)
                    InfoBox.ShowInfobox(t_info, InfoBox.InfoBoxType.info, 3)
                End If
                ' The grid is rebound even when the save returns False, so the list shows the
                ' current state of the database.
                rGrid.Rebind()
            End If

        End If

    End Sub

    Protected Sub rGrid_Init(ByVal sender As Object, ByVal e As System.EventArgs) Handles rGrid.Init
        ' Needed here because this handler runs before Page_Init, and the column setup below reads
        ' _rightEdit, _t_download, _t_delete and _a_delete.
        InitPage()
        '--- set style ---
        RadGrid.SetGeneralSettings(rGrid, True, "Default", 580, 160)
        Style.RadGrid.SetStyle_Autoprov()
        RadGrid.ImgFolder = URLs.Images.FolderPath
        RadGrid.ImgURLEdit = "ico16_edit.png"
        RadGrid.ImgURLUpdate = "ico16_update.png"
        RadGrid.ImgURLCancel = "ico16_cancel.png"

        ' The GUID column is added hidden; it only carries the key.
        _gridCols.Add(New RadGrid.GridColumn(_i_GUID, False, "", 0, _
                                             System.Web.UI.WebControls.HorizontalAlign.NotSet, System.Web.UI.WebControls.HorizontalAlign.NotSet))

        _gridCols.Add(New RadGrid.GridColumn(_i_FileName, True, "", 0, _
                                            System.Web.UI.WebControls.HorizontalAlign.NotSet, System.Web.UI.WebControls.HorizontalAlign.NotSet))
        _gridCols.Add(New RadGrid.GridColumn(_i_FileSize, True, "", 0, _
                                            System.Web.UI.WebControls.HorizontalAlign.NotSet, System.Web.UI.WebControls.HorizontalAlign.Right))

        ' buttons ...
        _gridCols.Add(New RadGrid.GridColumn(_c_download, True, "", 1, _
                                             Telerik.Web.UI.GridButtonColumnType.ImageButton, _
                                             _t_download, "", "ico16_download.png"))

        ' The delete column is shown only to agents with edit rights. rGrid_ItemCommand checks the
        ' right again, so a delete command without it does nothing.
        _gridCols.Add(New RadGrid.GridColumn(_c_Delete, _rightEdit, "", 1, _
                                             Telerik.Web.UI.GridButtonColumnType.ImageButton, _
                                             _t_delete, _a_delete, "ico16_delete.png"))

        RadGrid.RenderTableView(rGrid.MasterTableView, _gridCols)
        With rGrid.MasterTableView
            ' Registers GUID as the data key so rGrid_ItemCommand can read the clicked row's id
            ' from DataKeyValues.
            .DataKeyNames = New String() {_i_GUID}
            .CommandItemDisplay = Telerik.Web.UI.GridCommandItemDisplay.None
            .ShowHeader = False
        End With
    End Sub

    Protected Sub rGrid_NeedDataSource(ByVal source As Object, _
        ByVal e As Telerik.Web.UI.GridNeedDataSourceEventArgs) Handles rGrid.NeedDataSource
        ' Rebind calls in the upload and delete paths raise this event again and reload the
        ' scheme's files.
        rGrid.DataSource = Queries2.Files.GetFiles(CStr(Request.QueryString("sid")), False)
    End Sub

    Protected Sub rGrid_ColumnCreated(ByVal sender As Object, _
       ByVal e As Telerik.Web.UI.GridColumnCreatedEventArgs) Handles rGrid.ColumnCreated
        RadGrid.RenderColumnCreated(_gridCols, e.OwnerTableView.Columns)
    End Sub

    ''' <summary>
    ''' FileSize arrives as a raw byte count in the cell text; it is parsed as Double and replaced
    ''' with a readable size such as the one used in the too-big message.
    ''' </summary>
    Protected Sub rGrid_ItemDataBound(ByVal sender As Object, _
            ByVal e As Telerik.Web.UI.GridItemEventArgs) Handles rGrid.ItemDataBound
        '---------------------------------
        'show file size as readable text
        '---------------------------------
        If TypeOf e.Item Is Telerik.Web.UI.GridDataItem Then
            Dim item As Telerik.Web.UI.GridDataItem = e.Item
            Dim size As Double = CType(item(_i_FileSize).Text, Double)
            item(_i_FileSize).Text = HelpersBrileVia.Common.GetFileSize(size, True)
        End If
    End Sub

    Protected Sub rGrid_ItemCommand(ByVal source As Object, ByVal e As Telerik.Web.UI.GridCommandEventArgs) Handles rGrid.ItemCommand
        Dim ok As Boolean = False
        Dim PK As String = ""

        ' Items that are not data rows have ItemIndex -1; for them PK stays an empty string.
        If e.Item.ItemIndex > -1 Then
            PK = CStr(e.Item.OwnerTableView.DataKeyValues(e.Item.ItemIndex).Item(_i_GUID))
        End If

        Select Case e.CommandName

            Case _c_Delete
                If _rightEdit Then
                    ' Deletes the row in the files table whose GUID equals PK; ok is True only
                    ' when this call reports success.
                    ok = Queries2.Common.DELETE_FROM_TABLE("page_BrandFiles.rGrid_ItemCommand()", dbTables.ninja_files, PK, _i_GUID)
                End If

            Case _c_download
                ' Loads one file row by GUID. When no row is found, nothing is sent.
                Dim fileRow As DataRow = Queries2.Files.GetFile(PK)
                If Not fileRow Is Nothing Then
                    Dim fName As String = CType(fileRow.Item(_i_FileName), String)
                    Dim fileBytes() As Byte = CType(fileRow.Item("FileBytes"), Byte())
                    ' The stored bytes go back under the stored file name as a download. ok stays
                    ' False on this path, so the grid is not rebound and no message is shown.
                    HTTP.ResponseBYTE(fileBytes, fName, HTTP.ResponseType.download, False)
                End If
        End Select

        ' Only a successful delete sets ok, so the rebind and the deleted message follow deletes
        ' alone.
        If ok Then
            e.Item.OwnerTableView.Rebind()
            InfoBox.ShowInfobox(_t_fileDeleted, InfoBox.InfoBoxType.info, 3)
        End If
    End Sub

End Class
