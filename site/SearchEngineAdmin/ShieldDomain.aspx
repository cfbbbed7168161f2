<%@ Page Language="C#" Inherits="SearchEngineAdmin_ShieldDomain" %>
<%@ Register TagPrefix="uc" TagName="AdminHead" Src="~/Controls/AdminHead.ascx" %>
<%@ Register TagPrefix="uc" TagName="AdminLeft" Src="~/Controls/AdminLeft.ascx" %>
<%@ Register TagPrefix="uc" TagName="AdminFoot" Src="~/Controls/AdminFoot.ascx" %>
<!DOCTYPE html>
<html>
<head><title>屏蔽域名</title></head>
<body>
<form id="Form1" runat="server">
<uc:AdminHead ID="Adminhead1" runat="server" />
<table><tr><td valign="top">
<uc:AdminLeft ID="Adminleft1" runat="server" />
</td><td valign="top">
<div>域名：<asp:TextBox ID="txtKeyword" runat="server" />
<asp:Button ID="Button2" runat="server" Text="搜索" /></div>
<asp:GridView ID="grdList" runat="server">
<Columns>
<asp:CommandField ShowDeleteButton="true" DeleteText="删除" />
</Columns>
</asp:GridView>
<asp:Button ID="Button1" runat="server" Text="添加" />
</td></tr></table>
<uc:AdminFoot ID="Adminfoot1" runat="server" />
</form>
</body>
</html>
