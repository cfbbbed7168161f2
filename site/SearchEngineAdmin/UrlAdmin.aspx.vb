' Lists domains in a paged grid for administration. bind loads domains for the status in ddlStatus
' through BLL.Domain, filters them by txtKeyword on the table's default view, and binds grdList.
' It runs on first load, on page change, after a successful delete and on Button2. Edit and
' cancel-edit leave the page, passing the row's data key as Domain.
Imports System.Data.SqlClient
Imports Common
Imports BLL.baseinfo
Imports Components
Partial Class SearchAdmin_UrlAdmin
    Inherits System.Web.UI.Page

    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load

        If Page.IsPostBack = False Then
            bind()
        End If

    End Sub
    Private Sub bind()
        Dim bllDomain As New BLL.Domain()
        Dim rst As DataSet
        ' CShort throws if the selected value is not a number in Int16 range.
        rst = bllDomain.GetDomain(CShort(ddlStatus.SelectedValue))
        ' Quotes are doubled so the keyword stays one literal, e.g. O'Hare gives Domain LIKE
        ' '%O''Hare%'.
        rst.Tables(0).DefaultView.RowFilter = "Domain LIKE '%" & txtKeyword.Text.Replace("'", "''") & "%'"
        grdList.DataSource = rst.Tables(0).DefaultView
        grdList.DataBind()
    End Sub
    Protected Sub grdList_PageIndexChanging(ByVal sender As Object, ByVal e As System.Web.UI.WebControls.GridViewPageEventArgs) Handles grdList.PageIndexChanging
        grdList.PageIndex = e.NewPageIndex
        bind()
    End Sub

    Protected Sub grdList_RowCancelingEdit(ByVal sender As Object, ByVal e As System.Web.UI.WebControls.GridViewCancelEditEventArgs) Handles grdList.RowCancelingEdit
        ' Cancel redirects to DomainUrl.aspx for the row's domain rather than leaving edit mode.
        Response.Redirect("DomainUrl.aspx?Domain=" & grdList.DataKeys(e.RowIndex).Value.ToString())
    End Sub

    Protected Sub grdList_RowDeleting(ByVal sender As Object, ByVal e As System.Web.UI.WebControls.GridViewDeleteEventArgs) Handles grdList.RowDeleting
        Dim bllDomain As New BLL.Domain
        If (bllDomain.Delete(grdList.DataKeys(e.RowIndex).Value.ToString())) Then
            bind()
        End If
    End Sub

    Protected Sub grdList_RowEditing(ByVal sender As Object, ByVal e As System.Web.UI.WebControls.GridViewEditEventArgs) Handles grdList.RowEditing
        Response.Redirect("DomainAdd.aspx?Domain=" & grdList.DataKeys(e.NewEditIndex).Value.ToString())

    End Sub

    Protected Sub Button1_Click(ByVal sender As Object, ByVal e As EventArgs) Handles Button1.Click

    End Sub

    Protected Sub Button2_Click(ByVal sender As Object, ByVal e As EventArgs) Handles Button2.Click
        bind()
    End Sub


End Class
