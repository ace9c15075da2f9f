Partial Public Class editor_phone_params_schemes

    '''<summary>
    '''hid_schemeGUID control.
    '''</summary>
    Protected WithEvents hid_schemeGUID As Global.System.Web.UI.WebControls.HiddenField

    '''<summary>
    '''hid_AlphaIndex control.
    '''</summary>
    Protected WithEvents hid_AlphaIndex As Global.System.Web.UI.WebControls.HiddenField

    '''<summary>
    '''hid_AgentGUID control.
    '''</summary>
    Protected WithEvents hid_AgentGUID As Global.System.Web.UI.WebControls.HiddenField

    '''<summary>
    '''hid_ExportSchemeGUID control.
    '''</summary>
    Protected WithEvents hid_ExportSchemeGUID As Global.System.Web.UI.WebControls.HiddenField

    '''<summary>
    '''alphaIndex control.
    '''</summary>
    Protected WithEvents alphaIndex As Global.ASP.editor_builder_alphaindex_ascx

    '''<summary>
    '''btn_Brands control.
    '''</summary>
    Protected WithEvents btn_Brands As Global.System.Web.UI.WebControls.ImageButton

    '''<summary>
    '''td_brands control.
    '''</summary>
    Protected WithEvents td_brands As Global.System.Web.UI.HtmlControls.HtmlTableCell

    '''<summary>
    '''dd_Agents control.
    '''</summary>
    Protected WithEvents dd_Agents As Global.System.Web.UI.WebControls.DropDownList

    '''<summary>
    '''td_agents control.
    '''</summary>
    Protected WithEvents td_agents As Global.System.Web.UI.HtmlControls.HtmlTableCell

    '''<summary>
    '''td_forSuperAdmin control.
    '''</summary>
    Protected WithEvents td_forSuperAdmin As Global.System.Web.UI.HtmlControls.HtmlTableCell

    '''<summary>
    '''rGrid control.
    '''</summary>
    Protected WithEvents rGrid As Global.Telerik.Web.UI.RadGrid

    '''<summary>
    '''td_DuplicateSchemeDesc control.
    '''</summary>
    Protected WithEvents td_DuplicateSchemeDesc As Global.System.Web.UI.HtmlControls.HtmlTableCell

    '''<summary>
    '''rad_DuplicateScheme control.
    '''</summary>
    Protected WithEvents rad_DuplicateScheme As Global.System.Web.UI.WebControls.RadioButtonList

    '''<summary>
    '''btn_DuplicateScheme control.
    '''</summary>
    Protected WithEvents btn_DuplicateScheme As Global.System.Web.UI.WebControls.ImageButton

    '''<summary>
    '''tbl_DuplicateScheme control.
    '''</summary>
    Protected WithEvents tbl_DuplicateScheme As Global.System.Web.UI.HtmlControls.HtmlTable

End Class
