<%@ Page Language="C#" AutoEventWireup="false" Inherits="temp_dev_calculation" %>

<%@ Register assembly="Telerik.Web.UI" namespace="Telerik.Web.UI" tagprefix="telerik" %>

<!DOCTYPE html>

<html xmlns="http://www.w3.org/1999/xhtml">
<head runat="server">
    <meta http-equiv="Content-Type" content="text/html; charset=utf-8" />
    <title></title>
</head>
<body>
    <form id="form1" runat="server">
        <asp:ScriptManager ID="sm" runat="server"></asp:ScriptManager>
        <table>
            <tr>
                <td>Profil:</td>
                <td>Artikel:</td>
                <td>&nbsp;</td>
            </tr>
            <tr>
                <td><telerik:RadComboBox ID="cmb_customers" runat="server"></telerik:RadComboBox></td>
                <td><telerik:RadComboBox ID="cmb_schemes" runat="server"></telerik:RadComboBox></td>
                <td><asp:Button ID="btn_get" runat="server" Text="Abrechnung" OnClientClick="return checkInputs();" /></td>
            </tr>
        </table>

        <asp:Table ID="tbl_pdfResults" runat="server" EnableViewState="true"></asp:Table>
    </form>
</body>
</html>
