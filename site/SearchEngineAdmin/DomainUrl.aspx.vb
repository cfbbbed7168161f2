' Code-behind for a page whose load handler only checks whether the request is a first,
' non-postback one.
Imports System.Data.SqlClient
Imports Common
Imports BLL.baseinfo
Imports Components
Partial Class SearchEngineAdmin_DomainUrl
    Inherits System.Web.UI.Page

    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        If Page.IsPostBack = False Then

        End If
    End Sub

End Class
