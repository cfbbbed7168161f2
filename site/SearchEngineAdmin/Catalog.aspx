<%@ Page Language="C#" Inherits="SearchEngineAdmin_Catalog" %>
<%@ Register TagPrefix="uc" TagName="AdminHead" Src="~/Controls/AdminHead.ascx" %>
<%@ Register TagPrefix="uc" TagName="AdminFoot" Src="~/Controls/AdminFoot.ascx" %>
<!DOCTYPE html>
<html>
<head><title>匹配分类</title></head>
<body>
<form id="Form1" runat="server">
<uc:AdminHead ID="Adminhead1" runat="server" />
<asp:GridView ID="GridView1" runat="server" AutoGenerateColumns="false">
<Columns>
<asp:BoundField DataField="Name" HeaderText="名称" />
<asp:BoundField DataField="ChineseName" HeaderText="中文名" />
<asp:CommandField ShowEditButton="true" EditText="修改" ShowDeleteButton="true" DeleteText="删除" CausesValidation="false" />
</Columns>
</asp:GridView>
<table>
<tr><td>名称</td><td><asp:TextBox ID="txtName" runat="server" />
<asp:RequiredFieldValidator ID="RequiredFieldValidator1" runat="server" ControlToValidate="txtName" ErrorMessage="请输入名称" /></td></tr>
<tr><td>中文名</td><td><asp:TextBox ID="txtChineseName" runat="server" />
<asp:RequiredFieldValidator ID="RequiredFieldValidator2" runat="server" ControlToValidate="txtChineseName" ErrorMessage="请输入中文名" /></td></tr>
<tr><td>分类值（每行一个）</td><td><asp:TextBox ID="txtValue" runat="server" TextMode="MultiLine" Rows="8" /></td></tr>
<tr><td></td><td><asp:Button ID="cmdAdd" runat="server" Text="添加" /></td></tr>
</table>
<uc:AdminFoot ID="Adminfoot1" runat="server" />
</form>
</body>
</html>
