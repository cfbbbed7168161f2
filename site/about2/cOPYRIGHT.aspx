<%@ Page Language="C#" Inherits="about2_cOPYRIGHT" %>
<%@ Register TagPrefix="uc" TagName="head" Src="~/Controls/head.ascx" %>
<%@ Register TagPrefix="uc" TagName="Foot" Src="~/Controls/Foot.ascx" %>
<!DOCTYPE html>
<html>
<head id="Head1" runat="server"><title>版权</title></head>
<body>
<form id="form1" runat="server">
<uc:head ID="Head2" runat="server" />
<h3>版权</h3>
<p>版权说明。</p>
<uc:Foot ID="Foot1" runat="server" />
</form>
</body>
</html>
