<%@ Page Title="" Language="C#" AutoEventWireup="false" MasterPageFile="~/editor/builder/mp_popup.master" Inherits="editor_licensing_licenseKey" %>
<asp:Content ID="Content1" ContentPlaceHolderID="cph_01" runat="server">
    <asp:HiddenField ID="hid_GUID" runat="server" />
    <asp:HiddenField ID="hid_update" runat="server" />
    <table cellpadding="1" cellspacing="0" style="float:left;">
        <tr>
            <td><asp:Label ID="lbl_customerNumber" runat="server" /></td>
            <td><asp:Label ID="val_customerNumber" runat="server" /></td>
            <td></td>
        </tr>
        <tr>
            <td><asp:Label ID="lbl_invoiceNumber" runat="server" /></td>
            <td><asp:Label ID="val_invoiceNumber" runat="server" /></td>
            <td></td>
        </tr>
        <tr>
            <td><asp:Label ID="lbl_licenseKey" runat="server" /></td>
            <td><asp:Label ID="val_licenseKey" runat="server" /></td>
            <td><asp:ImageButton ID="btn_generateCode" runat="server" /></td>
        </tr>
        <tr>
            <td><asp:Label ID="lbl_licenseDate" runat="server" /></td>
            <td><asp:TextBox ID="tbox_licenseDate" runat="server" /></td>
            <td></td>
        </tr> 
        <tr>
            <td><asp:Label ID="lbl_licenseCounter" runat="server" /></td>
            <td><asp:TextBox ID="tbox_licenseCounter" runat="server" /></td>
            <td></td>
        </tr>
        <tr>
            <td></td>
            <td><asp:ImageButton ID="btn_save" runat="server" /></td>
            <td></td>
        </tr>
    </table>
    <div style="float:left; margin-left:32px;">
        <asp:Label ID="lbl_params" runat="server" />
        <br />
        <asp:TextBox ID="tbox_params" runat="server" />
    </div>
</asp:Content>
