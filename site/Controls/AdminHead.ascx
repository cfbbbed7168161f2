<%@ Control Language="C#" Inherits="SoldaLia.AdminHead" %>
<div>
<a href="DomainList.aspx">域名列表</a> |
<a href="DomainAdd.aspx">添加域名</a> |
<a href="ParsingType.aspx">解析类型</a> |
<a href="Catalog.aspx">匹配分类</a> |
<a href="ShieldDomain.aspx">屏蔽域名</a> |
<a href="UrlAdmin.aspx">域名管理</a> |
<a href="PasswordUpdate.aspx">修改密码</a> |
<asp:LinkButton ID="cmdOut" runat="server" CausesValidation="false">退出</asp:LinkButton>
</div>
<hr />
