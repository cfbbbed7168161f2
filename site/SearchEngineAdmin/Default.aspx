<%@ Page Language="C#" Inherits="SearchEngineAdmin_Default" %>
<!DOCTYPE html>
<html>
<head><title>调试</title></head>
<body>
<form id="form1" runat="server">
<asp:GridView ID="GridView1" runat="server">
<Columns>
<asp:TemplateField><ItemTemplate><asp:DropDownList ID="DropDownList1" runat="server" /></ItemTemplate></asp:TemplateField>
</Columns>
</asp:GridView>
</form>
</body>
</html>
