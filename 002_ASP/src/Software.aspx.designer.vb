Option Strict On
Option Explicit On


Partial Public Class editor_system_software

    '''<summary>
    '''hid_brand0_SoftwareTemplatePath control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents hid_brand0_SoftwareTemplatePath As Global.System.Web.UI.WebControls.HiddenField

    '''<summary>
    '''hid_brand1_SoftwareTemplatePath control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents hid_brand1_SoftwareTemplatePath As Global.System.Web.UI.WebControls.HiddenField

    '''<summary>
    '''rGrid_brand0 control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents rGrid_brand0 As Global.Telerik.Web.UI.RadGrid

    '''<summary>
    '''lbl_brand0_info control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents lbl_brand0_info As Global.System.Web.UI.WebControls.Label

    '''<summary>
    '''lbl_brand0_scheme control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents lbl_brand0_scheme As Global.System.Web.UI.WebControls.Label

    '''<summary>
    '''dd_brand0_scheme control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents dd_brand0_scheme As Global.System.Web.UI.WebControls.DropDownList

    '''<summary>
    '''rGrid_brand1 control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents rGrid_brand1 As Global.Telerik.Web.UI.RadGrid

    '''<summary>
    '''lbl_brand1_info control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents lbl_brand1_info As Global.System.Web.UI.WebControls.Label

    '''<summary>
    '''lbl_brand1_scheme control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents lbl_brand1_scheme As Global.System.Web.UI.WebControls.Label

    '''<summary>
    '''dd_brand1_scheme control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents dd_brand1_scheme As Global.System.Web.UI.WebControls.DropDownList

    '''<summary>
    '''td_01_brand1 control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents td_01_brand1 As Global.System.Web.UI.HtmlControls.HtmlTableCell

    '''<summary>
    '''lbl_brand0_DownloadInfo control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents lbl_brand0_DownloadInfo As Global.System.Web.UI.WebControls.Label

    '''<summary>
    '''btn_brand0_UpdateSoftware control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents btn_brand0_UpdateSoftware As Global.System.Web.UI.WebControls.ImageButton

    '''<summary>
    '''lbl_brand0_alertUpdate control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents lbl_brand0_alertUpdate As Global.System.Web.UI.WebControls.Label

    '''<summary>
    '''div_updateSoftware control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents div_updateSoftware As Global.System.Web.UI.HtmlControls.HtmlGenericControl

    '''<summary>
    '''lbl_brand1_DownloadInfo control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents lbl_brand1_DownloadInfo As Global.System.Web.UI.WebControls.Label

    '''<summary>
    '''btn_brand1_UpdateSoftware control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents btn_brand1_UpdateSoftware As Global.System.Web.UI.WebControls.ImageButton

    '''<summary>
    '''lbl_brand1_alertUpdate control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents lbl_brand1_alertUpdate As Global.System.Web.UI.WebControls.Label

    '''<summary>
    '''div1 control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents div1 As Global.System.Web.UI.HtmlControls.HtmlGenericControl

    '''<summary>
    '''td_02_brand1 control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents td_02_brand1 As Global.System.Web.UI.HtmlControls.HtmlTableCell

    '''<summary>
    '''Profile property.
    '''</summary>
    '''<remarks>
    '''Auto-generated property.
    '''</remarks>
    Protected Shadows ReadOnly Property Profile() As Global.System.Web.Profile.DefaultProfile
        Get
            Return CType(Context.Profile, Global.System.Web.Profile.DefaultProfile)
        End Get
    End Property

    '''<summary>
    '''ApplicationInstance property.
    '''</summary>
    '''<remarks>
    '''Auto-generated property.
    '''</remarks>
    Protected Shadows ReadOnly Property ApplicationInstance() As Global.ASP.global_asax
        Get
            Return CType(Context.ApplicationInstance, Global.ASP.global_asax)
        End Get
    End Property
End Class
