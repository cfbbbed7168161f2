<%@ Page Language="C#" Inherits="SearchEngineAdmin_DomainUrl" %>
<%@ Register TagPrefix="uc" TagName="AdminHead" Src="~/Controls/AdminHead.ascx" %>
<%@ Register TagPrefix="uc" TagName="AdminLeft" Src="~/Controls/AdminLeft.ascx" %>
<%@ Register TagPrefix="uc" TagName="AdminFoot" Src="~/Controls/AdminFoot.ascx" %>
<!DOCTYPE html>
<html>
<head><title>域名网址</title></head>
<body>
<form id="Form1" runat="server">
<uc:AdminHead ID="Adminhead1" runat="server" />
<table><tr><td valign="top">
<uc:AdminLeft ID="Adminleft1" runat="server" />
</td><td valign="top">
<asp:GridView ID="grdList" runat="server" />
</td></tr></table>
<uc:AdminFoot ID="Adminfoot1" runat="server" />
</form>
</body>
</html>
