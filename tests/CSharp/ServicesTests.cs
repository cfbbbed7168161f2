using System;
using System.Collections.Generic;
using System.Data;
using System.Data.SqlClient;
using System.Diagnostics;
using System.IO;
using Entity;
using Entity.Config;
using SECaching.ConfigCaching;
using Xunit;

/// <summary>
/// The background services (V1-V5) through their own code, on the local site tests/site served at 127.0.0.1:8081
/// (started by .ci/run), with the domain added through BLL as the admin pages add it.
/// </summary>
public class ServicesTests
{
    const string Site = "127.0.0.1:8081";

    public ServicesTests() { TestConfig.Prepare(); }

    static TextFieldBase Rule(string field, string begin, string end)
    {
        TextFieldBase t = new TextFieldBase(SearchConfigCaching.ParsingType("Article").Fields.Find(f => f.Name == field), begin, end, null);
        t.MatchMode = MatchModeOption.General;
        return t;
    }

    // A5/A6 as the admin pages leave them: the domain row with its first URL, its URL parsers and its article rules.
    static DomainConfigBase AddSite()
    {
        BLL.Domain bll = new BLL.Domain();
        bll.Delete(Site);
        DomainBase d = new DomainBase();
        d.DomainName = Site; d.Name = "城市新闻网"; d.ParentDomain = ""; d.TagName = ""; d.Periods = 1;
        Assert.True(bll.Insert(d));
        DomainConfigBase c = new DomainConfigBase();
        c.Domain = Site; c.Name = d.Name; c.ParentDomain = "";
        c.UrlParsings.Add(new UrlParsingBase("Html", "AnalysisManage", "AnalysisManage.HtmlUrlParsing"));
        c.UrlParsings.Add(new UrlParsingBase("Photo", "AnalysisManage", "AnalysisManage.PhotoUrlParsing"));
        FieldGroupBase g = new FieldGroupBase();
        g.Name = "正文"; g.IsPrimary = true; g.UrlFilter = new[] { "news/" };
        g.TextFields.Add(Rule("Title", "<h1 class=\"title\">", "</h1>"));
        g.TextFields.Add(Rule("Content", "<div class=\"content\">", "</div>"));
        g.TextFields.Add(Rule("Area", "<span class=\"area\">", "</span>"));
        c.TextParsings.Add(new TextParsingBase("Article", "AnalysisManage", "AnalysisManage.ArticleTextParsing", null, new List<FieldGroupBase> { g }));
        new BLL.DomainConfig().Write(c, Site);
        new BLL.ParsingType().CreateStore("Article");
        new BLL.ParsingType().CreateStore("Photo");
        return c;
    }

    static void Spider(DomainConfigBase c)
    {
        SpiderManage.DownloadMain spider = new SpiderManage.DownloadMain();
        spider.DomainLog(Site, "begin");
        spider.StartDomainThread(c);
        spider.DomainLog(Site, "end");
    }

    static void Analyse(DomainConfigBase c)
    {
        AnalysisManage.AnalysisMain analysis = new AnalysisManage.AnalysisMain();
        analysis.DomainLog(Site, "begin");
        analysis.StartDomainThread(c);
        analysis.ResultAdd(Site);
        analysis.DomainLog(Site, "end");
    }

    static object Column(string sql, string value)
    {
        return DBUtility.SqlHelper.ExecuteScalar(ComponentCaching.ResultConnString, CommandType.Text, sql, new SqlParameter("@v", value));
    }

    // An analysed article row as the analysis buffers it, saved through BLL.Result.
    static string SaveArticle(string title, string area, int status)
    {
        string guid = Guid.NewGuid().ToString();
        DataRow row = SECaching.Pool.ParsingResultCache.GetRow("Article");
        row["Guid"] = guid; row["SourceUrl"] = "http://" + Site + "/news/" + guid + ".html";
        row["Title"] = title; row["Content"] = title; row["Area"] = area; row["Status"] = status;
        SECaching.Pool.ParsingResultCache.ResultAdd(row, "Article");
        BLL.Result.ResultAdd(true);
        return guid;
    }

    // V1: the spider takes the domain's first URL and saves the page under DownLoadSavePath.
    [Fact]
    public void SpiderSavesTheHomePage()
    {
        Spider(AddSite());
        string[] pages = Directory.GetFiles(ComponentCaching.DownLoadSavePath.TrimEnd('\\') + "/" + Site + "/Html", "*.Html");
        Assert.Contains(pages, p => File.ReadAllText(p).Contains("城市新闻"));
    }

    // V1 on a domain with a login: the login form is posted first and its cookie goes with each download
    // (tests/site's member.html answers only with that cookie).
    [Fact]
    public void SpiderLogsInFirstAndDownloadsWithTheCookie()
    {
        DomainConfigBase c = AddSite();
        c.LoginInfo = new LoginInfoBase("uid=u1", "pwd=p1", "http://" + Site + "/login");
        string guid = Guid.NewGuid().ToString();
        new BLL.Url().NewUrlInsert(new List<UrlBase> { new UrlBase(Site, "http://" + Site + "/member.html", guid, "Html", 1, "", "", "", null, guid + ".Html", "", null, null) });
        Spider(c);
        Assert.Contains("会员专区", File.ReadAllText(ComponentCaching.DownLoadSavePath.TrimEnd('\\') + "/" + Site + "/Html/" + guid + ".Html"));
    }

    // V2: the analysis adds the page's links as new URLs; after they are fetched, their articles become rows
    // waiting for auto-match (the Area field has a catalogue) and the image gets a thumbnail.
    [Fact]
    public void AnalysisAddsLinksRowsAndThumbnail()
    {
        DomainConfigBase c = AddSite();
        Column("delete from Result_Article where SourceUrl like @v", "http://" + Site + "/%");
        Spider(c); Analyse(c); Spider(c); Analyse(c);
        Assert.Equal("北京春季花展开幕", Column("select Title from Result_Article where SourceUrl=@v", "http://" + Site + "/news/beijing.html"));
        Assert.Equal((byte)2, Column("select Status from Result_Article where SourceUrl=@v", "http://" + Site + "/news/beijing.html"));
        Assert.NotEmpty(Directory.GetFiles(ComponentCaching.PhotoTargetPath + "Small/images", "*.jpg"));
    }

    // V2: an image under the size minimum without a parent page is marked failed and is not stored.
    [Fact]
    public void PhotoBelowMinimumIsNotStored()
    {
        DomainConfigBase c = new DomainConfigBase();
        c.Domain = "small.test";
        string name = Guid.NewGuid().ToString("N") + ".jpg";
        string folder = ComponentCaching.DownLoadSavePath.TrimEnd('\\') + "/small.test/Photo";
        Directory.CreateDirectory(folder);
        using (System.Drawing.Bitmap b = new System.Drawing.Bitmap(20, 20)) b.Save(folder + "/" + name, System.Drawing.Imaging.ImageFormat.Jpeg);
        UrlBase u = new UrlBase("small.test", "http://small.test/" + name, Guid.NewGuid().ToString(), "Photo", 1, "", "", "", null, name, "", null, null);
        Assert.False(AnalysisManage.AnalyseFactory.GetAnalyzer("Photo").Analyzing(u, c));
        Assert.Equal((byte)Entity.Enum.URLStatus.Fail, u.Type);
        Assert.False(File.Exists(ComponentCaching.PhotoTargetPath + "Original/" + name));
    }

    // V4: auto-match files the row's Area under its catalogue entry and hands the row on to the index (status 0).
    [Fact]
    public void AutoMatchFilesAreaUnderCatalogue()
    {
        string guid = SaveArticle("花展", "北京朝阳区", 2);
        new AutoMatchManage.AutoMatchMain().ManageMain();
        Assert.Equal("2=北京", Column("select Area from Result_Article where Guid=@v", guid));
        Assert.Equal((byte)0, Column("select Status from Result_Article where Guid=@v", guid));
    }

    // V2 saves a batch in which a child row comes before a new parent row: the child fills its parent and the new
    // parent row is inserted.
    [Fact]
    public void ChildRowBeforeParentRowBothSaved()
    {
        string parent = SaveArticle("庙会", "", 0), other = Guid.NewGuid().ToString();
        foreach (string[] r in new[] { new[] { Guid.NewGuid().ToString(), parent }, new[] { other, "" } })
        {
            DataRow row = SECaching.Pool.ParsingResultCache.GetRow("Article");
            row["Guid"] = r[0]; row["ParentGuid"] = r[1]; row["SourceUrl"] = "http://" + Site + "/news/" + r[0] + ".html";
            row["Title"] = "灯会"; row["Content"] = "灯会"; row["Area"] = ""; row["Status"] = 0;
            SECaching.Pool.ParsingResultCache.ResultAdd(row, "Article");
        }
        BLL.Result.ResultAdd(true);
        Assert.Equal("灯会", Column("select Title from Result_Article where Guid=@v", parent));
        Assert.Equal("灯会", Column("select Title from Result_Article where Guid=@v", other));
    }

    // V3: the index service indexes new rows of each parsing type and marks them indexed (1).
    [Fact]
    public void IndexServiceMarksRowsIndexed()
    {
        string guid = SaveArticle("美食节开幕", "", 0);
        new IndexManage.IndexMain().ManageMain();
        Assert.Equal((byte)1, Column("select Status from Result_Article where Guid=@v", guid));
        Assert.True(File.Exists(ComponentCaching.IndexSavePath + "Article/segments"));
    }

    // V5: the host starts the four services and stops them cleanly on SIGTERM.
    [Fact]
    public void HostStopsCleanlyOnSigterm()
    {
        string dir = AppDomain.CurrentDomain.BaseDirectory + "/";
        File.Copy(dir + "CSharp.Tests.dll.config", dir + "ServicesHost.exe.config", true);
        ProcessStartInfo start = new ProcessStartInfo("mono", "ServicesHost.exe");
        start.WorkingDirectory = dir; start.UseShellExecute = false; start.RedirectStandardOutput = true; start.RedirectStandardInput = true;
        Process host = Process.Start(start);
        Assert.Equal("services started", host.StandardOutput.ReadLine());
        Process.Start("kill", "-TERM " + host.Id).WaitForExit();
        Assert.True(host.WaitForExit(120000));
        Assert.Equal("services stopped", host.StandardOutput.ReadLine());
        Assert.Equal(0, host.ExitCode);
    }

    // Links are resolved against the page; anchors, mail and e-mail-like links are dropped.
    [Fact]
    public void LinksResolvedAgainstPageAndMailDropped()
    {
        string url = "../index.html", domain = "";
        AnalysisManage.UrlParsing.GetPath("http://" + Site + "/news/a.html", ref url, ref domain);
        Assert.Equal("http://" + Site + "/index.html", url);
        url = "mailto:editor@example.com";
        AnalysisManage.UrlParsing.GetPath("http://" + Site + "/", ref url, ref domain);
        Assert.Equal("", url);
        url = "http://[bad/";
        Components.UrlParsing.GetPath("http://" + Site + "/", ref url, ref domain);
        Assert.Equal("", url);
    }

    // Without IsFilter the domain filters are the list of links to keep.
    [Fact]
    public void DomainFiltersKeepOnlyMatchingLinks()
    {
        DomainConfigBase c = new DomainConfigBase();
        c.Domain = "filter.test"; c.DomainFilters = new[] { "news/" }; c.IsFilter = false;
        UrlBase page = new UrlBase();
        page.Url = "http://filter.test/"; page.Domain = "filter.test";
        AnalysisManage.HtmlUrlParsing parse = new AnalysisManage.HtmlUrlParsing(page, "Html", "<a href=\"news/1.html\">新闻</a><a href=\"about.html\">关于</a>");
        parse._DomainConfig = c;
        parse.ParsingUrl();
        Assert.Equal(new[] { "http://filter.test/news/1.html" }, SECaching.Pool.UrlPoolCaching.NewUrlPool("filter.test").ConvertAll(u => u.Url));
    }

    // Replace mode puts the matched text into the field's template.
    [Fact]
    public void ReplaceMatchFillsTemplate()
    {
        TextFieldBase f = new TextFieldBase(new FieldBase(), "<b>", "</b>", "价格:$<value>元");
        string html = "<b>12</b>";
        object result = null;
        Assert.True(new AnalysisManage.FieldMatch.ReplaceMatch(f).Match(ref html, ref result));
        Assert.Equal("价格:12元", result);
    }

    // A rule that finds nothing fails the row unless the field may be empty.
    [Fact]
    public void EmptyMatchFailsUnlessFieldMayBeEmpty()
    {
        TextFieldBase f = new TextFieldBase(new FieldBase(), "<i>", "</i>", null);
        string html = "<b>x</b>";
        object result = null;
        Assert.False(new AnalysisManage.FieldMatch.GeneralMatch(f).Match(ref html, ref result));
        f.Field.IsNull = true;
        Assert.True(new AnalysisManage.FieldMatch.GeneralMatch(f).Match(ref html, ref result));
    }

    // The columns of an "Article" batch as the index service reads it from Result_Article.
    static DataTable ArticleTable()
    {
        DataTable t = new DataTable();
        foreach (string c in new[] { "Guid", "SourceUrl", "Title", "Content", "Area" }) t.Columns.Add(c);
        return t;
    }

    // The index gives a row whose required field is empty status 5 and leaves indexed rows out of its answer.
    [Fact]
    public void IndexGivesStatus5ToRowMissingRequiredField()
    {
        DataTable t = ArticleTable();
        t.Rows.Add("ok", "http://" + Site + "/ok", "郁金香", "花卉", "");
        t.Rows.Add("bad", "http://" + Site + "/bad", "牡丹", "", "");
        Assert.Equal(new Dictionary<string, int> { { "bad", 5 } }, new LuceneDAL.DataIndex().Index(t, "Article"));
    }

    // A batch that fails part way (here two rows of one Guid) still closes the index, so the next batch is written.
    [Fact]
    public void IndexFailingPartWayLeavesIndexWritable()
    {
        DataTable t = ArticleTable();
        t.Rows.Add("twice", "http://" + Site + "/a", "牡丹", "", "");
        t.Rows.Add("twice", "http://" + Site + "/b", "牡丹", "", "");
        Assert.Null(new LuceneDAL.DataIndex().Index(t, "Article"));
        t.Rows.Clear();
        t.Rows.Add("bad", "http://" + Site + "/bad", "牡丹", "", "");
        Assert.NotNull(new LuceneDAL.DataIndex().Index(t, "Article"));
    }
}
