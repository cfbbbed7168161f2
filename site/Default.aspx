<%@ Page Language="C#" Inherits="Default2" %>
<%@ Register TagPrefix="uc" TagName="head" Src="~/Controls/head.ascx" %>
<%@ Register TagPrefix="uc" TagName="Foot" Src="~/Controls/Foot.ascx" %>
<!DOCTYPE html>
<html>
<head id="Head1" runat="server"><title><%= PageTitle %> 搜索</title></head>
<body>
<form id="form1" runat="server">
<uc:head ID="Head2" runat="server" />
<table id="tblMessage" runat="server"><tr><td>没有搜索结果：请输入关键字，选择类型后搜索。<asp:Label ID="lblHotKeyword" runat="server" /></td></tr></table>
<table id="tblResult" runat="server" visible="false"><tr><td>
<div>共找到 <%= TotalMessage %> 条结果</div>
<asp:DataList ID="dtlArticle" runat="server">
<ItemTemplate>
<div><a href="Search_ProductionDetail.aspx?Guid=<%# Eval("Guid") %>&amp;ParsingType=<%# Server.UrlEncode(Request.QueryString["ParsingType"]) %>"><%# Eval("Title") %></a></div>
<div><%# ((System.Data.DataRowView)Container.DataItem).Row.Table.Columns.Contains("Content") ? Eval("Content") : "" %></div>
<div><%# Eval("SourceUrl") %></div>
</ItemTemplate>
</asp:DataList>
<div><asp:Label ID="lblPage" runat="server" /></div>
</td></tr></table>
<uc:Foot ID="Foot1" runat="server" />
</form>
</body>
</html>
