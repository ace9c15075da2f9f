<%@ Page Language="C#" AutoEventWireup="false" Inherits="editor_builder_login" %>
<!DOCTYPE html>
<html xmlns="http://www.w3.org/1999/xhtml">
<head runat="server">
    <title></title>
    <link href="../../css/common.css" rel="stylesheet" type="text/css" />
</head>
<body>
    <form id="form1" runat="server">
        <table class="login" cellpadding="5" cellspacing="0" style="margin:80px auto;">
            <tr><td>Login name</td><td><asp:TextBox ID="tBox_LoginName" runat="server" /></td></tr>
            <tr><td>Password</td><td><asp:TextBox ID="tBox_LoginPsw" runat="server" TextMode="Password" /></td></tr>
            <tr id="tr_Captcha" runat="server"><td><img src="captcha.aspx" alt="code" /></td><td><asp:TextBox ID="tBox_Captcha" runat="server" /></td></tr>
            <tr><td></td><td><asp:Button ID="btn_Login" runat="server" Text="Login" /></td></tr>
            <tr><td colspan="2"><asp:Label ID="lbl_Error" runat="server" CssClass="lbl_alert" EnableViewState="false" /></td></tr>
        </table>
    </form>
</body>
</html>
