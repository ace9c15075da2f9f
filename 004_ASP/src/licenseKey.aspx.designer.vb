'------------------------------------------------------------------------------
' The controls licenseKey.aspx declares (designer part of editor_licensing_licenseKey).
'------------------------------------------------------------------------------
Partial Public Class editor_licensing_licenseKey
    Protected WithEvents hid_GUID As Global.System.Web.UI.WebControls.HiddenField
    Protected WithEvents hid_update As Global.System.Web.UI.WebControls.HiddenField
    Protected WithEvents lbl_customerNumber As Global.System.Web.UI.WebControls.Label
    Protected WithEvents val_customerNumber As Global.System.Web.UI.WebControls.Label
    Protected WithEvents lbl_invoiceNumber As Global.System.Web.UI.WebControls.Label
    Protected WithEvents val_invoiceNumber As Global.System.Web.UI.WebControls.Label
    Protected WithEvents lbl_licenseKey As Global.System.Web.UI.WebControls.Label
    Protected WithEvents val_licenseKey As Global.System.Web.UI.WebControls.Label
    Protected WithEvents btn_generateCode As Global.System.Web.UI.WebControls.ImageButton
    Protected WithEvents lbl_licenseDate As Global.System.Web.UI.WebControls.Label
    Protected WithEvents tbox_licenseDate As Global.System.Web.UI.WebControls.TextBox
    Protected WithEvents lbl_licenseCounter As Global.System.Web.UI.WebControls.Label
    Protected WithEvents tbox_licenseCounter As Global.System.Web.UI.WebControls.TextBox
    Protected WithEvents btn_save As Global.System.Web.UI.WebControls.ImageButton
    Protected WithEvents lbl_params As Global.System.Web.UI.WebControls.Label
    Protected WithEvents tbox_params As Global.System.Web.UI.WebControls.TextBox
End Class
