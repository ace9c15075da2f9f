Partial Public Class editor_system_configuration

    '''<summary>
    '''Control hid_configGUID.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents hid_configGUID As Global.System.Web.UI.WebControls.HiddenField

    '''<summary>
    '''Control lbl_AprTemplatePath.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents lbl_AprTemplatePath As Global.System.Web.UI.WebControls.Label

    '''<summary>
    '''Control tBox_AprTemplatePath.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents tBox_AprTemplatePath As Global.System.Web.UI.WebControls.TextBox

    '''<summary>
    '''Control lbl_DownloadContentType.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents lbl_DownloadContentType As Global.System.Web.UI.WebControls.Label

    '''<summary>
    '''Control tBox_DownloadContentType.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents tBox_DownloadContentType As Global.System.Web.UI.WebControls.TextBox

    '''<summary>
    '''Control lbl_DownloadFileName.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents lbl_DownloadFileName As Global.System.Web.UI.WebControls.Label

    '''<summary>
    '''Control tBox_DownloadFileName.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents tBox_DownloadFileName As Global.System.Web.UI.WebControls.TextBox

    '''<summary>
    '''Control lbl_UseCryptedParams.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents lbl_UseCryptedParams As Global.System.Web.UI.WebControls.Label

    '''<summary>
    '''Control cBox_UseCryptedParams.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents cBox_UseCryptedParams As Global.System.Web.UI.WebControls.CheckBox

    '''<summary>
    '''Control lbl_autobackup.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents lbl_autobackup As Global.System.Web.UI.WebControls.Label

    '''<summary>
    '''Control cBox_autobackup.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents cBox_autobackup As Global.System.Web.UI.WebControls.CheckBox

    '''<summary>
    '''Control tBox_autobackup.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents tBox_autobackup As Global.System.Web.UI.WebControls.TextBox

    '''<summary>
    '''Control tr_autobackup.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents tr_autobackup As Global.System.Web.UI.HtmlControls.HtmlTableRow

    '''<summary>
    '''Control lbl_LogoBig.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents lbl_LogoBig As Global.System.Web.UI.WebControls.Label

    '''<summary>
    '''Control img_RemoveLogoBig.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents img_RemoveLogoBig As Global.System.Web.UI.WebControls.ImageButton

    '''<summary>
    '''Control upl_LogoBig.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents upl_LogoBig As Global.System.Web.UI.WebControls.FileUpload

    '''<summary>
    '''Control btn_save.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents btn_save As Global.System.Web.UI.WebControls.ImageButton

    '''<summary>
    '''Control tbl_config.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents tbl_config As Global.System.Web.UI.HtmlControls.HtmlTable
End Class
