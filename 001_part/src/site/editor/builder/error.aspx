<%@ Page Language="C#" AutoEventWireup="false" Inherits="editor_builder_error" %>
<!DOCTYPE html>
<html xmlns="http://www.w3.org/1999/xhtml">
<head><title>Session ended</title></head>
<body>
    <p>Your session has ended.</p>
    <p><a href="login.aspx">Login</a></p>
</body>
</html>
