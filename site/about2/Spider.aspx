<%@ Page Language="C#" Inherits="about2_Spider" %>
<%@ Register TagPrefix="uc" TagName="head" Src="~/Controls/head.ascx" %>
<%@ Register TagPrefix="uc" TagName="Foot" Src="~/Controls/Foot.ascx" %>
<%@ Register TagPrefix="uc" TagName="AboutMenu" Src="~/Controls/AboutMenu.ascx" %>
<!DOCTYPE html>
<html>
<head id="Head1" runat="server"><title>网页采集</title></head>
<body>
<form id="form1" runat="server">
<uc:head ID="Head2" runat="server" />
<uc:AboutMenu ID="AboutMenu1" runat="server" />
<h3>网页采集</h3>
<p>按域名的设置定时下载网页和图片，需要时先登录。</p>
<uc:Foot ID="Foot1" runat="server" />
</form>
</body>
</html>
