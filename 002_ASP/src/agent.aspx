<%@ Page Language="C#" MasterPageFile="~/editor/builder/mp_popup.master" AutoEventWireup="false" Inherits="editor_system_agent" %>
<%@ MasterType VirtualPath="~/editor/builder/mp_popup.master" %>
<asp:Content ID="Content1" ContentPlaceHolderID="cph_01" runat="server">
<script type="text/javascript" src="../../js/ObnorelPhone.js"></script>

<asp:HiddenField ID="hid_GUID" runat="server" />
<asp:HiddenField ID="hid_showPasswords" runat="server" />
<asp:HiddenField ID="hid_Schemes" runat="server" />

<table class="standardTable">
    <tr>
        <td>
            <table class="standardTable">
                <tr>
                    <td id="overviewPanels">
                        <table class="standardTable">
                            <tr>
                                <td class="widthStandardLabel"><asp:Label ID="lbl_Active" runat="server"></asp:Label></td>
                                <td><asp:CheckBox ID="cBox_Active" runat="server" /></td>
                            </tr>
                            <tr>
                                <td><asp:Label ID="lbl_agentType" runat="server"></asp:Label></td>
                                <td><telerik:RadComboBox ID="cmb_agentType" runat="server" /></td>
                            </tr>
                            <tr>
                                <td><asp:Label ID="lbl_LoginName" runat="server"></asp:Label></td>
                                <td><asp:TextBox ID="tBox_LoginName" runat="server"></asp:TextBox></td>
                            </tr>
                            <tr>
                                <td><asp:Label ID="lbl_loginPsw" runat="server"></asp:Label></td>
                                <td>
                                    <table cellpadding="0" cellspacing="0">
                                        <tr>
                                            <td><asp:TextBox ID="tBox_LoginPsw" runat="server"></asp:TextBox></td>
                                            <td><asp:ImageButton ID="btn_showPasswords" runat="server" /></td>
                                        </tr>
                                    </table>
                                </td>
                            </tr>
                            <tr>
                                <td><asp:Label ID="lbl_Firstname" runat="server"></asp:Label></td>
                                <td><asp:TextBox ID="tBox_Firstname" runat="server"></asp:TextBox></td>
                            </tr>
                            <tr>
                                <td><asp:Label ID="lbl_Lastname" runat="server"></asp:Label></td>
                                <td><asp:TextBox ID="tBox_Lastname" runat="server"></asp:TextBox></td>
                            </tr>
                            <tr>
                                <td><asp:Label ID="lbl_Email" runat="server"></asp:Label></td>
                                <td><asp:TextBox ID="tBox_Email" runat="server"></asp:TextBox></td>
                            </tr>
                        </table>
                    </td>
                    <td style="padding-left:20px; vertical-align:top">
	                    <asp:Table ID="tbl_Rights" runat="server" EnableViewState="false"></asp:Table>
                    </td>
                    <td style="padding-left:20px; vertical-align:top">
                        <table id="tbl_Schemes" runat="server" cellpadding="0" cellspacing="0">
                            <tr>
                                <td><asp:Label ID="lbl_availableSchemes" runat="server"></asp:Label></td>
                            </tr>
                            <tr>
                                <td><asp:ListBox ID="list_availableSchemes" runat="server" SelectionMode="Multiple"></asp:ListBox></td>
                            </tr>
                            <tr>
                                <td style="padding-top:16px;"><asp:Label ID="lbl_assignedSchemes" runat="server"></asp:Label></td>
                            </tr>
                            <tr>
                                <td><asp:ListBox ID="list_assignedSchemes" runat="server" SelectionMode="Multiple"></asp:ListBox></td>
                            </tr>
                        </table>
                    </td>
                </tr>
                <tr>
                    <td colspan="3" style="padding-top:12px; padding-left: 6px;"><asp:ImageButton ID="btn_Save" runat="server" /></td>
                    <td><asp:ImageButton ID="btn_SaveAndClose" runat="server" /></td>
                </tr>
            </table>
        </td>
    </tr>
</table>

<div id="div_overlayRights" runat="server"></div>
<div id="div_overlaySchemes" runat="server"></div>

</asp:Content>
