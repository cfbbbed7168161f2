<%@ Control Language="C#" Inherits="SoldaLia.AdminFoot" %>
<hr />
<div>后台管理</div>
