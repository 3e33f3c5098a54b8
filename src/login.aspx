<%@ Page Language="VB" CodeBehind="login.aspx.vb" Inherits="login" %>
<%@ Register Src="header_html.ascx" TagName="header_html" TagPrefix="uc1" %>
<html>
<head id="Head1" runat="server"><title>Login</title></head>
<body>
<uc1:header_html ID="Header_html1" runat="server" />
<form method="post" action="login.aspx">
<input type="hidden" name="action" value="login" />
User name <input type="text" name="puser" />
Password <input type="password" name="ppass" />
<select name="admin_type"><option value="1">Admin</option><option value="2">Voter</option></select>
<input type="submit" value="Login" />
</form>
<p><%= mesg_out %></p>
</body>
</html>
