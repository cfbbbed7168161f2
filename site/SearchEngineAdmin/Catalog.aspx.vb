' Lists catalog assemblies in a grid keyed by Name and adds or edits them from one form. Choosing
' a grid row fills the form and relabels the button to "修改", so the next click updates that entry
' instead of adding a new one. Each change writes the whole list back and redirects to this page,
' which rebinds the grid and resets the form.
Imports Entity.AutoMatch
Imports SECaching.ConfigCaching
Imports WebHelper

Public Class SearchEngineAdmin_Catalog
    Inherits System.Web.UI.Page

    Protected WithEvents Adminhead1 As Global.SoldaLia.AdminHead
    Protected WithEvents GridView1 As Global.System.Web.UI.WebControls.GridView
    Protected WithEvents txtName As Global.System.Web.UI.WebControls.TextBox
    Protected WithEvents RequiredFieldValidator1 As Global.System.Web.UI.WebControls.RequiredFieldValidator
    Protected WithEvents txtChineseName As Global.System.Web.UI.WebControls.TextBox
    Protected WithEvents RequiredFieldValidator2 As Global.System.Web.UI.WebControls.RequiredFieldValidator
    Protected WithEvents txtValue As Global.System.Web.UI.WebControls.TextBox
    Protected WithEvents cmdAdd As Global.System.Web.UI.WebControls.Button
    Protected WithEvents Adminfoot1 As Global.SoldaLia.AdminFoot
    Protected WithEvents Form1 As Global.System.Web.UI.HtmlControls.HtmlForm

    ''' <summary>
    ''' Search key for Find, set just before list.Find because the predicate receives only the item.
    ''' </summary>
    Dim name As String
    Protected Sub cmdAdd_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmdAdd.Click
        Dim list As List(Of CatalogAssemblyBase) = SECaching.ConfigCaching.SearchConfigCaching.GetCatalogAssembly()
        Dim catalogAssembly As New BLL.AutoMatch.CatalogAssembly
        ' The label set in GridView1_RowEditing marks edit mode; the name box is disabled then, so
        ' the name still identifies the entry being edited.
        If cmdAdd.Text = "修改" Then
            name = txtName.Text.Trim
            Dim c As CatalogAssemblyBase = list.Find(AddressOf Find)
            If Not c Is Nothing Then
                c.Name = txtName.Text.Trim
                c.ChineseName = txtChineseName.Text.Trim
            End If
        Else
            list.Add(New Entity.AutoMatch.CatalogAssemblyBase(txtName.Text.Trim, txtChineseName.Text.Trim))
        End If

        ' The whole list is written back in both modes, even when no entry matched the name.
        catalogAssembly.Write(list)

        ' An empty value box leaves any stored catalog value for this name untouched.
        If txtValue.Text.Trim <> String.Empty Then WebHelper.Catalog.WriteCatalog(txtName.Text.Trim(), txtValue.Text.Trim())
        ' Redirecting issues a fresh GET, so the button label and form fields return to add mode.
        Response.Redirect("Catalog.aspx")

    End Sub
    Private Function Find(ByVal assembly As CatalogAssemblyBase) As Boolean
        If assembly.Name = name Then
            Return True
        Else
            Return False
        End If
    End Function

    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        If Not Page.IsPostBack Then
            bind()
        End If
    End Sub
    Private Sub bind()
        GridView1.DataSource = WebHelper.Catalog.CatalogAssembly()
        ' Key on Name so the row handlers can read the chosen entry's name from DataKeys.
        GridView1.DataKeyNames = New String() {"Name"}
        GridView1.DataBind()
    End Sub

    Protected Sub GridView1_RowDeleting(ByVal sender As Object, ByVal e As System.Web.UI.WebControls.GridViewDeleteEventArgs) Handles GridView1.RowDeleting
        WebHelper.Catalog.DeleteCatalogAssembly(CStr(GridView1.DataKeys(e.RowIndex).Value))
        bind()
        Response.Redirect("Catalog.aspx")
    End Sub

    Protected Sub GridView1_RowEditing(ByVal sender As Object, ByVal e As System.Web.UI.WebControls.GridViewEditEventArgs) Handles GridView1.RowEditing
        Dim item As CatalogAssemblyBase = WebHelper.Catalog.GetCatalogAssemblyItem(CStr(GridView1.DataKeys(e.NewEditIndex).Value))
        If item Is Nothing Then Return
        txtName.Text = item.Name
        ' Locking the name keeps the key that cmdAdd_Click searches for from being changed.
        txtName.Enabled = False
        txtChineseName.Text = item.ChineseName
        cmdAdd.Text = "修改"
        txtValue.Text = WebHelper.Catalog.GetCatalog(CStr(GridView1.DataKeys(e.NewEditIndex).Value))

    End Sub
End Class
