<%@ Control Language="C#" Inherits="Controls_head" %>
<%@ Register TagPrefix="uc" TagName="Search" Src="~/Controls/Search.ascx" %>
<div>
<a href="/Default.aspx">搜索首页</a> | <a href="/about2/index.aspx">介绍</a>
</div>
<uc:Search ID="Search1" runat="server" />
<hr />
