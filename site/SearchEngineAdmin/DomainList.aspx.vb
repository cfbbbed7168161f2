Partial Class SearchAdmin_DomainList
    
    Inherits System.Web.UI.Page

    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        If Not Page.IsPostBack Then
            ' A first visit lists the domains with status 10.
            bind(10)
        End If
    End Sub

    ''' <summary>
    ''' Fetches the domains with one status code and rebinds the grid; the code is kept in both
    ''' ViewState and lblStatus, which the paging and delete handlers read back to show the same
    ''' list again.
    ''' </summary>
    Private Sub bind(ByVal Status As Int16)
        Dim bllDomain As New BLL.Domain()
        Dim rst As DataSet
        rst = bllDomain.GetDomain(Status)
        ViewState("Status") = Status.ToString()
        grdList.DataSource = rst
        ' The Domain column is the row key that grdList_RowDeleting uses to pick the domain to
        ' delete.
        grdList.DataKeyNames = New String() {"Domain"}
        grdList.DataBind()
        lblStatus.Text = CStr(Status)
    End Sub

    Protected Sub grdList_PageIndexChanging(ByVal sender As Object, ByVal e As System.Web.UI.WebControls.GridViewPageEventArgs) Handles grdList.PageIndexChanging
        ' The new page index is set before rebinding so the grid shows that page of the current
        ' status's list.
        grdList.PageIndex = e.NewPageIndex
        bind(CShort(lblStatus.Text))
    End Sub

    Protected Sub cmdStatus0_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmdStatus0.Click
        bind(0)
    End Sub

    Protected Sub cmdStatus1_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmdStatus1.Click
        bind(1)
    End Sub

    Protected Sub cmdStatus2_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmdStatus2.Click
        bind(2)
    End Sub

    Protected Sub LinkButton1_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles LinkButton1.Click
        bind(4)
    End Sub

    Protected Sub grdList_RowDeleting(ByVal sender As Object, ByVal e As System.Web.UI.WebControls.GridViewDeleteEventArgs) Handles grdList.RowDeleting
        Dim bllDomain As New BLL.Domain
        ' The grid is rebound only when Delete returns True; otherwise it keeps its old rows.
        If (bllDomain.Delete(grdList.DataKeys(e.RowIndex).Value.ToString())) Then
            bind(CShort(ViewState("Status")))
        End If
    End Sub
End Class
