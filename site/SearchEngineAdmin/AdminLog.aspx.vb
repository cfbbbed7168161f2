Imports System.Web
Imports Entity
Imports BLL

Partial Class AdAdmin_AdminLog
    
    Inherits System.Web.UI.Page

    Protected Sub Button1_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles Button1.Click
        Dim bllAdmin As New BLL.Admin()
        Dim admin As AdminBase
        
        ' Looks up the account by the trimmed user ID; an unknown ID returns Nothing and gets the
        ' same alert as a wrong password.
        admin = bllAdmin.Load(txtUserID.Text.Trim())
        
        If admin IsNot Nothing Then
            ' Rebuilds the hash as MD5 of the lowercased AdminID, the fixed string and the typed
            ' password, so it must match how PasswordUpdate stores it.
            If (admin.Password = CShared.MD5(admin.AdminID.ToLower() + "PASSWORD_SALT_PLACEHOLDER" + txtPassword.Text)) Then
                HttpContext.Current.Session("AdminID") = admin.AdminID
                HttpContext.Current.Session("ParentID") = admin.ParentID
                HttpContext.Current.Response.Redirect("DomainList.aspx")
            Else
                CShared.OutAlert("用户名或密码错误")
            End If
        Else
            CShared.OutAlert("用户名或密码错误！")
        End If

    End Sub
End Class
