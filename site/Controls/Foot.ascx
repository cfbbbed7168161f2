<%@ Control Language="C#" Inherits="SoldaLia.Controls_Foot" %>
<hr />
<div>
<a href="/about2/AboutUs.aspx">关于我们</a> | <a href="/about2/BuySOPI.aspx">购买</a> | <a href="/about2/cOPYRIGHT.aspx">版权</a>
</div>
