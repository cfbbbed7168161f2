Imports System.Web
Imports Entity
Imports BLL

Partial Class AdAdmin_AdminLog
    
    Inherits System.Web.UI.Page

    Protected Sub Button1_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles Button1.Click
        Dim bllAdmin As New BLL.Admin()
        Dim Entity As AdminBase
        
        Entity = bllAdmin.Load(txtUserID.Text.Trim())
        
        If Entity IsNot Nothing Then
            If (Entity.Password = CShared.MD5(Entity.AdminID.ToLower() + "PASSWORD_SALT_PLACEHOLDER" + txtPassword.Text)) Then
                HttpContext.Current.Session("AdminID") = Entity.AdminID
                HttpContext.Current.Session("ParentID") = Entity.ParentID
                HttpContext.Current.Response.Redirect("DomainList.aspx")
            Else
                CShared.OutAlert("用户名或密码错误")
            End If
        Else
            CShared.OutAlert("用户名或密码错误！")
        End If

    End Sub
End Class
