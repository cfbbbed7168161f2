' Lets an administrator edit the field list of one parsing type, named by the ParsingName query
' string. On the first request, Page_Load locks the name box, fills the grid from the cached type
' and fills the URL-parser and catalog dropdowns. The add button, row editing and row deleting
' each reload the type from the cache, change its Fields list and save the whole type with
' BLL.ParsingType.Write. Row editing copies a field into the form and sets the button caption to
' "修改", which puts cmdAdd_Click into update mode. The shared name field carries the key that
' FindField compares against.
Imports System.Web.UI
Imports System.Web.UI.WebControls

Partial Class SearchEngineAdmin_CreateParsing
    Inherits System.Web.UI.Page

    ''' <summary>
    ''' Filled from the cache inside each handler when txtParsingName is disabled; it does not
    ''' survive between requests.
    ''' </summary>
    Private parsingType As Entity.Config.ParsingTypeBase
    Private table As DataTable
    ''' <summary>
    ''' The key that FindField compares against, so it must be set before each Fields.Find call.
    ''' </summary>
    Private name As String

    Protected Sub cmdAdd_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmdAdd.Click
        ' A disabled name box means the name came from the query string in Page_Load, so the
        ' existing type is loaded; otherwise a new empty type is used.
        If txtParsingName.Enabled = False Then
            parsingType = SECaching.ConfigCaching.SearchConfigCaching.ParsingType(txtParsingName.Text.Trim)
        End If
        If (parsingType Is Nothing) Then
            parsingType = New Entity.Config.ParsingTypeBase()
        End If
        Dim field As Entity.Config.FieldBase
        ' In update mode the field is matched by the entered name. If no field matches, a new
        ' FieldBase is filled but never added, because the Add step below is skipped in this mode.
        If cmdAdd.Text = "修改" Then
            name = txtName.Text.Trim()
            field = parsingType.Fields.Find(AddressOf FindField)
            If (field Is Nothing) Then
                field = New Entity.Config.FieldBase()
            End If
        Else
            field = New Entity.Config.FieldBase()
        End If
        field.Name = txtName.Text.Trim
        ' Maps the SQL type to a CLR type name: both varchar(400) and text give String, int gives
        ' Int64, and float and money give Double. Any other value, including "不设定", gives String.
        Select Case ddlDatabaseType.SelectedValue
            Case "varchar(400)"
                field.CSType = "System.String"
            Case "text"
                field.CSType = "System.String"
            Case "int"
                field.CSType = "System.Int64"
            Case "float"
                field.CSType = "System.Double"
            Case "money"
                field.CSType = "System.Double"
            Case Else
                field.CSType = "System.String"
        End Select
        ' The "不设定" choice is stored with a SQL type of varchar(8000).
        If ddlDatabaseType.SelectedValue = "不设定" Then
            field.SqlType = "varchar(8000)"
        Else
            field.SqlType = ddlDatabaseType.SelectedValue
        End If

        field.LuceneType = ddlIndexType.SelectedValue
        field.MatchCatalog = ddlCatalogs.SelectedValue
        field.Description = txtDescription.Text.Trim
        field.IsNull = CBool(ddlNull.SelectedValue)
        ' IsFilePath is stored as "flag:parser", for example "1:" plus the URL parser's display
        ' text, or "0:" when unchecked. RowEditing later finds the parser by that text, not by its
        ' value.
        Dim isFilePath As String = "0:"
        If (cbIsFilePath.Checked) Then
            isFilePath = "1:" & ddlUrlParsing.SelectedItem.Text
        Else
            isFilePath = "0:"
        End If
        field.IsFilePath = isFilePath
        If Me.cmdAdd.Text <> "修改" Then
            parsingType.Fields.Add(field)
        End If
        ' After saving, the redirect reloads the page with the name in the query string, so
        ' Page_Load rebinds the grid with the change.
        If txtParsingName.Text.Trim <> String.Empty Then
            Dim bllParsingType As New BLL.ParsingType
            bllParsingType.Write(parsingType, txtParsingName.Text)
        End If
        Response.Redirect("CreateParsing.aspx?ParsingName=" & txtParsingName.Text)
    End Sub

    ''' <summary>
    ''' Rebuilds the grid from the cached type. It returns without binding when the name is empty or
    ''' the type is not in the cache.
    ''' </summary>
    Private Sub bindParsingType()
        If (txtParsingName.Text.Trim = String.Empty) Then
            Exit Sub
        End If
        Dim tBase As Entity.Config.ParsingTypeBase
        tBase = SECaching.ConfigCaching.SearchConfigCaching.ParsingType(txtParsingName.Text.Trim)
        If (tBase Is Nothing) Then
            Exit Sub
        End If
        CreateDataset()
        Dim dr As DataRow
        For Each item As Entity.Config.FieldBase In tBase.Fields
            dr = table.NewRow
            dr("Name") = item.Name
            dr("CSType") = item.CSType
            dr("SqlType") = item.SqlType
            dr("LuceneType") = item.LuceneType
            dr("Description") = item.Description
            dr("MatchCatalog") = item.MatchCatalog
            If item.IsNull Then
                dr("IsNull") = "可为空"
            Else
                dr("IsNull") = "不能为空"
            End If
            ' Shows "是" followed by the parser text when the flag part is 1, so "1:X" shows as
            ' "是X". A null value or a flag of 0 shows "不是".
            Dim temp As String = "不是"
            If item.IsFilePath IsNot Nothing Then
                Dim Arr() As String = item.IsFilePath.Split(":"c)
                If CDbl(Arr(0)) = 1.0 Then
                    temp = "是" & Arr(1)
                End If
            End If
            dr("IsFilePath") = temp
            table.Rows.Add(dr)
        Next
        Me.GridView1.DataSource = table

        ' Name is the grid's data key, so RowDeleting and RowEditing can read a field's name by
        ' row index.
        Me.GridView1.DataKeyNames = New String() {"Name"}
        Me.GridView1.DataBind()
    End Sub

    ''' <summary>
    ''' Creates the table only when none exists yet. Its columns match the row keys that
    ''' bindParsingType fills.
    ''' </summary>
    Private Sub CreateDataset()
        If (table Is Nothing) Then
            table = New DataTable()
            table.Columns.Add("Name")
            table.Columns.Add("Description")
            table.Columns.Add("CSType")
            table.Columns.Add("SqlType")
            table.Columns.Add("LuceneType")
            table.Columns.Add("IsNull")
            table.Columns.Add("IsFilePath")
            table.Columns.Add("MatchCatalog")
        End If
    End Sub

    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ' Runs on the first request only. Without ParsingName, the page only writes an alert
        ' script and binds nothing.
        If (Me.Page.IsPostBack) = False Then
            If Request.QueryString("ParsingName") Is Nothing Then
                Response.Write("<script>alert('没有类型名，不能进行管理')</script>")
            Else
                txtParsingName.Text = Request.QueryString("ParsingName").Trim
                Me.txtParsingName.Enabled = False
                bindParsingType()
                bindUrlParsing()
                ' The parser list stays disabled until cbIsFilePath is checked.
                ddlUrlParsing.Enabled = False
                bindCatalog()
            End If
        End If
    End Sub

    ''' <summary>
    ''' 绑定匹配类型
    ''' </summary>
    Private Sub bindCatalog()
        Dim catalogAssembly As List(Of Entity.AutoMatch.CatalogAssemblyBase) = SECaching.ConfigCaching.SearchConfigCaching.GetCatalogAssembly
        Dim item As Entity.AutoMatch.CatalogAssemblyBase
        Dim catalogItem As ListItem
        For Each item In catalogAssembly
            catalogItem = New ListItem
            catalogItem.Text = item.ChineseName
            catalogItem.Value = item.Name
            Me.ddlCatalogs.Items.Add(catalogItem)
        Next
        ' Inserted after the loop at index 0, so "不自动匹配" (value 无) is the first entry.
        Me.ddlCatalogs.Items.Insert(0, New ListItem("不自动匹配", "无"))
    End Sub

    Private Sub bindUrlParsing()
        Dim urlAssembly As Entity.AssemblyConfig.UrlAssemblyBase = SECaching.ConfigCaching.SearchConfigCaching.UrlAssembly()
        If (urlAssembly Is Nothing) Then
            Exit Sub
        End If
        Dim li As ListItem
        ' Cleared first so that calling this again from RowEditing does not duplicate the entries.
        ddlUrlParsing.Items.Clear()
        For Each assembly As Entity.AssemblyConfig.AssemblyItemBase In urlAssembly.Assemblys
            li = New ListItem
            li.Text = assembly.Name
            li.Value = assembly.AssemblyName & "." & assembly.ClassName
            ddlUrlParsing.Items.Add(li)
        Next
        ' A placeholder with an empty value sits at the top of the list.
        li = New ListItem
        li.Text = "URL类型选择"
        li.Value = ""
        ddlUrlParsing.Items.Insert(0, li)
    End Sub

    Protected Sub GridView1_RowDeleting(ByVal sender As Object, ByVal e As System.Web.UI.WebControls.GridViewDeleteEventArgs) Handles GridView1.RowDeleting
        Dim bllParsingType As New BLL.ParsingType
        If txtParsingName.Enabled = False Then
            parsingType = SECaching.ConfigCaching.SearchConfigCaching.ParsingType(txtParsingName.Text.Trim)
        End If
        If Not (parsingType Is Nothing) Then
            Dim fieldName As String = GridView1.DataKeys(e.RowIndex).Value.ToString()
            ' Removes only the first field with the key name. Exit For stops the loop straight
            ' after Remove, because changing a List during For Each makes the next step of the
            ' loop throw.
            For Each field As Entity.Config.FieldBase In parsingType.Fields
                If (field.Name = fieldName) Then
                    parsingType.Fields.Remove(field)
                    Exit For
                End If
            Next
            ' Saves under the query-string name, then rebinds the grid within this same postback.
            bllParsingType.Write(parsingType, Request.QueryString("ParsingName"))
            bindParsingType()
        End If
    End Sub

    Protected Sub cbIsFilePath_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles cbIsFilePath.CheckedChanged
        If cbIsFilePath.Checked Then
            Me.ddlUrlParsing.Enabled = True
        Else
            Me.ddlUrlParsing.Enabled = False
        End If
    End Sub

    ''' <summary>
    ''' Passes the query-string type name to BLL.ParsingType.CreateStore.
    ''' </summary>
    Protected Sub Button1_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles Button1.Click
        Dim bll As New BLL.ParsingType
        bll.CreateStore(Request.QueryString("ParsingName"))
    End Sub

    Protected Sub GridView1_RowEditing(ByVal sender As Object, ByVal e As System.Web.UI.WebControls.GridViewEditEventArgs) Handles GridView1.RowEditing
        If txtParsingName.Enabled = False Then
            parsingType = SECaching.ConfigCaching.SearchConfigCaching.ParsingType(txtParsingName.Text.Trim)
        End If
        If Not (parsingType Is Nothing) Then
            ' FindField reads this name through the shared field, because List.Find's predicate
            ' takes only the item.
            name = GridView1.DataKeys(e.NewEditIndex).Value.ToString()
            Dim f As Entity.Config.FieldBase = parsingType.Fields.Find(AddressOf FindField)
            If (f Is Nothing) Then
                Exit Sub
            Else
                txtName.Text = f.Name
                ' Locked so the key cannot change, since cmdAdd_Click finds the field again by
                ' this text.
                txtName.Enabled = False
                txtDescription.Text = f.Description

                ' A DropDownList throws when more than one item is selected, so the current
                ' selection is cleared first. FindByValue returns Nothing when no item matches,
                ' and setting Selected on it then throws.
                ddlDatabaseType.SelectedItem.Selected = False
                ddlDatabaseType.Items.FindByValue(f.SqlType).Selected = True

                ddlIndexType.SelectedItem.Selected = False
                ddlIndexType.Items.FindByValue(f.LuceneType).Selected = True

                ddlNull.SelectedItem.Selected = False
                If (f.IsNull) Then
                    ddlNull.Items.FindByValue("true").Selected = True
                Else
                    ddlNull.Items.FindByValue("false").Selected = True
                End If

                If f.IsFilePath.Split(":"c)(0) = "1" Then
                    ddlUrlParsing.SelectedItem.Selected = False
                    cbIsFilePath.Checked = True
                    ddlUrlParsing.Enabled = True
                    ' The list is re-filled before the stored parser display text is selected with
                    ' FindByText.
                    bindUrlParsing()
                    ddlUrlParsing.Items.FindByText(f.IsFilePath.Split(":"c)(1)).Selected = True
                End If
                If (Not f.MatchCatalog Is Nothing) Then
                    ddlCatalogs.SelectedItem.Selected = False
                    ddlCatalogs.Items.FindByValue(f.MatchCatalog).Selected = True
                End If
                ' This caption is the only thing cmdAdd_Click checks to choose update instead of
                ' add.
                cmdAdd.Text = "修改"
            End If

        End If
    End Sub

    ''' <summary>
    ''' Predicate for Fields.Find: it matches on the page-level name field, using ordinary string
    ''' equality.
    ''' </summary>
    Private Function FindField(ByVal field As Entity.Config.FieldBase) As Boolean
        If (field.Name = Me.name) Then
            Return True
        End If
        Return False
    End Function
End Class
