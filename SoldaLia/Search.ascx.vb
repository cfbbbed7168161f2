' Fills the parsing-type drop-down list from WebHelperComponents.ReadParsingType when the page is
' first requested.
Imports System.Web.UI
Imports System.Web.UI.WebControls

Public Partial Class Controls_Search
    Inherits System.Web.UI.UserControl

    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        ' Binding only on the first request keeps the user's selection across postbacks; rebinding
        ' would replace the items and reset it.
        If Not Me.Page.IsPostBack Then
            ddlParsingType.DataSource = WebHelper.WebHelperComponents.ReadParsingType()
            ddlParsingType.DataBind()
        End If
    End Sub
End Class
