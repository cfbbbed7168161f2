<%@ Control Language="C#" Inherits="SoldaLia.AdminLeft" %>
<div>
<a href="DomainList.aspx">域名列表</a><br />
<a href="DomainAdd.aspx">添加域名</a><br />
<a href="DomainLog.aspx">域名日志</a><br />
<a href="ParsingType.aspx">解析类型</a><br />
<a href="Catalog.aspx">匹配分类</a><br />
<a href="ShieldDomain.aspx">屏蔽域名</a><br />
<a href="UrlAdmin.aspx">域名管理</a><br />
<a href="PasswordUpdate.aspx">修改密码</a><br />
<asp:LinkButton ID="cmdOut" runat="server" CausesValidation="false">退出</asp:LinkButton>
</div>
