<%@ Page Language="C#" Inherits="about2_Analysis" %>
<%@ Register TagPrefix="uc" TagName="head" Src="~/Controls/head.ascx" %>
<%@ Register TagPrefix="uc" TagName="Foot" Src="~/Controls/Foot.ascx" %>
<%@ Register TagPrefix="uc" TagName="AboutMenu" Src="~/Controls/AboutMenu.ascx" %>
<!DOCTYPE html>
<html>
<head id="Head1" runat="server"><title>内容分析</title></head>
<body>
<form id="form1" runat="server">
<uc:head ID="Head2" runat="server" />
<uc:AboutMenu ID="AboutMenu1" runat="server" />
<h3>内容分析</h3>
<p>按解析规则从下载的网页中取出结果数据，并找出新的网址。</p>
<uc:Foot ID="Foot1" runat="server" />
</form>
</body>
</html>
