' Code-behind for a page with a paged grid. The first request and every page change both call Bind
' to refresh grdList.
Imports System.Data.SqlClient
Imports Common
Imports BLL.baseinfo
Imports Components
Partial Class SearchAdmin_DomainLog
    Inherits System.Web.UI.Page

    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        If Page.IsPostBack = False Then
            Bind()
        End If
    End Sub
    Private Sub Bind()

    End Sub

    Protected Sub grdList_PageIndexChanging(ByVal sender As Object, ByVal e As System.Web.UI.WebControls.GridViewPageEventArgs) Handles grdList.PageIndexChanging
        ' The index is stored before Bind runs, so any rebinding uses the requested page.
        grdList.PageIndex = e.NewPageIndex
        Bind()
    End Sub

End Class
