Imports System.Text.RegularExpressions
Imports Xunit

' S1-S4 on the running public site (start.sh: nginx on 127.0.0.1:8080 -> fastcgi-mono-server4).
Public Class PublicSiteTests
    Implements IDisposable
    Private Const Site As String = "http://127.0.0.1:8080/"

    ' The tests' ConfigPath (App.config) gets the site's config folder, so the index service's own code writes the
    ' rows into the index the site searches (its IndexSavePath), under a type of their own: a copy of Article.
    Private Shared ReadOnly Source As String = System.IO.Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "../../../run/config/")

    Public Sub New()
        For Each folder As String In New String() {"ParsingType/", "SearchConfig/"}
            System.IO.File.Copy(Source + folder + "Article.xml", Source + folder + "SiteTest.xml", True)
        Next
        WebHelperTests.PrepareConfig()
    End Sub

    ' The test type leaves nothing in the site.
    Public Sub Dispose() Implements IDisposable.Dispose
        If System.IO.Directory.Exists(SECaching.ConfigCaching.ComponentCaching.IndexSavePath + "SiteTest") Then System.IO.Directory.Delete(SECaching.ConfigCaching.ComponentCaching.IndexSavePath + "SiteTest", True)
        For Each folder As String In New String() {"ParsingType/", "SearchConfig/"}
            System.IO.File.Delete(Source + folder + "SiteTest.xml")
        Next
    End Sub

    ' Article rows as the analysis leaves them; gives back their Guids.
    Private Shared Function Index(ByVal ParamArray titles() As String) As List(Of String)
        Dim table As New DataTable
        For Each c As String In New String() {"Guid", "SourceUrl", "Title", "Content", "Area"}
            table.Columns.Add(c)
        Next
        Dim guids As New List(Of String)
        For Each title As String In titles
            guids.Add(Guid.NewGuid().ToString())
            table.Rows.Add(guids(guids.Count - 1), "http://127.0.0.1:8081/" + guids(guids.Count - 1), title, title + "的内容", "")
        Next
        Assert.Empty(New LuceneDAL.DataIndex().Index(table, "SiteTest"))
        Return guids
    End Function

    ' The page's text, also when the site answers with an error page.
    Private Shared Function Open(ByVal path As String) As String
        Dim client As New System.Net.WebClient
        client.Encoding = System.Text.Encoding.UTF8
        Try
            Return client.DownloadString(Site + path)
        Catch e As System.Net.WebException When e.Response IsNot Nothing
            Return New System.IO.StreamReader(e.Response.GetResponseStream()).ReadToEnd()
        End Try
    End Function

    ' 11 hits: ten on page 1, with the word marked; the pager's link opens page 2 of the same search.
    <Fact>
    Public Sub S1_SearchShowsHighlightedHitsPagesOnAndSaysWhenNothingIsFound()
        Index(Enumerable.Range(1, 11).Select(Function(i) "北京天气" & i).ToArray())
        Dim page As String = Open("Default.aspx?Key=" + Uri.EscapeDataString("天气") + "&ParsingType=SiteTest")
        Assert.Equal(10, Regex.Matches(page, "<a href=""Search_ProductionDetail.aspx").Count)
        Assert.Contains("北京<font color=red>天气</font>", page)
        Dim page2 As String = Regex.Match(page, "<a href=(Default\.aspx\?Key=%e5%a4%a9%e6%b0%94&ParsingType=SiteTest&PageIndex=2)>").Groups(1).Value
        Assert.Contains("<b>2</b>", Open(page2))
        Assert.Contains("没有搜索结果", Open("Default.aspx?Key=" + Uri.EscapeDataString("火星") + "&ParsingType=SiteTest"))
    End Sub

    <Fact>
    Public Sub S2_SnapshotShowsTheHitsStoredFields()
        Dim page As String = Open("Search_ProductionDetail.aspx?Guid=" + Index("上海快照")(0) + "&ParsingType=SiteTest")
        Assert.Contains("<span id=""lblTitle"">标题:上海快照</span>", page)
        Assert.Contains("<span id=""lblContent""><b>内容</b>:上海快照的内容<br></span>", page)
    End Sub

    ' The eleven about2/ pages and Search_Head.aspx: the header's search box, the footer, the about menu where declared.
    <Fact>
    Public Sub S3_InfoPagesOpenWithHeaderMenuAndFooter()
        For Each name As String In New String() {"index", "AboutSOPI", "AboutSOPI2", "AboutSOPI3", "Admin", "Spider", "Web", "analysis", "AboutUs", "BuySOPI", "cOPYRIGHT"}
            Dim page As String = Open("about2/" + name + ".aspx")
            Assert.Contains("<option value=""Article"">", page)
            Assert.Contains("/about2/cOPYRIGHT.aspx", page)
            Assert.Equal(Not " AboutUs BuySOPI cOPYRIGHT ".Contains(" " + name + " "), page.Contains("href=""Spider.aspx"""))
        Next
        Assert.Contains("<option value=""Article"">", Open("Search_Head.aspx"))
    End Sub

    ' IsServer 1: a year-dated .shtml address is served by /Search/ArticleDetail.aspx, a page no part has.
    <Fact>
    Public Sub S4_ShtmlAddressIsRewritten()
        Assert.Contains("/Search/ArticleDetail.aspx", Open("shtml/2013/0924/20780.shtml"))
    End Sub
End Class
