' Backs a web user control whose Load handler runs on each request but does no work.
Partial Class Controls_head
    Inherits System.Web.UI.UserControl

    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load

    End Sub
End Class
