<%@ Page Language="C#" Inherits="AdAdmin_AdminLog" %>
<!DOCTYPE html>
<html>
<head><title>管理员登录</title></head>
<body>
<form id="form1" runat="server">
<table>
<tr><td>用户名</td><td><asp:TextBox ID="txtUserID" runat="server" /></td></tr>
<tr><td>密码</td><td><asp:TextBox ID="txtPassword" runat="server" TextMode="Password" /></td></tr>
<tr><td></td><td><asp:Button ID="Button1" runat="server" Text="登录" /></td></tr>
</table>
</form>
</body>
</html>
