Partial Public Class editor_system_license

    '''<summary>
    '''lbl_licenseInfo control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents lbl_licenseInfo As Global.System.Web.UI.WebControls.Label

    '''<summary>
    '''lbl_Upload control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents lbl_Upload As Global.System.Web.UI.WebControls.Label

    '''<summary>
    '''upl_Upload control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents upl_Upload As Global.System.Web.UI.WebControls.FileUpload

    '''<summary>
    '''btn_Load control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents btn_Load As Global.System.Web.UI.WebControls.Button

    '''<summary>
    '''tbl_upload control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents tbl_upload As Global.System.Web.UI.HtmlControls.HtmlTable
End Class
