' Manages text-parsing assembly entries, shown in a grid keyed by Name, each holding a name,
' Chinese name, assembly name and class name. Adding and deleting both read the cached
' TextParsingAssemblyBase, change its Assemblys collection, write the whole object back through
' BLL.TextParsingAssembly and redirect here so the grid rebinds on a fresh request.
Imports Entity.AssemblyConfig
Imports BLL
Imports WebHelper
Imports SECaching

Public Class SearchEngineAdmin_ParsingType
    Inherits System.Web.UI.Page

    Protected WithEvents Adminhead1 As Global.SoldaLia.AdminHead
    Protected WithEvents GridView1 As Global.System.Web.UI.WebControls.GridView
    Protected WithEvents txtName As Global.System.Web.UI.WebControls.TextBox
    Protected WithEvents txtChineseName As Global.System.Web.UI.WebControls.TextBox
    Protected WithEvents txtAssemblyName As Global.System.Web.UI.WebControls.TextBox
    Protected WithEvents txtClassName As Global.System.Web.UI.WebControls.TextBox
    Protected WithEvents cmdAdd As Global.System.Web.UI.WebControls.Button
    Protected WithEvents Adminfoot1 As Global.SoldaLia.AdminFoot
    Protected WithEvents Form1 As Global.System.Web.UI.HtmlControls.HtmlForm

    Private Sub bindTextParsing()
        GridView1.DataSource = WebHelper.WebHelperComponents.ReadParsingType()
        GridView1.DataKeyNames = New String() {"Name"}
        GridView1.DataBind()
    End Sub

    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        ' Bind only on the first request; every change redirects here, which counts as a first
        ' request again.
        If Not Page.IsPostBack() Then
            bindTextParsing()
        End If
    End Sub
    Protected Sub cmdAdd_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmdAdd.Click
        Dim textParsingAssembly As New BLL.TextParsingAssembly
        Dim textParsing As TextParsingAssemblyBase = SECaching.ConfigCaching.SearchConfigCaching.TextParsingAssembly()
        ' Only the Chinese name is trimmed; the other three fields are stored as typed.
        textParsing.Assemblys.Add(New AssemblyItemBase(txtName.Text, txtChineseName.Text.Trim(), _
                                                              txtAssemblyName.Text, txtClassName.Text))
        textParsingAssembly.Write(textParsing)
        Response.Redirect("ParsingType.aspx")
    End Sub
    Protected Sub GridView1_RowDeleting(ByVal sender As Object, ByVal e As System.Web.UI.WebControls.GridViewDeleteEventArgs) Handles GridView1.RowDeleting
        Dim textParsingAssembly As New BLL.TextParsingAssembly
        Dim textParsing As TextParsingAssemblyBase = SECaching.ConfigCaching.SearchConfigCaching.TextParsingAssembly()
        ' Removes the first entry whose Name equals the clicked row's key; if none matches, the
        ' unchanged object is still written.
        For Each Item As AssemblyItemBase In textParsing.Assemblys
            If Item.Name = GridView1.DataKeys(e.RowIndex).Value.ToString Then
                textParsing.Assemblys.Remove(Item)
                ' Stop right after Remove so the loop never continues over the collection it just
                ' changed.
                Exit For
            End If
        Next
        textParsingAssembly.Write(textParsing)
        Response.Redirect("ParsingType.aspx")
    End Sub
End Class
