' Code-behind for an admin page. On load it writes the cached debug flag into the response. As
' each grid row binds, it fills that row's dropdown from the page's shared table field.
Imports System.Web.UI.WebControls
Imports BLL.baseinfo
Imports IDAL
Imports DALFactory
Imports SECaching
Partial Public Class SearchEngineAdmin_Default : Inherits System.Web.UI.Page

    Public table As DataTable
    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        Response.Write(ConfigCaching.ComponentCaching.IsDebug)
        Dim dal As IUrlAssembly = DALFactory.DataAccess.CreateUrlAssembly()

    End Sub

    Protected Sub GridView1_RowDataBound(ByVal sender As Object, ByVal e As System.Web.UI.WebControls.GridViewRowEventArgs) Handles GridView1.RowDataBound

        ' Rows without a DropDownList1 control are skipped. Every dropdown found binds to the same
        ' table, so all rows offer the same options.
        Dim DropDownList1 As DropDownList = CType(e.Row.FindControl("DropDownList1"), DropDownList)
        If DropDownList1 Is Nothing Then
            Exit Sub
        End If

        DropDownList1.DataSource = table
        DropDownList1.DataBind()

    End Sub
End Class
