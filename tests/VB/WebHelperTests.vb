Imports Xunit

Public Class WebHelperTests
    ' Fills ConfigPath of App.config (a temp folder) from the site's config folder (run/config, made by start.sh).
    Friend Shared Function PrepareConfig() As String
        Dim target As String = System.Configuration.ConfigurationManager.AppSettings("ConfigPath")
        Dim source As String = System.IO.Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "../../../run/config/")
        For Each file As String In System.IO.Directory.GetFiles(source, "*", System.IO.SearchOption.AllDirectories)
            Dim copy As String = target + file.Substring(source.Length)
            System.IO.Directory.CreateDirectory(System.IO.Path.GetDirectoryName(copy))
            System.IO.File.Copy(file, copy, True)
        Next
        Return target
    End Function

    ' A rule that gives no value on the sample page (texts missing, or only tags between them) is not handed back.
    <Fact>
    Public Sub RuleGivingNoValueOnTheSampleIsDropped()
        Assert.Equal("", New WebHelper.MatchPattern.BaseMatch().Match("<i>x</i>", "<u>", "</u>"))
        Assert.Equal("", New WebHelper.MatchPattern.BaseMatch().Match("<b><br></b><i>x</i>", "<b>", "</b>"))
    End Sub

    ' Only the value given: the bounds grow tag by tag until the rule's first hit is this value, not an earlier cell.
    <Fact>
    Public Sub OnlyValueWidensBoundsUntilTheRuleHitsTheSample()
        Dim html As String = "<tr><td>名称</td><td>手机</td></tr><tr><td>价格</td><td>120</td></tr>"
        Assert.Equal("<td>价格</td><td>(?<value>.*?)</td>", New WebHelper.MatchPattern.OnlyValue().Match(html, "", "120"))
    End Sub

    ' Interborough: begin and end are the value's own first and last text; the end bound grows past tags inside it.
    <Fact>
    Public Sub InterboroughTakesTheValueAcrossTags()
        Dim html As String = "<div><p>第一段</p><p>第二段</p></div><p>尾</p>"
        Dim rule As String = New WebHelper.MatchPattern.Interborough().Match(html, "第一段", "第二段")
        Assert.Equal("第一段</p><p>第二段", System.Text.RegularExpressions.Regex.Match(html, rule).Groups("value").Value)
    End Sub

    ' A9: catalogue values typed one a line ("-" per level, name=keywords) are stored as a numbered tree and read back.
    <Fact>
    Public Sub CatalogTextIsStoredAsTreeAndReadBack()
        PrepareConfig()
        Dim text As String = "数码=数码 电子" + vbCrLf + "-手机=手机 诺基亚" + vbCrLf + "-电脑" + vbCrLf + "服装"
        WebHelper.Catalog.WriteCatalog("Goods", text)
        Dim items As List(Of Entity.AutoMatch.CatalogBase) = SECaching.ConfigCaching.SearchConfigCaching.GetCatalog("Goods")
        Assert.Equal("3 1 2 01-02 电脑", String.Join(" ", items(2).ID, items(2).ParentID, items(2).Depth, items(2).OrderBy, items(2).Description))
        Assert.Equal("4 0 1 02", String.Join(" ", items(3).ID, items(3).ParentID, items(3).Depth, items(3).OrderBy))
        Assert.Equal(text, WebHelper.Catalog.GetCatalog("Goods"))
    End Sub
End Class
