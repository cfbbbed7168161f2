<%@ Page Language="C#" Inherits="about2_BuySOPI" %>
<%@ Register TagPrefix="uc" TagName="head" Src="~/Controls/head.ascx" %>
<%@ Register TagPrefix="uc" TagName="Foot" Src="~/Controls/Foot.ascx" %>
<!DOCTYPE html>
<html>
<head id="Head1" runat="server"><title>购买</title></head>
<body>
<form id="form1" runat="server">
<uc:head ID="Head2" runat="server" />
<h3>购买</h3>
<p>购买说明。</p>
<uc:Foot ID="Foot1" runat="server" />
</form>
</body>
</html>
