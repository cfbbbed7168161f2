<%@ Page Language="C#" Inherits="SearchEngineAdmin_ParsingType" %>
<%@ Register TagPrefix="uc" TagName="AdminHead" Src="~/Controls/AdminHead.ascx" %>
<%@ Register TagPrefix="uc" TagName="AdminFoot" Src="~/Controls/AdminFoot.ascx" %>
<!DOCTYPE html>
<html>
<head><title>解析类型</title></head>
<body>
<form id="Form1" runat="server">
<uc:AdminHead ID="Adminhead1" runat="server" />
<asp:GridView ID="GridView1" runat="server" AutoGenerateColumns="false">
<Columns>
<asp:BoundField DataField="Name" HeaderText="名称" />
<asp:BoundField DataField="ChineseName" HeaderText="中文名" />
<asp:BoundField DataField="AssemblyName" HeaderText="程序集" />
<asp:BoundField DataField="ClassName" HeaderText="类名" />
<asp:HyperLinkField DataNavigateUrlFields="Name" DataNavigateUrlFormatString="CreateParsing.aspx?ParsingName={0}" Text="字段" />
<asp:CommandField ShowDeleteButton="true" DeleteText="删除" />
</Columns>
</asp:GridView>
<table>
<tr><td>名称</td><td><asp:TextBox ID="txtName" runat="server" /></td></tr>
<tr><td>中文名</td><td><asp:TextBox ID="txtChineseName" runat="server" /></td></tr>
<tr><td>程序集</td><td><asp:TextBox ID="txtAssemblyName" runat="server" /></td></tr>
<tr><td>类名</td><td><asp:TextBox ID="txtClassName" runat="server" /></td></tr>
<tr><td></td><td><asp:Button ID="cmdAdd" runat="server" Text="添加" /></td></tr>
</table>
<uc:AdminFoot ID="Adminfoot1" runat="server" />
</form>
</body>
</html>
