<%@ Page Language="C#" Inherits="SearchAdmin_DomainList" %>
<%@ Register TagPrefix="uc" TagName="AdminHead" Src="~/Controls/AdminHead.ascx" %>
<%@ Register TagPrefix="uc" TagName="AdminFoot" Src="~/Controls/AdminFoot.ascx" %>
<!DOCTYPE html>
<html>
<head><title>域名列表</title></head>
<body>
<form id="Form1" runat="server">
<uc:AdminHead ID="Adminhead1" runat="server" />
<div>
<asp:LinkButton ID="cmdStatus0" runat="server">正常</asp:LinkButton> |
<asp:LinkButton ID="cmdStatus1" runat="server">正在下载</asp:LinkButton> |
<asp:LinkButton ID="LinkButton1" runat="server">下载错误</asp:LinkButton> |
<asp:LinkButton ID="cmdStatus2" runat="server">停止</asp:LinkButton>
&nbsp; 状态：<asp:Label ID="lblStatus" runat="server" />
</div>
<asp:GridView ID="grdList" runat="server" AutoGenerateColumns="false" AllowPaging="true" PageSize="10">
<Columns>
<asp:BoundField DataField="Domain" HeaderText="域名" />
<asp:BoundField DataField="Name" HeaderText="名称" />
<asp:BoundField DataField="Status" HeaderText="状态" />
<asp:BoundField DataField="Periods" HeaderText="周期" />
<asp:BoundField DataField="Lasttime" HeaderText="最后下载" />
<asp:HyperLinkField DataNavigateUrlFields="Domain" DataNavigateUrlFormatString="DomainAdd.aspx?Domain={0}" Text="修改" />
<asp:HyperLinkField DataNavigateUrlFields="Domain" DataNavigateUrlFormatString="DomainTextParsingConfig.aspx?Domain={0}" Text="解析规则" />
<asp:CommandField ShowDeleteButton="true" DeleteText="删除" />
</Columns>
</asp:GridView>
<uc:AdminFoot ID="Adminfoot1" runat="server" />
</form>
</body>
</html>
