<%@ Page MasterPageFile="~/editor/builder/mp_editor.master" Language="vb" AutoEventWireup="false" CodeFile="license.aspx.vb" Inherits="editor_system_license" ValidateRequest="false" %>

<asp:Content ID="Content1" ContentPlaceHolderID="cph_01" runat="server" ClientIDMode="Static">

<div class="div_holder">
    <asp:Label ID="lbl_licenseInfo" runat="server"></asp:Label>
</div>

<div class="div_holder">
    <table id="tbl_upload" runat="server" cellpadding="3" cellspacing="0" style="margin:10px;">
        <tr>
            <td>
                <asp:Label ID="lbl_Upload" runat="server"></asp:Label>
            </td>
        </tr>
        <tr>
            <td>
                <asp:FileUpload ID="upl_Upload" runat="server" />
            </td>
        </tr>
        <tr>
            <td>
                <asp:Button ID="btn_Load" runat="server" />
            </td>
        </tr>
    </table>
</div>

</asp:Content>
