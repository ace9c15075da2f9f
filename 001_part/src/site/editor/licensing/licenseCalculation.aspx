<%@ Page MasterPageFile="~/editor/builder/mp_editor.master" Language="C#" AutoEventWireup="false" Inherits="editor_licensing_licenseCalculation" %>

<asp:Content ID="Content1" ContentPlaceHolderID="cph_01" runat="server">

<div class="div_holder">
    <table class="tbl_header">
        <tr>
            <td>Partner:</td>
            <td>Profile:</td>
            <td>Unit price:</td>
            <td>&nbsp;</td>
        </tr>
        <tr>
            <td><telerik:RadComboBox ID="cmb_customers" runat="server"></telerik:RadComboBox></td>
            <td><telerik:RadComboBox ID="cmb_schemes" runat="server"></telerik:RadComboBox></td>
            <td><asp:TextBox ID="tbox_unitPrice" runat="server"></asp:TextBox></td>
            <td><asp:Button ID="btn_get" runat="server" Text="Calculate" OnClientClick="return checkInputs();" /></td>
        </tr>
    </table>

    <div id="div_results" runat="server">
        <asp:Table ID="tbl_pdfResults" runat="server" EnableViewState="true"></asp:Table>
    </div>
</div>

</asp:Content>
