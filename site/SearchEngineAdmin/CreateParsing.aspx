<%@ Page Language="C#" Inherits="SearchEngineAdmin_CreateParsing" %>
<%@ Register TagPrefix="uc" TagName="AdminHead" Src="~/Controls/AdminHead.ascx" %>
<%@ Register TagPrefix="uc" TagName="AdminFoot" Src="~/Controls/AdminFoot.ascx" %>
<!DOCTYPE html>
<html>
<head><title>解析类型字段</title></head>
<body>
<form id="Form1" runat="server">
<uc:AdminHead ID="Adminhead1" runat="server" />
<div><asp:Button ID="Button1" runat="server" Text="创建或更新结果表" CausesValidation="false" /></div>
<asp:GridView ID="GridView1" runat="server" AutoGenerateColumns="false">
<Columns>
<asp:BoundField DataField="Name" HeaderText="字段名" />
<asp:BoundField DataField="Description" HeaderText="说明" />
<asp:BoundField DataField="SqlType" HeaderText="数据库类型" />
<asp:BoundField DataField="CSType" HeaderText="程序类型" />
<asp:BoundField DataField="LuceneType" HeaderText="索引类型" />
<asp:BoundField DataField="IsNull" HeaderText="可否为空" />
<asp:BoundField DataField="IsFilePath" HeaderText="文件路径" />
<asp:BoundField DataField="MatchCatalog" HeaderText="匹配分类" />
<asp:CommandField ShowEditButton="true" EditText="修改" ShowDeleteButton="true" DeleteText="删除" CausesValidation="false" />
</Columns>
</asp:GridView>
<table>
<tr><td>类型名</td><td><asp:TextBox ID="txtParsingName" runat="server" /></td></tr>
<tr><td>字段名</td><td><asp:TextBox ID="txtName" runat="server" />
<asp:RequiredFieldValidator ID="RequiredFieldValidator2" runat="server" ControlToValidate="txtName" ErrorMessage="请输入字段名" /></td></tr>
<tr><td>说明</td><td><asp:TextBox ID="txtDescription" runat="server" />
<asp:RequiredFieldValidator ID="RequiredFieldValidator1" runat="server" ControlToValidate="txtDescription" ErrorMessage="请输入说明" /></td></tr>
<tr><td>数据库类型</td><td><asp:DropDownList ID="ddlDatabaseType" runat="server">
<asp:ListItem Value="varchar(400)" Text="varchar(400)" />
<asp:ListItem Value="text" Text="text" />
<asp:ListItem Value="int" Text="int" />
<asp:ListItem Value="float" Text="float" />
<asp:ListItem Value="money" Text="money" />
<asp:ListItem Value="不设定" Text="不设定" />
</asp:DropDownList></td></tr>
<tr><td>索引类型</td><td><asp:DropDownList ID="ddlIndexType" runat="server">
<asp:ListItem Value="keyword" Text="索引并保存" />
<asp:ListItem Value="index" Text="只索引" />
<asp:ListItem Value="storage" Text="只保存" />
</asp:DropDownList></td></tr>
<tr><td>文件路径</td><td><asp:CheckBox ID="cbIsFilePath" runat="server" AutoPostBack="true" />
<asp:DropDownList ID="ddlUrlParsing" runat="server" /></td></tr>
<tr><td>可否为空</td><td><asp:DropDownList ID="ddlNull" runat="server">
<asp:ListItem Value="true" Text="可为空" />
<asp:ListItem Value="false" Text="不能为空" />
</asp:DropDownList></td></tr>
<tr><td>匹配分类</td><td><asp:DropDownList ID="ddlCatalogs" runat="server" /></td></tr>
<tr><td></td><td><asp:Button ID="cmdAdd" runat="server" Text="添加" /></td></tr>
</table>
<uc:AdminFoot ID="Adminfoot1" runat="server" />
</form>
</body>
</html>
