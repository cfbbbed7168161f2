' Admin page that creates or edits a search domain: the base record is saved through BLL.Domain,
' and the crawl settings (URL parsing modules, login details, domain filters and the filter flag)
' through BLL.DomainConfig, read back from the SECaching config cache. On the first request,
' Page_Load fills the URL parsing list from the cached assembly list. When a Domain query value is
' given, it also copies the saved record and config into the form and switches the page to edit
' mode. cmdAdd_Click checks the numeric fields and saves the record, and only if that succeeds
' does it rebuild and write the config, then redirect. cmbShow_Click shows or hides the extra
' rows.
Imports System.Data.SqlClient
Imports System.Web.UI.WebControls
Imports SECaching

Public Class SearchAdmin_DomainAdd
    Inherits System.Web.UI.Page

    Protected WithEvents Adminhead1 As Global.SoldaLia.AdminHead
    Protected WithEvents lblTitle As Global.System.Web.UI.WebControls.Label
    Protected WithEvents txtDomain As Global.System.Web.UI.WebControls.TextBox
    Protected WithEvents RequiredFieldValidator1 As Global.System.Web.UI.WebControls.RequiredFieldValidator
    Protected WithEvents RegularExpressionValidator1 As Global.System.Web.UI.WebControls.RegularExpressionValidator
    Protected WithEvents txtName As Global.System.Web.UI.WebControls.TextBox
    Protected WithEvents RequiredFieldValidator2 As Global.System.Web.UI.WebControls.RequiredFieldValidator
    Protected WithEvents txtParentDomain As Global.System.Web.UI.WebControls.TextBox
    Protected WithEvents RequiredFieldValidator3 As Global.System.Web.UI.WebControls.RequiredFieldValidator
    Protected WithEvents ddlStatus As Global.System.Web.UI.WebControls.DropDownList
    Protected WithEvents txtTagName As Global.System.Web.UI.WebControls.TextBox
    Protected WithEvents txtPeriods As Global.System.Web.UI.WebControls.TextBox
    Protected WithEvents ddlIsFill As Global.System.Web.UI.WebControls.DropDownList
    Protected WithEvents txtPR As Global.System.Web.UI.WebControls.TextBox
    Protected WithEvents cblUrlParsing As Global.System.Web.UI.WebControls.CheckBoxList
    Protected WithEvents ddlIsFilter As Global.System.Web.UI.WebControls.DropDownList
    Protected WithEvents txtDomainFilters As Global.System.Web.UI.WebControls.TextBox
    Protected WithEvents cmbShow As Global.System.Web.UI.WebControls.LinkButton
    Protected WithEvents txtLoginUrl As Global.System.Web.UI.WebControls.TextBox
    ''' <summary>
    ''' tr1 to tr4 start hidden and are shown or hidden as a group by cmbShow_Click. Their Visible
    ''' state is kept in view state across postbacks.
    ''' </summary>
    Protected WithEvents tr1 As Global.System.Web.UI.HtmlControls.HtmlTableRow
    Protected WithEvents txtLoginUserID As Global.System.Web.UI.WebControls.TextBox
    Protected WithEvents tr2 As Global.System.Web.UI.HtmlControls.HtmlTableRow
    Protected WithEvents txtLoginPassword As Global.System.Web.UI.WebControls.TextBox
    Protected WithEvents tr3 As Global.System.Web.UI.HtmlControls.HtmlTableRow
    Protected WithEvents txtParame As Global.System.Web.UI.WebControls.TextBox
    Protected WithEvents tr4 As Global.System.Web.UI.HtmlControls.HtmlTableRow
    ''' <summary>
    ''' Its Text doubles as the mode flag: Page_Load sets it to 修改 for an existing domain, and
    ''' cmdAdd_Click reads it to choose where to redirect.
    ''' </summary>
    Protected WithEvents cmdAdd As Global.System.Web.UI.WebControls.Button
    Protected WithEvents Adminfoot1 As Global.SoldaLia.AdminFoot
    Protected WithEvents Form1 As Global.System.Web.UI.HtmlControls.HtmlForm

    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        ' Everything below runs only on the first request. On postbacks the list items, selections
        ' and texts come back from view state, so binding again here would add the URL parsing
        ' items a second time and overwrite what the user typed.
        If Not Page.IsPostBack Then
            Me.tr1.Visible = False
            Me.tr2.Visible = False
            Me.tr3.Visible = False
            Me.tr4.Visible = False
            ' UrlBind must run before the saved config is applied, because the ticks below look
            ' items up by name in the list it builds.
            UrlBind()
            If Request.QueryString("Domain") <> "" Then
                Dim bllDomain As New BLL.Domain()
                Dim domainBase As Entity.DomainBase = bllDomain.Load(Request.QueryString("Domain").Trim())
                If Not domainBase Is Nothing Then
                    Me.txtDomain.Text = domainBase.DomainName
                    ' The domain name is the key for loading the record and for writing the
                    ' config, so it is locked in edit mode.
                    Me.txtDomain.Enabled = False
                    Me.txtPR.Text = domainBase.PR
                    Me.txtName.Text = domainBase.Name
                    Me.txtParentDomain.Text = domainBase.ParentDomain
                    Me.txtTagName.Text = domainBase.TagName
                    Me.txtPeriods.Text = domainBase.Periods
                    Me.ddlStatus.Items.FindByValue(domainBase.Status).Selected = True
                    If (domainBase.IsFillCell) Then
                        Me.ddlIsFill.Items.FindByValue("1").Selected = True
                    Else
                        Me.ddlIsFill.Items.FindByValue("0").Selected = True
                    End If
                    Me.cmdAdd.Text = "修改"
                    lblTitle.Text = "修改域基本信息"

                    Dim config As Entity.Config.DomainConfigBase = SECaching.ConfigCaching.SearchConfigCaching.DomainConfig(domainBase.DomainName)
                    If Not config Is Nothing Then
                        If (Not config.DomainFilters Is Nothing) Then
                            For Each domainFilter As String In config.DomainFilters
                                ' Filters are shown one per line, and cmdAdd_Click splits on the
                                ' same line feed when reading them back.
                                Me.txtDomainFilters.Text &= domainFilter & Chr(10)
                            Next
                        End If
                        Me.txtLoginUrl.Text = config.LoginInfo.LoginUrl
                        Me.txtLoginUserID.Text = config.LoginInfo.UserID
                        Me.txtLoginPassword.Text = config.LoginInfo.Password
                        Me.txtParame.Text = config.LoginInfo.Parame
                        ' The current selection is cleared first because a DropDownList may have
                        ' only one selected item when it renders.
                        Me.ddlIsFilter.SelectedItem.Selected = False
                        If (config.IsFilter) Then
                            Me.ddlIsFilter.Items.FindByValue("1").Selected = True
                        Else
                            Me.ddlIsFilter.Items.FindByValue("0").Selected = True
                        End If
                        ' The default tick on Html is cleared, so only the saved modules are ticked.
                        Me.cblUrlParsing.ClearSelection()
                        For Each UrlParsingBase As Entity.Config.UrlParsingBase In config.UrlParsings
                            If Not Me.cblUrlParsing.Items.FindByText(UrlParsingBase.Name).Selected Then
                                Me.cblUrlParsing.Items.FindByText(UrlParsingBase.Name).Selected = True
                            End If
                        Next
                    End If
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Each cached URL parsing assembly becomes a checkbox whose text is its display name and whose
    ''' value is AssemblyName.ClassName; for example, Parsers and Parsers.HtmlParser give
    ''' Parsers.Parsers.HtmlParser. Html is ticked as the default for a new domain, and nothing is
    ''' added when the cache returns Nothing.
    ''' </summary>
    Private Sub UrlBind()
        '加载所有的地址分析
        Dim urlConfig As Entity.AssemblyConfig.UrlAssemblyBase = SECaching.ConfigCaching.SearchConfigCaching.UrlAssembly()
        If (Not urlConfig Is Nothing) Then
            For Each assemblyItemBase As Entity.AssemblyConfig.AssemblyItemBase In urlConfig.Assemblys
                Dim listItem As New ListItem()
                listItem.Text = assemblyItemBase.Name
                listItem.Value = assemblyItemBase.AssemblyName & "." & assemblyItemBase.ClassName
                Me.cblUrlParsing.Items.Add(listItem)
            Next
            Me.cblUrlParsing.Items.FindByText("Html").Selected = True
        End If
    End Sub


    ''' <summary>
    ''' Builds the domain record from the form and passes it to the same Insert call in both new and
    ''' edit mode. The config is written only when Insert returns True; on False the handler ends
    ''' and the user stays on the page with their entries.
    ''' </summary>
    Protected Sub cmdAdd_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmdAdd.Click
        ' Trimmed values are written back into the text boxes so that the record, the config and
        ' the redirect all use the same text.
        txtDomain.Text = txtDomain.Text.Trim()
        txtName.Text = txtName.Text.Trim()
        Dim bllDomain As New BLL.Domain()
        Dim domainBase As New Entity.DomainBase()
        domainBase.DomainName = Me.txtDomain.Text
        domainBase.Name = Me.txtName.Text
        domainBase.ParentDomain = Me.txtParentDomain.Text
        ' Empty, non-numeric or out-of-range text (outside -32768..32767, PR outside 0..255) gives the
        ' page's alert and nothing is saved.
        Dim periods As Short, pr As Byte
        If Not Short.TryParse(Me.txtPeriods.Text, periods) OrElse Not Byte.TryParse(Me.txtPR.Text, pr) Then
            CShared.OutAlert("周期和PR必须是数字")
            Exit Sub
        End If
        domainBase.Periods = periods
        domainBase.PR = pr
        If (Me.ddlStatus.SelectedValue = "0") Then
            domainBase.Status = 0
        Else
            domainBase.Status = 255
        End If

        domainBase.TagName = Me.txtTagName.Text
        If (Me.ddlIsFill.SelectedValue = "0") Then
            domainBase.IsFillCell = False
        Else
            domainBase.IsFillCell = True
        End If
        domainBase.Status = CType(Me.ddlStatus.SelectedValue, Short)

        If bllDomain.Insert(domainBase) Then
            ' An existing cached config is reused so any fields not set below keep their cached
            ' values; otherwise a fresh one is built.
            Dim config As Entity.Config.DomainConfigBase = SECaching.ConfigCaching.SearchConfigCaching.DomainConfig(domainBase.DomainName)
            If config Is Nothing Then
                config = New Entity.Config.DomainConfigBase()
            End If
            ' The module list is rebuilt from the ticks alone, so unticking a module removes it
            ' from the config.
            config.UrlParsings.Clear()
            For Each listItem As ListItem In Me.cblUrlParsing.Items
                If listItem.Selected Then
                    ' The assembly name is recovered as the text before the first dot of the item
                    ' value; for example, Parsers.Parsers.HtmlParser gives Parsers.
                    config.UrlParsings.Add(New Entity.Config.UrlParsingBase(listItem.Text, listItem.Value.Split("."c)(0), listItem.Value))
                End If
            Next
            config.LoginInfo = New Entity.Config.LoginInfoBase(Me.txtLoginUserID.Text, Me.txtLoginPassword.Text, Me.txtLoginUrl.Text, "", Me.txtParame.Text)
            config.Name = Me.txtName.Text
            config.Domain = Me.txtDomain.Text
            config.ParentDomain = Me.txtParentDomain.Text.Trim()
            Dim listDomainFilters As List(Of String) = New List(Of String)()
            ' Splitting on line feed and then trimming also strips the carriage return of a CR LF
            ' line end, and blank lines are dropped: a.com CR LF CR LF b.com gives a.com and
            ' b.com.
            For Each domainFilter As String In Me.txtDomainFilters.Text.Trim().Split(Chr(10))
                If Not String.IsNullOrEmpty(domainFilter.Trim()) Then
                    listDomainFilters.Add(domainFilter.Trim())
                End If
            Next
            ' The filters and the filter flag are those on the page, so removing all lines clears them.
            config.DomainFilters = listDomainFilters.ToArray()
            ' The selected value 0 or 1 converts to False or True.
            config.IsFilter = Me.ddlIsFilter.SelectedValue
            Dim bllDomainConfig As BLL.DomainConfig = New BLL.DomainConfig()
            ' The config is stored under the trimmed domain name, the same name saved on the
            ' record and later passed to the cache lookup in Page_Load.
            bllDomainConfig.Write(config, Me.txtDomain.Text.Trim())
            ' The button text set in Page_Load survives the postback in view state. It separates
            ' an edit, which returns to the list, from a new domain, which continues to its text
            ' parsing setup.
            If Me.cmdAdd.Text = "修改" Then
                Response.Redirect("DomainList.aspx")
            Else
                Response.Redirect("DomainTextParsingConfig.aspx?Domain=" & Me.txtDomain.Text.Trim())
            End If
        End If
    End Sub

    ''' <summary>
    ''' The visibility of tr1 stands for the state of the whole group, and the link text changes to
    ''' the action the next click will perform (显示 to show, 隐藏 to hide).
    ''' </summary>
    Protected Sub cmbShow_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmbShow.Click
        If (Me.tr1.Visible) Then
            Me.tr1.Visible = False
            Me.tr2.Visible = False
            Me.tr3.Visible = False
            Me.tr4.Visible = False
            Me.cmbShow.Text = "显示"
        Else
            Me.tr1.Visible = True
            Me.tr2.Visible = True
            Me.tr3.Visible = True
            Me.tr4.Visible = True
            Me.cmbShow.Text = "隐藏"
        End If
    End Sub
End Class
