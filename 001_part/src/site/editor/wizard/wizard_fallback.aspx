<%@ Page Language="C#" AutoEventWireup="false" MasterPageFile="~/editor/builder/mp_wizard.master" Inherits="editor_wizard_wizard_fallback" %>
<asp:Content ID="Content1" ContentPlaceHolderID="cph_01" runat="server">
    <table id="tbl_holder" runat="server" cellpadding="5" cellspacing="0" style="width:100%; margin-top:120px;">
        <tr>
            <td><div id="div_wizardHolder" runat="server" class="wizardBox"></div></td>
        </tr>
    </table>
    <asp:Button ID="btn_save" runat="server" />
</asp:Content>
