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

    // A5 adds a domain and saves its edits through the same Insert; A4 lists it by status and deletes it.
    [Fact]
    public void DomainAddedEditedListedByStatusAndDeleted()
    {
        string d = Add(Unique("a5"));
        DomainBase got = domain.Load(d);
        Assert.Equal("Site", got.Name);
        Assert.Equal((byte)3, got.PR);
        Assert.True(got.IsFillCell);
        got.Name = "Edited"; got.Status = 2;
        Assert.True(domain.Insert(got));
        Assert.Equal("Edited", domain.Load(d).Name);
        Assert.Contains(d, Domains(domain.GetDomain(2)));
        Assert.DoesNotContain(d, Domains(domain.GetDomain(0)));
        Assert.Contains(d, Domains(domain.GetDomain(10)));
        Assert.True(domain.Delete(d));
        Assert.Null(domain.Load(d));
    }

    // A1 loads an admin to check its hash; A3 stores a new one.
    [Fact]
    public void AdminLoadedAndPasswordChanged()
    {
        BLL.Admin admin = new BLL.Admin();
        AdminBase a = new AdminBase();
        a.AdminID = "dbtest"; a.Name = "t"; a.ParentID = "admin"; a.Password = Guid.NewGuid().ToString("N");
        admin.Delete("dbtest");
        Assert.True(admin.Add(a));
        Assert.Equal("admin", admin.Load("dbtest").ParentID);
        a.Password = Guid.NewGuid().ToString("N");
        Assert.True(admin.PasswordUpdate(a));
        Assert.Equal(a.Password, admin.Load("dbtest").Password);
        Assert.True(admin.Delete("dbtest"));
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

    // A10: a blocked domain is added, found by keyword and deleted.
    [Fact]
    public void ShieldDomainAddedFoundAndDeleted()
    {
        BLL.ShieldDomain shield = new BLL.ShieldDomain();
        ShieldDomainBase s = new ShieldDomainBase();
        s.Domain = Unique("shield");
        Assert.True(shield.Add(s));
        Assert.Equal(new[] { s.Domain }, Domains(shield.GetDataSet(s.Domain.Substring(0, 15))));
        Assert.True(shield.Delete(s.Domain));
        Assert.Empty(Domains(shield.GetDataSet(s.Domain)));
    }
}
