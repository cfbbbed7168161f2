<%@ Page Language="C#" Inherits="SearchAdmin_UrlAdmin" %>
<%@ Register TagPrefix="uc" TagName="AdminHead" Src="~/Controls/AdminHead.ascx" %>
<%@ Register TagPrefix="uc" TagName="AdminLeft" Src="~/Controls/AdminLeft.ascx" %>
<%@ Register TagPrefix="uc" TagName="AdminFoot" Src="~/Controls/AdminFoot.ascx" %>
<!DOCTYPE html>
<html>
<head><title>域名管理</title></head>
<body>
<form id="Form1" runat="server">
<uc:AdminHead ID="Adminhead1" runat="server" />
<table><tr><td valign="top">
<uc:AdminLeft ID="Adminleft1" runat="server" />
</td><td valign="top">
<div>状态：<asp:DropDownList ID="ddlStatus" runat="server">
<asp:ListItem Value="10" Text="全部" />
<asp:ListItem Value="0" Text="正常" />
<asp:ListItem Value="1" Text="正在下载" />
<asp:ListItem Value="2" Text="停止" />
<asp:ListItem Value="4" Text="下载错误" />
</asp:DropDownList>
关键字：<asp:TextBox ID="txtKeyword" runat="server" />
<asp:Button ID="Button2" runat="server" Text="搜索" /></div>
<asp:GridView ID="grdList" runat="server" DataKeyNames="Domain" AutoGenerateColumns="false" AllowPaging="true" PageSize="10">
<Columns>
<asp:BoundField DataField="Domain" HeaderText="域名" />
<asp:BoundField DataField="Name" HeaderText="名称" />
<asp:BoundField DataField="Status" HeaderText="状态" />
<asp:ButtonField CommandName="Edit" Text="修改" />
<asp:HyperLinkField DataNavigateUrlFields="Domain" DataNavigateUrlFormatString="DomainUrl.aspx?Domain={0}" Text="网址" />
<asp:ButtonField CommandName="Delete" Text="删除" />
</Columns>
</asp:GridView>
<asp:Button ID="Button1" runat="server" Text="删除" />
</td></tr></table>
<uc:AdminFoot ID="Adminfoot1" runat="server" />
</form>
</body>
</html>
