<%@ Page Language="C#" Inherits="about2_Web" %>
<%@ Register TagPrefix="uc" TagName="head" Src="~/Controls/head.ascx" %>
<%@ Register TagPrefix="uc" TagName="Foot" Src="~/Controls/Foot.ascx" %>
<%@ Register TagPrefix="uc" TagName="AboutMenu" Src="~/Controls/AboutMenu.ascx" %>
<!DOCTYPE html>
<html>
<head id="Head1" runat="server"><title>搜索网站</title></head>
<body>
<form id="form1" runat="server">
<uc:head ID="Head2" runat="server" />
<uc:AboutMenu ID="AboutMenu1" runat="server" />
<h3>搜索网站</h3>
<p>按关键字和类型搜索已建索引的结果，并可查看快照。</p>
<uc:Foot ID="Foot1" runat="server" />
</form>
</body>
</html>
