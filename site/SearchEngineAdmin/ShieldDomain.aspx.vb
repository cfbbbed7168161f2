Partial Class SearchEngineAdmin_ShieldDomain
    
    Inherits System.Web.UI.Page

    Protected Sub Button2_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles Button2.Click
        bind()
    End Sub

    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        If Not Page.IsPostBack Then
            bind()
        End If
    End Sub

    ''' <summary>
    ''' The keyword box both filters the list and supplies the domain for Button1 to add, so after
    ''' an add, the rebound list is filtered by that same text.
    ''' </summary>
    Private Sub bind()
        Dim bllShieldDomain As New BLL.ShieldDomain()
        grdList.DataSource = bllShieldDomain.GetDataSet(txtKeyword.Text)
        grdList.DataKeyNames = New String() {"Domain"}
        grdList.DataBind()
    End Sub

    Protected Sub grdList_RowDeleting(ByVal sender As Object, ByVal e As System.Web.UI.WebControls.GridViewDeleteEventArgs) Handles grdList.RowDeleting
        Dim bllShieldDomain As New BLL.ShieldDomain
        ' The grid is rebound only if the delete succeeded.
        If (bllShieldDomain.Delete(grdList.DataKeys(e.RowIndex).Value.ToString())) Then
            bind()
        End If
    End Sub

    Protected Sub Button1_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles Button1.Click
        Dim shieldDomain As New Entity.ShieldDomainBase()
        ' The keyword is used as typed, without trimming.
        shieldDomain.Domain = txtKeyword.Text
        If (New BLL.ShieldDomain().Add(shieldDomain)) Then
            bind()
        End If
    End Sub
End Class
