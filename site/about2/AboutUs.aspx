<%@ Page Language="C#" Inherits="about2_AboutUs" %>
<%@ Register TagPrefix="uc" TagName="head" Src="~/Controls/head.ascx" %>
<%@ Register TagPrefix="uc" TagName="Foot" Src="~/Controls/Foot.ascx" %>
<!DOCTYPE html>
<html>
<head id="Head1" runat="server"><title>关于我们</title></head>
<body>
<form id="form1" runat="server">
<uc:head ID="Head2" runat="server" />
<h3>关于我们</h3>
<p>关于我们。</p>
<uc:Foot ID="Foot1" runat="server" />
</form>
</body>
</html>
