<%@ Page Language="C#" Inherits="about2_Index" %>
<%@ Register TagPrefix="uc" TagName="head" Src="~/Controls/head.ascx" %>
<%@ Register TagPrefix="uc" TagName="Foot" Src="~/Controls/Foot.ascx" %>
<%@ Register TagPrefix="uc" TagName="AboutMenu" Src="~/Controls/AboutMenu.ascx" %>
<!DOCTYPE html>
<html>
<head id="Head1" runat="server"><title>介绍</title></head>
<body>
<form id="form1" runat="server">
<uc:head ID="Head2" runat="server" />
<uc:AboutMenu ID="AboutMenu1" runat="server" />
<h3>介绍</h3>
<p>本系统采集网站的网页，分析出其中的内容，建立索引，并提供搜索。</p>
<uc:Foot ID="Foot1" runat="server" />
</form>
</body>
</html>
