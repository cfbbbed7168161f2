<%@ Page Language="C#" Inherits="SearchAdmin_DomainAdd" %>
<%@ Register TagPrefix="uc" TagName="AdminHead" Src="~/Controls/AdminHead.ascx" %>
<%@ Register TagPrefix="uc" TagName="AdminFoot" Src="~/Controls/AdminFoot.ascx" %>
<!DOCTYPE html>
<html>
<head><title>域名</title></head>
<body>
<form id="Form1" runat="server">
<uc:AdminHead ID="Adminhead1" runat="server" />
<h3><asp:Label ID="lblTitle" runat="server" Text="添加域基本信息" /></h3>
<table>
<tr><td>域名</td><td><asp:TextBox ID="txtDomain" runat="server" />
<asp:RequiredFieldValidator ID="RequiredFieldValidator1" runat="server" ControlToValidate="txtDomain" ErrorMessage="请输入域名" Display="Dynamic" />
<asp:RegularExpressionValidator ID="RegularExpressionValidator1" runat="server" ControlToValidate="txtDomain" ValidationExpression="[\w\-\.]+(:\d+)?" ErrorMessage="域名格式不对" Display="Dynamic" /></td></tr>
<tr><td>名称</td><td><asp:TextBox ID="txtName" runat="server" />
<asp:RequiredFieldValidator ID="RequiredFieldValidator2" runat="server" ControlToValidate="txtName" ErrorMessage="请输入名称" /></td></tr>
<tr><td>上级域名</td><td><asp:TextBox ID="txtParentDomain" runat="server" />
<asp:RequiredFieldValidator ID="RequiredFieldValidator3" runat="server" ControlToValidate="txtParentDomain" ErrorMessage="请输入上级域名" /></td></tr>
<tr><td>状态</td><td><asp:DropDownList ID="ddlStatus" runat="server">
<asp:ListItem Value="0" Text="正常" />
<asp:ListItem Value="1" Text="正在下载" />
<asp:ListItem Value="2" Text="停止" />
<asp:ListItem Value="4" Text="下载错误" />
</asp:DropDownList></td></tr>
<tr><td>标记</td><td><asp:TextBox ID="txtTagName" runat="server" MaxLength="10" /></td></tr>
<tr><td>周期（天）</td><td><asp:TextBox ID="txtPeriods" runat="server" Text="1" /></td></tr>
<tr><td>填充单元格</td><td><asp:DropDownList ID="ddlIsFill" runat="server">
<asp:ListItem Value="0" Text="否" />
<asp:ListItem Value="1" Text="是" />
</asp:DropDownList></td></tr>
<tr><td>PR</td><td><asp:TextBox ID="txtPR" runat="server" Text="0" /></td></tr>
<tr><td>地址分析</td><td><asp:CheckBoxList ID="cblUrlParsing" runat="server" RepeatDirection="Horizontal" /></td></tr>
<tr><td>过滤</td><td><asp:DropDownList ID="ddlIsFilter" runat="server">
<asp:ListItem Value="0" Text="否" />
<asp:ListItem Value="1" Text="是" />
</asp:DropDownList></td></tr>
<tr><td>过滤域名（每行一个）</td><td><asp:TextBox ID="txtDomainFilters" runat="server" TextMode="MultiLine" Rows="4" /></td></tr>
<tr><td>登录设置</td><td><asp:LinkButton ID="cmbShow" runat="server" CausesValidation="false">显示</asp:LinkButton></td></tr>
<tr id="tr1" runat="server"><td>登录地址</td><td><asp:TextBox ID="txtLoginUrl" runat="server" /></td></tr>
<tr id="tr2" runat="server"><td>登录用户名</td><td><asp:TextBox ID="txtLoginUserID" runat="server" /></td></tr>
<tr id="tr3" runat="server"><td>登录密码</td><td><asp:TextBox ID="txtLoginPassword" runat="server" /></td></tr>
<tr id="tr4" runat="server"><td>登录参数</td><td><asp:TextBox ID="txtParame" runat="server" /></td></tr>
<tr><td></td><td><asp:Button ID="cmdAdd" runat="server" Text="添加" /></td></tr>
</table>
<uc:AdminFoot ID="Adminfoot1" runat="server" />
</form>
</body>
</html>
