'------------------------------------------------------------------------------
' The controls agent.aspx declares (designer part of editor_system_agent).
'------------------------------------------------------------------------------
Partial Public Class editor_system_agent
    Protected WithEvents hid_GUID As Global.System.Web.UI.WebControls.HiddenField
    Protected WithEvents hid_showPasswords As Global.System.Web.UI.WebControls.HiddenField
    Protected WithEvents hid_Schemes As Global.System.Web.UI.WebControls.HiddenField
    Protected WithEvents lbl_Active As Global.System.Web.UI.WebControls.Label
    Protected WithEvents cBox_Active As Global.System.Web.UI.WebControls.CheckBox
    Protected WithEvents lbl_agentType As Global.System.Web.UI.WebControls.Label
    Protected WithEvents cmb_agentType As Global.Telerik.Web.UI.RadComboBox
    Protected WithEvents lbl_LoginName As Global.System.Web.UI.WebControls.Label
    Protected WithEvents tBox_LoginName As Global.System.Web.UI.WebControls.TextBox
    Protected WithEvents lbl_loginPsw As Global.System.Web.UI.WebControls.Label
    Protected WithEvents tBox_LoginPsw As Global.System.Web.UI.WebControls.TextBox
    Protected WithEvents btn_showPasswords As Global.System.Web.UI.WebControls.ImageButton
    Protected WithEvents lbl_Firstname As Global.System.Web.UI.WebControls.Label
    Protected WithEvents tBox_Firstname As Global.System.Web.UI.WebControls.TextBox
    Protected WithEvents lbl_Lastname As Global.System.Web.UI.WebControls.Label
    Protected WithEvents tBox_Lastname As Global.System.Web.UI.WebControls.TextBox
    Protected WithEvents lbl_Email As Global.System.Web.UI.WebControls.Label
    Protected WithEvents tBox_Email As Global.System.Web.UI.WebControls.TextBox
    Protected WithEvents tbl_Rights As Global.System.Web.UI.WebControls.Table
    Protected WithEvents tbl_Schemes As Global.System.Web.UI.HtmlControls.HtmlTable
    Protected WithEvents lbl_availableSchemes As Global.System.Web.UI.WebControls.Label
    Protected WithEvents list_availableSchemes As Global.System.Web.UI.WebControls.ListBox
    Protected WithEvents lbl_assignedSchemes As Global.System.Web.UI.WebControls.Label
    Protected WithEvents list_assignedSchemes As Global.System.Web.UI.WebControls.ListBox
    Protected WithEvents btn_Save As Global.System.Web.UI.WebControls.ImageButton
    Protected WithEvents btn_SaveAndClose As Global.System.Web.UI.WebControls.ImageButton
    Protected WithEvents div_overlayRights As Global.System.Web.UI.HtmlControls.HtmlGenericControl
    Protected WithEvents div_overlaySchemes As Global.System.Web.UI.HtmlControls.HtmlGenericControl

    Public Shadows ReadOnly Property Master() As editor_builder_mp_popup
        Get
            Return CType(MyBase.Master, editor_builder_mp_popup)
        End Get
    End Property
End Class
