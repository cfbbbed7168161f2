<%@ Page Language="C#" Inherits="about2_AboutSOPI" %>
<%@ Register TagPrefix="uc" TagName="head" Src="~/Controls/head.ascx" %>
<%@ Register TagPrefix="uc" TagName="Foot" Src="~/Controls/Foot.ascx" %>
<%@ Register TagPrefix="uc" TagName="AboutMenu" Src="~/Controls/AboutMenu.ascx" %>
<!DOCTYPE html>
<html>
<head id="Head1" runat="server"><title>系统</title></head>
<body>
<form id="form1" runat="server">
<uc:head ID="Head2" runat="server" />
<uc:AboutMenu ID="AboutMenu1" runat="server" />
<h3>系统</h3>
<p>系统由网页采集、内容分析、索引、自动匹配、搜索网站和后台管理几部分组成。</p>
<uc:Foot ID="Foot1" runat="server" />
</form>
</body>
</html>
