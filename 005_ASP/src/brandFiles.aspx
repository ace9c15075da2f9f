<%@ Page Language="C#" AutoEventWireup="false" MasterPageFile="~/editor/builder/mp_popup.master" Inherits="editor_phone_params_brandFiles" %>
<%@ MasterType VirtualPath="~/editor/builder/mp_popup.master" %>
<asp:content id="Content1" contentplaceholderid="cph_01" runat="server">

<asp:HiddenField ID="hid_SchemeGUID" runat="server" />

<table cellspacing="0" cellpadding="0" class="holderContent">
	<tr runat="server" id="tr_upload">
		<td>
	        <table cellpadding="3" cellspacing="0">
	            <tr>
                    <td><input id="upl_file" type="file" size="40" class="tBox" runat="server" /></td>
                    <td style="padding-left:20px;"><asp:ImageButton ID="btn_Upload" runat="server" /></td>
                </tr>
	        </table>
	    </td>
	</tr>
	<tr>
		<td class="gridHolder"><telerik:RadGrid ID="rGrid" runat="server" /></td>
	</tr>
</table>

</asp:content>
