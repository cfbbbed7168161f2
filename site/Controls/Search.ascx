<%@ Control Language="C#" Inherits="SoldaLia.Controls_Search" %>
<div>
<input type="text" id="Key" onkeydown="if(event.keyCode==13){this.parentNode.getElementsByTagName('input')[1].click();return false;}" />
<asp:DropDownList ID="ddlParsingType" runat="server" DataTextField="ChineseName" DataValueField="Name" />
<input type="button" value="搜索" onclick="location.href='/Default.aspx?Key='+encodeURIComponent(document.getElementById('Key').value)+'&amp;ParsingType='+encodeURIComponent(this.parentNode.getElementsByTagName('select')[0].value)" />
</div>
