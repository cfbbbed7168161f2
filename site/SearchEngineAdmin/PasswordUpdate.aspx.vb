Imports Entity
Imports BLL

Partial Class AdAdmin_PasswordUpdate
    
    Inherits System.Web.UI.Page

    Protected Sub cmdAdd_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmdAdd.Click
        If Not Page.IsValid Then Exit Sub
        Dim bllAdmin As New BLL.Admin()
        Dim admin As New Entity.AdminBase()
        ' The account comes from the session that the login page fills, not from the form.
        admin.AdminID = CStr(Session("AdminID"))
        ' The hash is built exactly as the login page checks it: lowercased ID, then the fixed
        ' string, then the new password.
        admin.Password = CShared.MD5(admin.AdminID.ToLower + "PASSWORD_SALT_PLACEHOLDER" + txtPassword.Text)

        If bllAdmin.PasswordUpdate(admin) Then
            lblMessage.Text = "已更新成功"
            txtPassword.Text = ""
            txtRePassword.Text = ""

        End If

    End Sub
End Class
