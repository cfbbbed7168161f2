<%@ Page Language="C#" Inherits="SearchAdmin_DomainLog" %>
<%@ Register TagPrefix="uc" TagName="AdminHead" Src="~/Controls/AdminHead.ascx" %>
<%@ Register TagPrefix="uc" TagName="AdminLeft" Src="~/Controls/AdminLeft.ascx" %>
<%@ Register TagPrefix="uc" TagName="AdminFoot" Src="~/Controls/AdminFoot.ascx" %>
<!DOCTYPE html>
<html>
<head><title>域名日志</title></head>
<body>
<form id="Form1" runat="server">
<uc:AdminHead ID="AdminHead2" runat="server" />
<table><tr><td valign="top">
<uc:AdminLeft ID="AdminLeft2" runat="server" />
</td><td valign="top">
<asp:GridView ID="grdList" runat="server" AllowPaging="true" PageSize="10" />
</td></tr></table>
<uc:AdminFoot ID="AdminFoot1" runat="server" />
</form>
</body>
</html>
