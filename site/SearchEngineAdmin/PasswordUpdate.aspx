<%@ Page Language="C#" Inherits="AdAdmin_PasswordUpdate" %>
<%@ Register TagPrefix="uc" TagName="AdminHead" Src="~/Controls/AdminHead.ascx" %>
<%@ Register TagPrefix="uc" TagName="AdminFoot" Src="~/Controls/AdminFoot.ascx" %>
<!DOCTYPE html>
<html>
<head><title>修改密码</title></head>
<body>
<form id="Form1" runat="server">
<uc:AdminHead ID="Adminhead1" runat="server" />
<table>
<tr><td>新密码</td><td><asp:TextBox ID="txtPassword" runat="server" TextMode="Password" />
<asp:RequiredFieldValidator ID="RequiredFieldValidator1" runat="server" ControlToValidate="txtPassword" ErrorMessage="请输入新密码" Text="*" /></td></tr>
<tr><td>确认密码</td><td><asp:TextBox ID="txtRePassword" runat="server" TextMode="Password" />
<asp:RequiredFieldValidator ID="RequiredFieldValidator2" runat="server" ControlToValidate="txtRePassword" ErrorMessage="请再输入一次新密码" Text="*" />
<asp:CompareValidator ID="CompareValidator1" runat="server" ControlToValidate="txtRePassword" ControlToCompare="txtPassword" ErrorMessage="两次输入的密码不同" Text="*" /></td></tr>
<tr><td></td><td><asp:Button ID="cmdAdd" runat="server" Text="修改" /></td></tr>
</table>
<asp:ValidationSummary ID="ValidationSummary1" runat="server" />
<asp:Label ID="lblMessage" runat="server" />
<uc:AdminFoot ID="Adminfoot1" runat="server" />
</form>
</body>
</html>
