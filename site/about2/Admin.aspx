<%@ Page Language="C#" Inherits="about2_Admin" %>
<%@ Register TagPrefix="uc" TagName="head" Src="~/Controls/head.ascx" %>
<%@ Register TagPrefix="uc" TagName="Foot" Src="~/Controls/Foot.ascx" %>
<%@ Register TagPrefix="uc" TagName="AboutMenu" Src="~/Controls/AboutMenu.ascx" %>
<!DOCTYPE html>
<html>
<head id="Head1" runat="server"><title>后台管理</title></head>
<body>
<form id="form1" runat="server">
<uc:head ID="Head2" runat="server" />
<uc:AboutMenu ID="AboutMenu1" runat="server" />
<h3>后台管理</h3>
<p>管理采集的域名、解析规则、解析类型和匹配分类。</p>
<uc:Foot ID="Foot1" runat="server" />
</form>
</body>
</html>
