<%@ Control Language="C#" Inherits="Controls_Search" %>
<div>
<input type="text" id="Key" />
<asp:DropDownList ID="ddlParsingType" runat="server" DataTextField="ChineseName" DataValueField="Name" />
<input type="button" value="搜索" onclick="location.href='/Default.aspx?Key='+encodeURIComponent(document.getElementById('Key').value)+'&amp;ParsingType='+encodeURIComponent(this.parentNode.getElementsByTagName('select')[0].value)" />
</div>
