<%@ Page Language="C#" Inherits="Search_ProductionDetail" %>
<%@ Register TagPrefix="uc" TagName="head" Src="~/Controls/head.ascx" %>
<%@ Register TagPrefix="uc" TagName="Foot" Src="~/Controls/Foot.ascx" %>
<!DOCTYPE html>
<html>
<head id="Head1" runat="server"><title><%= PageTitle %> 快照</title></head>
<body>
<form id="form1" runat="server">
<uc:head ID="Head2" runat="server" />
<h3><asp:Label ID="lblTitle" runat="server" /></h3>
<asp:Label ID="lblContent" runat="server" />
<uc:Foot ID="Foot1" runat="server" />
</form>
</body>
</html>
