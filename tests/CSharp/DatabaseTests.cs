using System;
using System.Collections.Generic;
using System.Data;
using System.Linq;
using Entity;
using Xunit;

/// <summary>
/// The project's database (db/schema.sql on MariaDB) through BLL and SQLDAL on the SQL Server stand-in, both started
/// by .ci/run. Each test uses domains of its own.
/// </summary>
public class DatabaseTests
{
    readonly BLL.Domain domain;

    public DatabaseTests() { TestConfig.Prepare(); domain = new BLL.Domain(); }

    static string Unique(string job) { return job + "-" + Guid.NewGuid().ToString("N").Substring(0, 8) + ".test"; }

    // as DomainAdd.aspx fills it
    string Add(string name)
    {
        DomainBase d = new DomainBase();
        d.DomainName = name; d.Name = "Site"; d.ParentDomain = "test"; d.TagName = "t"; d.Periods = 7; d.PR = 3; d.IsFillCell = true;
        Assert.True(domain.Insert(d));
        return name;
    }

    static List<string> Domains(DataSet ds) { return ds.Tables[0].Rows.Cast<DataRow>().Select(r => (string)r["Domain"]).ToList(); }

    // every domain a "load next" hands out until it gives null
    static List<string> Drain(Func<DomainBase> load)
    {
        List<string> all = new List<string>();
        for (DomainBase d = load(); d != null && all.Count < 1000; d = load()) all.Add(d.DomainName);
        return all;
    }

    // V1/V2: a new domain's home page is handed out for download once, then for analysis once; the links found are
    // added, a known one again only with a ParentGuid.
    [Fact]
    public void UrlsHandedOutForDownloadThenAnalysisAndNewLinksAdded()
    {
        string d = Add(Unique("url"));
        BLL.Url url = new BLL.Url();
        DomainBase db = new DomainBase();
        db.DomainName = d;
        UrlBase home = Assert.Single(url.GetDownloadList(db));
        Assert.Equal("http://" + d + "/", home.Url);
        Assert.Equal("Html", home.FileType);
        Assert.Equal(home.Guid + ".Html", home.SavePath);
        Assert.Empty(url.GetDownloadList(db));
        Assert.Empty(url.GetAnalysisList(db));
        home.Domain = d; home.Status = 0; home.ResponseTime = 5;
        Assert.True(url.URLDownloaded(home));
        UrlBase page = Assert.Single(url.GetAnalysisList(db));
        Assert.Equal(home.UrlID, page.UrlID);
        page.Title = "Home"; page.Type = 1;
        Assert.True(url.URLAnalysed(page));
        Assert.Empty(url.GetAnalysisList(db));
        Func<string, string, UrlBase> link = (u, parent) => new UrlBase(d, u, Guid.NewGuid().ToString(), "Html", 1, "A", home.Url, "Home", page.UrlID, "x.htm", "Home", parent, parent == null ? null : "News");
        Assert.True(url.NewUrlInsert(new List<UrlBase> { link(home.Url + "a.htm", null), link(home.Url + "a.htm", null), link(home.Url, null), link(home.Url + "a.htm", page.Guid) }));
        List<UrlBase> next = url.GetDownloadList(db);
        Assert.Equal(new[] { "", page.Guid }, next.Select(u => u.ParentGuid));
        Assert.Equal(new[] { "", "News" }, next.Select(u => u.ParentParsingType));
        Assert.True(domain.Delete(d));
    }

    // V2: links found for a domain whose URL table is gone are not saved; they stay pooled and the save says so.
    [Fact]
    public void FailedSaveOfNewLinksKeepsThemPooled()
    {
        string d = Unique("gone");
        SECaching.Pool.UrlPoolCaching.UrlAdd(d, new UrlBase(d, "http://" + d + "/a.htm", Guid.NewGuid().ToString(), "Html", 1, "A", "", "", null, "a.htm", "A", null, null));
        Assert.False(BLL.Url.NewUrlInsert(d, true));
        Assert.Single(SECaching.Pool.UrlPoolCaching.NewUrlPool(d));
    }

    // V1/V2 domain rounds: download hands a due domain out once, its end makes it due for analysis, which hands it
    // out once; the resets at service start give back what was out; continuous mode makes it due for download again.
    [Fact]
    public void DomainQueuesHandOutOncePerRoundAndReset()
    {
        string d = Add(Unique("queue"));
        Assert.Single(Drain(domain.DownloadLoad), d);
        Assert.DoesNotContain(d, Drain(domain.AnalysisLoad));
        Assert.True(domain.DownloadStatusReset());
        Assert.Contains(d, Drain(domain.DownloadLoad));
        BLL.Domain.DomainLog(d, "spider", "begin");
        BLL.Domain.DomainLog(d, "spider", "end");
        Assert.DoesNotContain(d, Drain(domain.DownloadLoad));
        Assert.Single(Drain(domain.AnalysisLoad), d);
        Assert.True(domain.AnalysisStatusReset());
        Assert.Contains(d, Drain(domain.AnalysisLoad));
        BLL.Domain.DomainLog(d, "analysis", "end");
        Assert.DoesNotContain(d, Drain(domain.AnalysisLoad));
        DomainBase again = new DomainBase();
        again.DomainName = d; again.Status = 0; again.Lasttime = DateTime.Now.AddMonths(-2);
        Assert.True(domain.DownloadStatusChange(again));
        Assert.Contains(d, Drain(domain.DownloadLoad));
        domain.DownloadStatusReset();
        domain.AnalysisStatusReset();
        Assert.True(domain.Delete(d));
    }

    // The status change answers whether a domain row was changed: false for a domain that is not there.
    [Fact]
    public void StatusChangeAnswersWhetherTheDomainIsThere()
    {
        DomainBase d = new DomainBase();
        d.DomainName = Unique("status"); d.Status = 0; d.Lasttime = DateTime.Now;
        Assert.False(domain.DownloadStatusChange(d));
        Add(d.DomainName);
        Assert.True(domain.DownloadStatusChange(d));
        Assert.True(domain.Delete(d.DomainName));
    }

    // V1: a domain whose downloads keep failing is marked bad (4): listed under 4, no longer handed out.
    [Fact]
    public void DomainErrorMarksDomainBad()
    {
        string d = Add(Unique("bad"));
        Assert.True(domain.DomainError(d));
        Assert.Equal((byte)4, domain.Load(d).Status);
        Assert.Contains(d, Domains(domain.GetDomain(4)));
        Assert.DoesNotContain(d, Drain(domain.DownloadLoad));
        domain.DownloadStatusReset();
        Assert.True(domain.Delete(d));
    }
}
