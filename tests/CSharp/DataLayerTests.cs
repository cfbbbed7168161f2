/*
 * Runs the data-layer tests against a private copy of the config folder. TestConfig's static
 * constructor copies config/ from three levels above the test output into testconfig/. It rewrites
 * Component.config so the run directory points at testrun/ and the catalog at se_test. The test
 * classes call TestConfig.Prepare in their constructors, so the copy exists before any test reads
 * configuration.
 */
using System;
using System.IO;
using System.Threading;
using Entity.Config;
using SECaching.ConfigCaching;
using Xunit;

/// <summary>
/// Copies the shipped config/ folder to ConfigPath (App.config: testconfig/ beside the test assembly), once.
/// </summary>
public static class TestConfig
{
    static readonly string Base = AppDomain.CurrentDomain.BaseDirectory + "/";
    public static readonly string Path = Base + "testconfig/";

    static TestConfig()
    {
        // The old copy is deleted first so that no stale files survive. File.Copy below is called
        // without overwrite, so it would throw on a file that already exists.
        if (Directory.Exists(Path)) Directory.Delete(Path, true);
        Copy(Base + "../../../config/", Path);
        File.WriteAllText(Path + "Component.config", File.ReadAllText(Path + "Component.config").Replace("/work/main/run/", Base + "testrun/").Replace("Catalog=searchengine", "Catalog=se_test"));
    }

    /// <summary>
    /// Has no body: calling it only makes the runtime run the static constructor first, if it has
    /// not run yet.
    /// </summary>
    public static void Prepare() { }

    static void Copy(string from, string to)
    {
        Directory.CreateDirectory(to);
        foreach (string f in Directory.GetFiles(from)) File.Copy(f, to + System.IO.Path.GetFileName(f));
        foreach (string d in Directory.GetDirectories(from)) Copy(d + "/", to + System.IO.Path.GetFileName(d) + "/");
    }
}

public class DataLayerTests
{
    public DataLayerTests() { TestConfig.Prepare(); }

    static DomainConfigBase Config(string name)
    {
        DomainConfigBase c = new DomainConfigBase();
        c.Domain = "roundtrip.test";
        c.Name = name;
        c.TextParsings = new System.Collections.Generic.List<TextParsingBase>();
        c.TextParsings.Add(new TextParsingBase("Article", "AnalysisManage", "AnalysisManage.ArticleTextParsing", null, new System.Collections.Generic.List<FieldGroupBase>()));
        return c;
    }

    // A5 saves a domain's config through BLL/DALFactory into XMLDAL; the services read it through SECaching.
    [Fact]
    public void DomainConfigWrittenByAdminIsReadByServices()
    {
        Assert.True(new BLL.DomainConfig().Write(Config("first"), "roundtrip.test"));
        DomainConfigBase read = SearchConfigCaching.DomainConfig("roundtrip.test");
        Assert.Equal("first", read.Name);
        Assert.Equal("AnalysisManage.ArticleTextParsing", read.TextParsings[0].ClassName);
    }

    // The cached copy hangs on the file: saving again drops it, so the next read sees the edit.
    [Fact]
    public void EditedConfigReplacesCachedCopy()
    {
        BLL.DomainConfig bll = new BLL.DomainConfig();
        bll.Write(Config("old"), "edited.test");
        Assert.Equal("old", SearchConfigCaching.DomainConfig("edited.test").Name);
        bll.Write(Config("new"), "edited.test");
        // The read is retried up to 50 times at 100 ms intervals, about 5 s in all, because
        // dropping the cached copy need not happen before the next read.
        for (int i = 0; i < 50 && SearchConfigCaching.DomainConfig("edited.test").Name != "new"; i++) Thread.Sleep(100);
        Assert.Equal("new", SearchConfigCaching.DomainConfig("edited.test").Name);
    }
}
