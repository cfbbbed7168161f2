Imports Entity.Config
Imports Entity.AssemblyConfig
Imports System.Text.RegularExpressions

Partial Class SearchEngineAdmin_DomainTextParsingConfig
    Inherits System.Web.UI.Page
    ''' <summary>
    ''' Shared match key for the List.Find predicates FieldExists, TextParsingExists and
    ''' GroupExists. Each caller assigns it just before a Find. The same field holds a parsing-type
    ''' name in one lookup and a group name in the next, so after a method returns it holds only
    ''' whatever the last lookup needed.
    ''' </summary>
    Private name As String

    ''' <summary>
    ''' Runs only on the first request, and only when the Domain query value is non-empty. The
    ''' domain is HTML-encoded before display because it comes straight from the query string. On
    ''' postbacks nothing is rebound here, so the grids keep their view-state contents.
    ''' </summary>
    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        If (Not Page.IsPostBack AndAlso Not Request.QueryString("Domain") = "") Then
            lblDomain.Text = Server.HtmlEncode(Request.QueryString("Domain"))
            bindTextParsing()
            rblParsingType.DataSource = WebHelper.WebHelperComponents.ReadParsingType()
            rblParsingType.DataBind()
            bindTextParsing()
        End If
    End Sub

    ''' <summary>
    ''' Predicate that returns True when the field's Name equals the shared name field.
    ''' </summary>
    Private Function FieldExists(ByVal s As FieldBase) As Boolean
        If s.Name = name Then
            Return True
        Else
            Return False
        End If
    End Function

    ''' <summary>
    ''' Setting the Name data key lets GridView1_RowDeleting read the parsing-type name of a clicked
    ''' row back from DataKeys.
    ''' </summary>
    Private Sub bindTextParsing()
        GridView1.DataSource = WebHelper.WebHelperComponents.GetDomainTextParsing(Request.QueryString("Domain"))
        GridView1.DataKeyNames = New String() {"Name"}
        GridView1.DataBind()
    End Sub

    ''' <summary>
    ''' Binds the same domain and type into gdvGroup and gdvGroupLink; the helper's extra False
    ''' argument is the only difference between the two calls. SetGroupValue must run last, because
    ''' it writes into gdvGroupLink's row controls and a DataBind would replace them.
    ''' </summary>
    Private Sub bindGroup()
        gdvGroup.DataSource = WebHelper.WebHelperComponents.GetDomainTextGroup(Request.QueryString("Domain"), rblParsingType.SelectedItem.Text)

        gdvGroup.DataKeyNames = New String() {"Name"}
        gdvGroup.DataBind()

        gdvGroupLink.DataSource = WebHelper.WebHelperComponents.GetDomainTextGroup(Request.QueryString("Domain"), rblParsingType.SelectedItem.Text, False)
        gdvGroupLink.DataKeyNames = New String() {"Name"}
        gdvGroupLink.DataBind()

        SetGroupValue()
    End Sub

    ''' <summary>
    ''' Handles both adding and editing a group, choosing the mode from the button caption. It finds
    ''' or creates the parsing entry for the selected type, settles the primary flag, applies the
    ''' form values, writes the domain config and then rebinds everything.
    ''' </summary>
    Protected Sub cmdGroupAdd_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmdGroupAdd.Click
        Dim domainConfig As Entity.Config.DomainConfigBase = SECaching.ConfigCaching.SearchConfigCaching.DomainConfig(Request.QueryString("Domain"))
        If domainConfig IsNot Nothing Then
            name = rblParsingType.SelectedItem.Text

            ' The parsing entry is created on demand, so a group can be added before any field was
            ' saved. ClassName joins both parts: AssemblyName "A" and ClassName "B" give "A.B".
            Dim textParsing As TextParsingBase = domainConfig.TextParsings.Find(AddressOf TextParsingExists)
            If textParsing Is Nothing Then
                textParsing = New TextParsingBase
                textParsing.Name = rblParsingType.SelectedItem.Text
                Dim assemblyItem As AssemblyItemBase = WebHelper.WebHelperComponents.GetParsingTypeAssembly(rblParsingType.SelectedItem.Text)
                textParsing.AssemblyName = assemblyItem.AssemblyName
                textParsing.ClassName = assemblyItem.AssemblyName + "." + assemblyItem.ClassName
                domainConfig.TextParsings.Add(textParsing)
            End If


            ' Ticking Default clears the first primary group found before this one is flagged.
            ' Leaving it unticked while no group is primary forces the box on, so a parsing type's
            ' first group becomes primary.
            If (ckbDefault.Checked = True) Then
                CancelGroupDefault(textParsing)
            Else
                Dim fieldGroup As Entity.Config.FieldGroupBase = textParsing.FieldGroups.Find(AddressOf FindDefaultGroup)
                If fieldGroup Is Nothing Then
                    ckbDefault.Checked = True
                End If
            End If
            Dim fld As FieldGroupBase

            ' gdvGroup_RowEditing sets this caption after loading a group into the form. The
            ' group's original name is read from ViewState("group") because txtGroupName may
            ' already hold a new name.
            If cmdGroupAdd.Text = "修改组" Then
                name = ViewState("group")
                fld = textParsing.FieldGroups.Find(AddressOf GroupExists)
                If fld IsNot Nothing Then
                    fld.Name = txtGroupName.Text
                    ' Example: "news,blog" becomes {"news","blog"}. An empty box yields a single
                    ' empty string, not an empty array.
                    fld.UrlFilter = (txtUrlFilter.Text.Split(","))

                    fld.IsPrimary = ckbDefault.Checked
                End If
                cmdGroupAdd.Text = "添加组"
            Else
                fld = New Entity.Config.FieldGroupBase
                fld.Name = txtGroupName.Text
                fld.UrlFilter = (txtUrlFilter.Text.Split(","))
                fld.IsPrimary = ckbDefault.Checked

                textParsing.FieldGroups.Add(fld)
            End If

            ' Writes the modified domainConfig under the Domain key, then rebinds the groups and
            ' clears the form for the next entry.
            Dim config As BLL.DomainConfig
            config = New BLL.DomainConfig
            config.Write(domainConfig, Request.QueryString("Domain"))
            bindGroup()
            txtGroupName.Text = ""
            txtUrlFilter.Text = ""
            ckbDefault.Checked = False
        Else
            WebHelper.WebHelperComponents.WriteAlert("未找到采集对象")
        End If
        ' Runs even when the domain was not found. The field grid is rebound and then refilled by
        ' bindFieldValue, because DataBind discards the text typed into its rows.
        gdvField.DataSource = WebHelper.WebHelperComponents.GetParsingType(rblParsingType.SelectedItem.Text)
        gdvField.DataBind()
        bindTextParsing()
        bindFieldValue()
    End Sub

    ''' <summary>
    ''' Clears IsPrimary on the first primary group found; it does nothing when no group is primary.
    ''' </summary>
    Public Sub CancelGroupDefault(ByRef textParsingType As TextParsingBase)
        Dim fieldgroup As Entity.Config.FieldGroupBase = textParsingType.FieldGroups.Find(AddressOf FindDefaultGroup)

        If fieldgroup IsNot Nothing Then
            fieldgroup.IsPrimary = False
        End If
    End Sub


    ''' <summary>
    ''' Builds row HTML: Name "Title", ChineseName "T" and IsNull False give "&lt;font
    ''' color=red&gt;Title&lt;br&gt;T&lt;/font&gt;". When IsNull is True the same text is returned
    ''' without the red wrapper.
    ''' </summary>
    Public Function CreateFieldName(ByVal Name As String, ByVal ChineseName As String, ByVal IsNull As Boolean) As Object
        If IsNull Then
            Return Name + "<br>" + ChineseName
        Else
            Return "<font color=red>" + Name + "<br>" + ChineseName + "</font>"
        End If
    End Function

    ''' <summary>
    ''' Predicate that selects a group whose IsPrimary flag is set.
    ''' </summary>
    Private Function FindDefaultGroup(ByVal group As Entity.Config.FieldGroupBase) As Boolean
        If (group.IsPrimary = True) Then
            Return True
        Else
            Return False
        End If
    End Function

    ''' <summary>
    ''' Predicate that matches a parsing entry by the shared name field; callers set that field to
    ''' the selected type text first.
    ''' </summary>
    Private Function TextParsingExists(ByVal ParsingType As TextParsingBase) As Boolean
        If ParsingType.Name = name Then
            Return True
        Else
            Return False
        End If
    End Function

    ''' <summary>
    ''' Predicate that matches a group by the shared name field; callers reassign that field to a
    ''' group name first.
    ''' </summary>
    Private Function GroupExists(ByVal Group As Entity.Config.FieldGroupBase) As Boolean
        If Group.Name = name Then
            Return True
        Else
            Return False
        End If
    End Function

    ''' <summary>
    ''' The group name comes from the Name data key set in bindGroup. A row that has no saved group
    ''' changes nothing. The field grid is rebound either way, so gdvField_RowDataBound reloads
    ''' every group dropdown.
    ''' </summary>
    Protected Sub gdvGroup_RowDeleting(ByVal sender As Object, ByVal e As System.Web.UI.WebControls.GridViewDeleteEventArgs) Handles gdvGroup.RowDeleting
        Dim config As BLL.DomainConfig = New BLL.DomainConfig
        Dim domainConfig As Entity.Config.DomainConfigBase = SECaching.ConfigCaching.SearchConfigCaching.DomainConfig(Request.QueryString("Domain"))
        If domainConfig IsNot Nothing Then
            name = rblParsingType.SelectedItem.Text
            Dim ParsingType As TextParsingBase = domainConfig.TextParsings.Find(AddressOf TextParsingExists)
            If ParsingType IsNot Nothing Then
                name = gdvGroup.DataKeys(e.RowIndex).Value
                Dim Group As Entity.Config.FieldGroupBase = ParsingType.FieldGroups.Find(AddressOf GroupExists)
                If Group IsNot Nothing Then
                    ParsingType.FieldGroups.Remove(Group)
                    config.Write(domainConfig, Request.QueryString("Domain"))
                    bindGroup()
                End If
            End If
            gdvField.DataSource = WebHelper.WebHelperComponents.GetParsingType(rblParsingType.SelectedItem.Text)
            gdvField.DataBind()
        End If
    End Sub

    ''' <summary>
    ''' Does not set gdvGroup.EditIndex, so the grid stays in view mode. Instead it copies the
    ''' chosen group into the add form. The form is reset first so values from an earlier edit
    ''' cannot carry over.
    ''' </summary>
    Protected Sub gdvGroup_RowEditing(ByVal sender As Object, ByVal e As System.Web.UI.WebControls.GridViewEditEventArgs) Handles gdvGroup.RowEditing
        txtGroupName.Text = ""
        txtUrlFilter.Text = ""
        ckbDefault.Checked = False
        cmdGroupAdd.Text = "添加组"
        Dim domainConfig As Entity.Config.DomainConfigBase = SECaching.ConfigCaching.SearchConfigCaching.DomainConfig(Request.QueryString("Domain"))
        If domainConfig IsNot Nothing Then
            name = rblParsingType.SelectedItem.Text
            Dim ParsingType As TextParsingBase = domainConfig.TextParsings.Find(AddressOf TextParsingExists)
            If ParsingType IsNot Nothing Then
                name = gdvGroup.DataKeys(e.NewEditIndex).Value
                Dim Group As Entity.Config.FieldGroupBase = ParsingType.FieldGroups.Find(AddressOf GroupExists)
                If Group IsNot Nothing Then
                    txtGroupName.Text = Group.Name
                    ViewState("group") = Group.Name
                    If Group.UrlFilter IsNot Nothing Then
                        ' Rejoins the filters with commas, the inverse of the Split in
                        ' cmdGroupAdd_Click: {"a","b"} becomes "a,b".
                        For Each strUrlFilter As String In Group.UrlFilter
                            If txtUrlFilter.Text = String.Empty Then
                                txtUrlFilter.Text = strUrlFilter
                            Else
                                txtUrlFilter.Text = txtUrlFilter.Text + "," + strUrlFilter
                            End If
                        Next
                    End If
                    ckbDefault.Checked = Group.IsPrimary
                    cmdGroupAdd.Text = "修改组"
                Else
                    ' Here name still holds the row key, so this branch and the one below both
                    ' fill in "默认组" even though no saved group exists yet.
                    If gdvGroup.DataKeys(e.NewEditIndex).Value = "默认组" Then
                        txtGroupName.Text = name

                    End If
                End If
            Else
                If gdvGroup.DataKeys(e.NewEditIndex).Value = "默认组" Then
                    txtGroupName.Text = "默认组"
                End If
            End If
        End If
    End Sub
    '///更改类型是执行
    Protected Sub rblParsingType_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles rblParsingType.SelectedIndexChanged
        ' On a type change the group panel is hidden and get mode goes back to its first item. If
        ' the newly bound group grid then has more than one row, the second mode is selected and
        ' the panel shown.
        pnlGroup.Visible = False
        rblGetMode.SelectedItem.Selected = False
        rblGetMode.Items(0).Selected = True
        ChangeParsingType(rblParsingType.SelectedItem.Text)
        If gdvGroup.Rows.Count > 1 Then
            rblGetMode.Items(1).Selected = True
            pnlGroup.Visible = True
        End If
    End Sub

    ''' <summary>
    ''' gdvField must be bound before bindFieldValue, which writes into its rows. Its Name key is
    ''' what cmdSave_Click and bindFieldValue use to match rows to field definitions.
    ''' </summary>
    Private Sub ChangeParsingType(ByVal ParsingName As String)
        pnlFieldConfig.Visible = True
        gdvField.DataSource = WebHelper.WebHelperComponents.GetParsingType(ParsingName)
        gdvField.DataKeyNames = New String() {"Name"}
        gdvField.DataBind()

        lblTextParsing.Text = ParsingName
        bindGroup()
        bindFieldValue()
    End Sub


    ''' <summary>
    ''' Rows without ddlGroupList are skipped. Each data row calls the group helper again, so the
    ''' group list is fetched once per row.
    ''' </summary>
    Protected Sub gdvField_RowDataBound(ByVal sender As Object, ByVal e As System.Web.UI.WebControls.GridViewRowEventArgs) Handles gdvField.RowDataBound
        Dim ddlGroupList As DropDownList = CType(e.Row.FindControl("ddlGroupList"), DropDownList)
        If ddlGroupList Is Nothing Then
            Exit Sub
        End If
        ddlGroupList.DataSource = WebHelper.WebHelperComponents.GetDomainTextGroup(Request.QueryString("Domain"), rblParsingType.SelectedItem.Text)
        ddlGroupList.DataBind()
    End Sub

    ''' <summary>
    ''' Removes the whole parsing entry named by the clicked row's data key, including all of its
    ''' groups, then writes the config.
    ''' </summary>
    Protected Sub GridView1_RowDeleting(ByVal sender As Object, ByVal e As System.Web.UI.WebControls.GridViewDeleteEventArgs) Handles GridView1.RowDeleting
        Dim domainConfig As Entity.Config.DomainConfigBase = SECaching.ConfigCaching.SearchConfigCaching.DomainConfig(Request.QueryString("Domain"))
        If domainConfig IsNot Nothing Then
            name = GridView1.DataKeys(e.RowIndex).Value
            Dim ParsingType As TextParsingBase = domainConfig.TextParsings.Find(AddressOf TextParsingExists)
            If ParsingType IsNot Nothing Then
                Dim config As BLL.DomainConfig = New BLL.DomainConfig
                domainConfig.TextParsings.Remove(ParsingType)
                config.Write(domainConfig, Request.QueryString("Domain"))
                bindTextParsing()
            End If
        End If
    End Sub

    ''' <summary>
    ''' Rebuilds the stored field assignments from the field grid. Every group's TextFields list is
    ''' cleared first, so each save fully replaces earlier assignments rather than merging with
    ''' them.
    ''' </summary>
    Protected Sub cmdSave_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmdSave.Click
        Dim domainConfig As Entity.Config.DomainConfigBase = SECaching.ConfigCaching.SearchConfigCaching.DomainConfig(Request.QueryString("Domain"))
        If Not domainConfig Is Nothing Then
            name = rblParsingType.SelectedItem.Text
            Dim textParsing As TextParsingBase = domainConfig.TextParsings.Find(AddressOf TextParsingExists)
            If textParsing Is Nothing Then
                textParsing = New TextParsingBase
                textParsing.Name = rblParsingType.SelectedItem.Text
                Dim assemblyItem As AssemblyItemBase = WebHelper.WebHelperComponents.GetParsingTypeAssembly(rblParsingType.SelectedItem.Text)
                textParsing.AssemblyName = assemblyItem.AssemblyName
                textParsing.ClassName = assemblyItem.AssemblyName + "." + assemblyItem.ClassName
                domainConfig.TextParsings.Add(textParsing)
            End If

            For Each fieldGroup As FieldGroupBase In textParsing.FieldGroups
                fieldGroup.TextFields.Clear()
            Next

            ' The row count is held in a Short, and the loop runs from 0 to count - 1.
            Dim count As Short = gdvField.Rows.Count
            Dim idx As Short
            Dim ddlGroupList As DropDownList
            For idx = 0 To count - 1
                ddlGroupList = CType(gdvField.Rows(idx).FindControl("ddlGroupList"), DropDownList)
                Dim groupName As String = ddlGroupList.SelectedItem.Text
                name = groupName
                ' The group named by the row's dropdown is reused when it exists. Otherwise it is
                ' created and added, so later rows with the same choice find it.
                Dim fieldGroup As FieldGroupBase = textParsing.FieldGroups.Find(AddressOf GroupExists)
                If fieldGroup Is Nothing Then
                    fieldGroup = New FieldGroupBase
                    fieldGroup.Name = groupName

                    ' A group created here is flagged primary only when its name is exactly "默认组".
                    If groupName = "默认组" Then
                        fieldGroup.IsPrimary = True
                    Else
                        fieldGroup.IsPrimary = False

                    End If

                    textParsing.FieldGroups.Add(fieldGroup)
                End If

                Dim textField As New TextFieldBase
                ' The field definition is looked up by the selected type text plus the row's Name
                ' data key.
                Dim field As FieldBase = WebHelper.WebHelperComponents.FindParsingTypeFieldBase(rblParsingType.SelectedItem.Text, gdvField.DataKeys(idx).Value.ToString())
                textField.Field = field

                textField.Parameters = CType(gdvField.Rows(idx).FindControl("txtParameters"), TextBox).Text
                textField.BeginTag = CType(gdvField.Rows(idx).FindControl("txtBegin"), TextBox).Text
                textField.EndTag = CType(gdvField.Rows(idx).FindControl("txtEnd"), TextBox).Text


                ' A row whose three boxes are all empty is not stored. A non-empty Parameters box
                ' selects Regex whatever the tags hold. Example: Begin "<h1>", End "</h1>" and
                ' empty Parameters give General.
                If (Not textField.BeginTag = String.Empty) Or (Not textField.EndTag = String.Empty) Or (Not textField.Parameters = String.Empty) Then
                    If (Not textField.Parameters = String.Empty) Then
                        textField.MatchMode = MatchModeOption.Regex
                    Else
                        textField.MatchMode = MatchModeOption.General
                    End If
                    fieldGroup.TextFields.Add(textField)
                End If
            Next

            ' Associated fields are rebuilt only when gdvGroup shows more than one row. They are
            ' cleared on every group but re-added only to the primary group, one entry per
            ' gdvGroupLink row.
            If gdvGroup.Rows.Count > 1 Then
                For Each fieldgroup As FieldGroupBase In textParsing.FieldGroups
                    fieldgroup.AssociateFields.Clear()
                Next

                Dim primary As Entity.Config.FieldGroupBase = textParsing.FieldGroups.Find(AddressOf FindDefaultGroup)

                If primary IsNot Nothing Then

                    count = gdvGroupLink.Rows.Count
                    For idx = 0 To count - 1
                        Dim textField As New TextFieldBase
                        textField.Field.Name = gdvGroupLink.DataKeys(idx).Value
                        textField.BeginTag = CType(gdvGroupLink.Rows(idx).FindControl("txtBegin"), TextBox).Text
                        textField.EndTag = CType(gdvGroupLink.Rows(idx).FindControl("txtEnd"), TextBox).Text
                        textField.Parameters = CType(gdvGroupLink.Rows(idx).FindControl("txtParameters"), TextBox).Text
                        ' The dropdown value is converted to the enum numerically, which matches
                        ' SetGroupValue selecting items by CType(MatchMode, String).
                        textField.MatchMode = CType(CType(gdvGroupLink.Rows(idx).FindControl("ddlMatchMode"), DropDownList).SelectedValue, Entity.Config.MatchModeOption)
                        primary.AssociateFields.Add(textField)
                    Next
                End If
            End If

            ' A single write persists all field and association changes made above.
            Dim config As BLL.DomainConfig = New BLL.DomainConfig
            config.Write(domainConfig, Request.QueryString("Domain"))


        End If
    End Sub

    ''' <summary>
    ''' For every stored text field in every group, it scans gdvField for the row whose key equals
    ''' the field name. It fills that row's boxes and selects the group in the row's dropdown. Exit
    ''' For stops at the first matching row, so work grows with groups times fields times rows.
    ''' </summary>
    Sub bindFieldValue()
        Dim domainConfig As Entity.Config.DomainConfigBase = SECaching.ConfigCaching.SearchConfigCaching.DomainConfig(Request.QueryString("Domain"))
        If domainConfig IsNot Nothing Then
            name = rblParsingType.SelectedItem.Text

            Dim textParsing As TextParsingBase = domainConfig.TextParsings.Find(AddressOf TextParsingExists)
            If textParsing IsNot Nothing Then
                For Each fieldgroup As Entity.Config.FieldGroupBase In textParsing.FieldGroups

                    For Each tf As Entity.Config.TextFieldBase In fieldgroup.TextFields
                        Dim count As Short = gdvField.Rows.Count
                        Dim idx As Short
                        For idx = 0 To count - 1

                            If gdvField.DataKeys(idx).Value = tf.Field.Name Then
                                CType(gdvField.Rows(idx).FindControl("txtBegin"), TextBox).Text = tf.BeginTag
                                CType(gdvField.Rows(idx).FindControl("txtEnd"), TextBox).Text = tf.EndTag
                                CType(gdvField.Rows(idx).FindControl("txtParameters"), TextBox).Text = tf.Parameters
                                CType(gdvField.Rows(idx).FindControl("ddlGroupList"), DropDownList).SelectedValue = fieldgroup.Name
                                Exit For
                            End If
                        Next
                    Next

                Next
            End If
        End If
    End Sub

    Protected Sub rblGetMode_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles rblGetMode.SelectedIndexChanged
        ' A selected value of 1 shows the group panel; any other value hides it.
        If rblGetMode.SelectedValue = 1 Then
            pnlGroup.Visible = True
        Else
            pnlGroup.Visible = False
        End If
    End Sub

    ''' <summary>
    ''' The read-side mirror of the association block in cmdSave_Click. It fills gdvGroupLink rows
    ''' from the primary group's AssociateFields, matched by field name. Without Exit For, every row
    ''' with that key is filled.
    ''' </summary>
    Private Sub SetGroupValue()
        Dim domainConfig As Entity.Config.DomainConfigBase = SECaching.ConfigCaching.SearchConfigCaching.DomainConfig(Request.QueryString("Domain"))
        If Not domainConfig Is Nothing Then
            name = rblParsingType.SelectedItem.Text
            Dim textParsing As TextParsingBase = domainConfig.TextParsings.Find(AddressOf TextParsingExists)
            If textParsing IsNot Nothing Then
                Dim primary As Entity.Config.FieldGroupBase = textParsing.FieldGroups.Find(AddressOf FindDefaultGroup)
                If primary IsNot Nothing Then

                    For Each textField As Entity.Config.TextFieldBase In primary.AssociateFields
                        Dim count As Short = gdvGroupLink.Rows.Count
                        Dim idx As Short
                        For idx = 0 To count - 1
                            If gdvGroupLink.DataKeys(idx).Value = textField.Field.Name Then
                                CType(gdvGroupLink.Rows(idx).FindControl("txtBegin"), TextBox).Text = textField.BeginTag
                                CType(gdvGroupLink.Rows(idx).FindControl("txtEnd"), TextBox).Text = textField.EndTag
                                CType(gdvGroupLink.Rows(idx).FindControl("txtParameters"), TextBox).Text = textField.Parameters
                                CType(gdvGroupLink.Rows(idx).FindControl("ddlMatchMode"), DropDownList).Items.FindByValue(CType(textField.MatchMode, String)).Selected = True
                            End If
                        Next
                    Next


                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Caches the raw page in ViewState keyed by the trimmed URL. It downloads again only when the
    ''' URL changed or no HTML is cached. HtmlPreparation is applied to the returned copy on every
    ''' call, not to the cached one.
    ''' </summary>
    Private Function GetHtml() As String
        Dim domainConfig As Entity.Config.DomainConfigBase = SECaching.ConfigCaching.SearchConfigCaching.DomainConfig(Request.QueryString("Domain").Trim)
        Dim Html As String
        If ViewState("url") <> txtUrl.Text.Trim Or String.IsNullOrEmpty(ViewState("html")) Then
            Dim login As SpiderManage.DownloadLogin
            ' When the domain has a UserID, a cookie is requested with "UserID&Password&Parame"
            ' and the login object is passed to the download. Otherwise login stays Nothing.
            If Not domainConfig Is Nothing AndAlso Not String.IsNullOrEmpty(domainConfig.LoginInfo.UserID) Then
                login = New SpiderManage.DownloadLogin
                login.RequestCookie(domainConfig.LoginInfo.LoginUrl, domainConfig.LoginInfo.UserID + "&" + domainConfig.LoginInfo.Password + "&" + domainConfig.LoginInfo.Parame)
            End If
            Dim download As SpiderManage.DownloadHtml = New SpiderManage.DownloadHtml
            Html = download.GetDownload(txtUrl.Text.Trim, "", login)
            ViewState("html") = Html
            ViewState("url") = txtUrl.Text.Trim
        Else
            Html = ViewState("html")
        End If
        Return Components.StringUtility.HtmlPreparation(Html)
    End Function

    '生成表达式
    Protected Sub cmdCreateRule_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmdCreateRule.Click
        ' Generates a pattern for each field row from its Begin and End text, using the cached
        ' page.
        If String.IsNullOrEmpty(txtUrl.Text) Then
            Response.Write("<script>alert('请输入生成表达式的URL')</script>.")
            Return
        End If

        Dim html As String = GetHtml()

        If String.IsNullOrEmpty(html) Then Exit Sub
        Dim count As Short = gdvField.Rows.Count
        Dim idx As Short
        Dim begin As String, [end] As String, pattern As WebHelper.MatchPattern.Pattern
        For idx = 0 To count - 1
            begin = CType(gdvField.Rows(idx).FindControl("txtBegin"), TextBox).Text.Trim
            [end] = CType(gdvField.Rows(idx).FindControl("txtEnd"), TextBox).Text.Trim
            ' Create mode 1 always uses Interborough. Otherwise an empty Begin selects OnlyValue
            ' and any other Begin selects BaseMatch.
            If CType(gdvField.Rows(idx).FindControl("ddlCreateMode"), DropDownList).SelectedValue = 1 Then
                pattern = New WebHelper.MatchPattern.Interborough()
            ElseIf String.IsNullOrEmpty(begin) Then
                pattern = New WebHelper.MatchPattern.OnlyValue
            Else
                pattern = New WebHelper.MatchPattern.BaseMatch
            End If
            Dim parameters As String = pattern.Match(html, begin, [end])
            ' An empty result leaves the row's existing Parameters untouched.
            If Not String.IsNullOrEmpty(parameters) Then
                CType(gdvField.Rows(idx).FindControl("txtParameters"), TextBox).Text = parameters
            End If
        Next

    End Sub

    '测试表达式
    Protected Sub cmdTest_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmdTest.Click
        ' Tests each row's Parameters as a regex against the page and shows the result in that
        ' row's End box.
        If String.IsNullOrEmpty(txtUrl.Text) Then
            Response.Write("<script>alert('请输入生成表达式的URL')</script>.")
            Return
        End If


        Dim html As String = GetHtml()

        If String.IsNullOrEmpty(html) Then Exit Sub
        ' GetHtml has already applied HtmlPreparation, so the pattern runs on text prepared twice.
        html = Components.StringUtility.HtmlPreparation(html)

        Dim count As Short = gdvField.Rows.Count
        Dim idx As Short
        Dim pattern As String, match As Match
        For idx = 0 To count - 1
            pattern = CType(gdvField.Rows(idx).FindControl("txtParameters"), TextBox).Text.Trim

            ' Only the first match is used. Singleline lets "." cross newlines. An empty pattern
            ' succeeds with an empty value group, and an invalid pattern throws an
            ' ArgumentException.
            match = Regex.Match(html, pattern, RegexOptions.IgnoreCase Or RegexOptions.Compiled Or RegexOptions.Singleline)
            If match.Success Then
                ' The named group "value" is formatted and overwrites the End tag text. Nothing is
                ' saved until cmdSave is clicked.
                CType(gdvField.Rows(idx).FindControl("txtEnd"), TextBox).Text = Components.StringUtility.ResultFormat(match.Groups("value").Value)
            End If
        Next

    End Sub

    '清空开始符和结束符
    Protected Sub Button1_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles Button1.Click
        ' Clears Begin and End in every field row but leaves Parameters. Nothing is persisted
        ' until cmdSave is clicked.
        Dim count As Short = gdvField.Rows.Count
        Dim idx As Short
        For idx = 0 To count - 1
            CType(gdvField.Rows(idx).FindControl("txtBegin"), TextBox).Text = ""
            CType(gdvField.Rows(idx).FindControl("txtEnd"), TextBox).Text = ""
        Next
    End Sub
End Class
