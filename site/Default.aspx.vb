Imports System.Text
Imports LuceneDAL
Imports Entity
Imports Lucene.Net.Index
Imports SECaching
Imports Lucene.Net.Search

Partial Class Default2
    Inherits System.Web.UI.Page

    ''' <summary>
    ''' PageTitle holds the HTML-encoded Key for the page markup; TotalMessage is the record count
    ''' shown with the results.
    ''' </summary>
    Public PageTitle As String
    Public TotalMessage As Integer
    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        Dim objSearch As DataSearch = New DataSearch()

        ' Both ParsingType and Key are required; otherwise the page renders as declared, with no
        ' search.
        If String.IsNullOrEmpty(Request.QueryString("ParsingType")) Or String.IsNullOrEmpty(Request.QueryString("Key")) Then
            Exit Sub
        End If

        PageTitle = Server.HtmlEncode(Request.QueryString("Key"))
        ' An unknown parsing type also leaves the page without results.
        Dim config As SearchConfig.SearchConfigBase = ConfigCaching.SearchConfigCaching.GetSearchConfig(Request.QueryString("ParsingType"))
        If config Is Nothing Then
            Exit Sub
        End If
        ' A missing or non-numeric PageIndex falls back to page 1.
        If Not Integer.TryParse(Request.QueryString("PageIndex"), objSearch.PageIndex) Then
            objSearch.PageIndex = 1
        End If
        objSearch.PageSize = config.PageSize


        ' One Occur per configured clause, in the same order as config.BooleanClauses; an
        ' unrecognised string leaves its slot at the default value.
        Dim ClauseArr(config.BooleanClauses.Length - 1) As BooleanClause.Occur

        Dim idx As Int16 = 0
        For Each strClause As String In config.BooleanClauses
            ' ToUpper makes the clause names case-insensitive.
            Select Case strClause.ToUpper()
                Case "MUST"
                    ClauseArr(idx) = BooleanClause.Occur.MUST
                Case "MUST_NOT"
                    ClauseArr(idx) = BooleanClause.Occur.MUST_NOT
                Case "SHOULD"
                    ClauseArr(idx) = BooleanClause.Occur.SHOULD
            End Select

            idx = CShort(idx + 1)
        Next
        ' The trimmed query values are searched; the result table is swapped in only when rows
        ' come back, so an empty search keeps tblMessage visible.
        Dim dt As System.Data.DataTable = objSearch.Search(Request.QueryString("ParsingType").Trim(), config.SearchFields, Request.QueryString("Key").Trim(), config.BindFields, ClauseArr)
        If Not dt Is Nothing AndAlso dt.Rows.Count > 0 Then
            TotalMessage = objSearch.RecordCount
            CreatePage(TotalMessage, objSearch.PageCount, CShort(config.PageSize), objSearch.PageIndex)
            dtlArticle.DataSource = dt
            dtlArticle.DataBind()

            tblMessage.Visible = False
            tblResult.Visible = True
        End If
    End Sub
    ''' <summary>
    ''' Builds links for up to 11 pages, five on each side of the current page, clamped to 1 and
    ''' pageCount: page 3 of 20 shows 1–8, and page 18 of 20 shows 13–20.
    ''' </summary>
    Private Sub CreatePage(ByVal total As Integer, ByVal pageCount As Integer, ByVal pageSize As Short, ByVal currentPage As Integer)


        Dim sb As New StringBuilder
        Dim beginPage, endPage, i As Short

        beginPage = CShort((currentPage - 5))
        If beginPage <= 0 Then
            beginPage = 1
        End If

        endPage = CShort((currentPage + 5))
        If endPage > pageCount Then
            endPage = CShort(pageCount)
        End If

        For i = beginPage To endPage
            ' Each link repeats the URL-encoded Key and ParsingType so the next request passes the
            ' checks in Page_Load.
            sb.Append(" <a href=Default.aspx?Key=" & Server.UrlEncode(Request.QueryString("Key").Trim) & "&ParsingType=" & Server.UrlEncode(Request.QueryString("ParsingType").Trim) & "&PageIndex=" & i.ToString & "> ")
            If i = currentPage Then  '当前页码加粗显示
                sb.Append("<b>" & i.ToString & "</b>")
            Else
                sb.Append(i.ToString)
            End If
            sb.Append("</a> &nbsp;")
        Next
        lblPage.Text = sb.ToString
    End Sub
End Class
