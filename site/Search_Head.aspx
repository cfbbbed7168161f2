<%@ Page Language="C#" Inherits="Search_Head" %>
<%@ Register TagPrefix="uc" TagName="head" Src="~/Controls/head.ascx" %>
<!DOCTYPE html>
<html>
<head><title>搜索</title></head>
<body>
<form id="form1" runat="server">
<uc:head ID="Head1" runat="server" />
</form>
</body>
</html>
