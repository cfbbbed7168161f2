<%@ Control Language="C#" Inherits="SoldaLia.Controls_AboutMenu" %>
<div>
<a href="index.aspx">介绍</a> |
<a href="AboutSOPI.aspx">系统</a> |
<a href="Spider.aspx">网页采集</a> |
<a href="analysis.aspx">内容分析</a> |
<a href="Web.aspx">搜索网站</a> |
<a href="Admin.aspx">后台管理</a>
</div>
