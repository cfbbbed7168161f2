<%@ Page Language="C#" Inherits="SearchEngineAdmin_DomainTextParsingConfig" %>
<%@ Register TagPrefix="uc" TagName="AdminHead" Src="~/Controls/AdminHead.ascx" %>
<%@ Register TagPrefix="uc" TagName="AdminFoot" Src="~/Controls/AdminFoot.ascx" %>
<!DOCTYPE html>
<html>
<head><title>解析规则</title></head>
<body>
<form id="Form1" runat="server">
<uc:AdminHead ID="Adminhead1" runat="server" />
<div>域名：<asp:Label ID="lblDomain" runat="server" /></div>
<asp:GridView ID="GridView1" runat="server" AutoGenerateColumns="false">
<Columns>
<asp:BoundField DataField="Name" HeaderText="已设定的解析类型" />
<asp:CommandField ShowDeleteButton="true" DeleteText="删除" />
</Columns>
</asp:GridView>
<div>解析类型：<asp:RadioButtonList ID="rblParsingType" runat="server" AutoPostBack="true" RepeatDirection="Horizontal" DataTextField="Name" DataValueField="Name" /></div>
<asp:Panel ID="pnlFieldConfig" runat="server" Visible="false">
<div>当前类型：<asp:Label ID="lblTextParsing" runat="server" /></div>
<asp:RadioButtonList ID="rblGetMode" runat="server" AutoPostBack="true" RepeatDirection="Horizontal">
<asp:ListItem Value="0" Text="单组" Selected="true" />
<asp:ListItem Value="1" Text="多组" />
</asp:RadioButtonList>
<asp:Panel ID="pnlGroup" runat="server" Visible="false">
<asp:GridView ID="gdvGroup" runat="server" AutoGenerateColumns="false">
<Columns>
<asp:BoundField DataField="Name" HeaderText="组名" />
<asp:CommandField ShowEditButton="true" EditText="修改" ShowDeleteButton="true" DeleteText="删除" />
</Columns>
</asp:GridView>
<table>
<tr id="Tr1" runat="server"><td>组名</td><td><asp:TextBox ID="txtGroupName" runat="server" /> <asp:Label ID="lblPrimary" runat="server" /></td></tr>
<tr id="trGroupName" runat="server"><td>网址过滤（逗号分隔）</td><td><asp:TextBox ID="txtUrlFilter" runat="server" /></td></tr>
<tr><td>主组</td><td><asp:CheckBox ID="ckbDefault" runat="server" /> <asp:Button ID="cmdGroupAdd" runat="server" Text="添加组" /></td></tr>
</table>
<asp:GridView ID="gdvGroupLink" runat="server" AutoGenerateColumns="false">
<Columns>
<asp:BoundField DataField="Name" HeaderText="关联字段" />
<asp:TemplateField HeaderText="开始符"><ItemTemplate><asp:TextBox ID="txtBegin" runat="server" /></ItemTemplate></asp:TemplateField>
<asp:TemplateField HeaderText="结束符"><ItemTemplate><asp:TextBox ID="txtEnd" runat="server" /></ItemTemplate></asp:TemplateField>
<asp:TemplateField HeaderText="表达式"><ItemTemplate><asp:TextBox ID="txtParameters" runat="server" /></ItemTemplate></asp:TemplateField>
<asp:TemplateField HeaderText="匹配方式"><ItemTemplate><asp:DropDownList ID="ddlMatchMode" runat="server">
<asp:ListItem Value="-1" Text="自动" />
<asp:ListItem Value="0" Text="开始结束符" />
<asp:ListItem Value="1" Text="正则" />
<asp:ListItem Value="2" Text="替换" />
</asp:DropDownList></ItemTemplate></asp:TemplateField>
</Columns>
</asp:GridView>
</asp:Panel>
<div>样本网址：<asp:TextBox ID="txtUrl" runat="server" Columns="60" />
<asp:Button ID="cmdCreateRule" runat="server" Text="生成表达式" />
<asp:Button ID="cmdTest" runat="server" Text="测试表达式" />
<asp:Button ID="Button1" runat="server" Text="清空开始符和结束符" /></div>
<asp:GridView ID="gdvField" runat="server" AutoGenerateColumns="false">
<Columns>
<asp:TemplateField HeaderText="字段"><ItemTemplate><%# CreateFieldName(Convert.ToString(Eval("Name")), Convert.ToString(Eval("Description")), Convert.ToBoolean(Eval("IsNull"))) %></ItemTemplate></asp:TemplateField>
<asp:TemplateField HeaderText="组"><ItemTemplate><asp:DropDownList ID="ddlGroupList" runat="server" DataTextField="Name" /></ItemTemplate></asp:TemplateField>
<asp:TemplateField HeaderText="开始符"><ItemTemplate><asp:TextBox ID="txtBegin" runat="server" /></ItemTemplate></asp:TemplateField>
<asp:TemplateField HeaderText="结束符"><ItemTemplate><asp:TextBox ID="txtEnd" runat="server" /></ItemTemplate></asp:TemplateField>
<asp:TemplateField HeaderText="生成方式"><ItemTemplate><asp:DropDownList ID="ddlCreateMode" runat="server">
<asp:ListItem Value="0" Text="一般" />
<asp:ListItem Value="1" Text="区间" />
</asp:DropDownList></ItemTemplate></asp:TemplateField>
<asp:TemplateField HeaderText="表达式"><ItemTemplate><asp:TextBox ID="txtParameters" runat="server" Columns="50" /></ItemTemplate></asp:TemplateField>
</Columns>
</asp:GridView>
<asp:Button ID="cmdSave" runat="server" Text="保存" />
</asp:Panel>
<uc:AdminFoot ID="Adminfoot1" runat="server" />
</form>
</body>
</html>
