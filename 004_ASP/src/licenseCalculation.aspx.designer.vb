Partial Public Class editor_licensing_licenseCalculation

    '''<summary>
    '''cmb_customers control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents cmb_customers As Global.Telerik.Web.UI.RadComboBox

    '''<summary>
    '''cmb_schemes control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents cmb_schemes As Global.Telerik.Web.UI.RadComboBox

    '''<summary>
    '''tbox_unitPrice control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents tbox_unitPrice As Global.System.Web.UI.WebControls.TextBox

    '''<summary>
    '''btn_get control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents btn_get As Global.System.Web.UI.WebControls.Button

    '''<summary>
    '''tbl_pdfResults control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents tbl_pdfResults As Global.System.Web.UI.WebControls.Table

    '''<summary>
    '''div_results control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents div_results As Global.System.Web.UI.HtmlControls.HtmlGenericControl

End Class
