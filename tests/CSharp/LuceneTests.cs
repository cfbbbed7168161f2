using System;
using System.Data;
using System.Linq;
using AutoMatchManage;
using Lucene.Net.Search;
using LuceneDAL;
using Xunit;

public class LuceneTests
{
    static LuceneTests()
    {
        TestConfig.Prepare();
        string index = SECaching.ConfigCaching.ComponentCaching.IndexSavePath + "Article";
        if (System.IO.Directory.Exists(index)) System.IO.Directory.Delete(index, true);
    }

    // One analysed "Article" row, as the analysis leaves it in Result_Article.
    static string Index(string title, string content)
    {
        DataTable table = new DataTable();
        foreach (string c in new[] { "Guid", "SourceUrl", "Title", "Content", "Area" }) table.Columns.Add(c);
        string guid = Guid.NewGuid().ToString();
        table.Rows.Add(guid, "http://127.0.0.1:8081/" + guid, title, content, "");
        Assert.Empty(new DataIndex().Index(table, "Article"));
        return guid;
    }

    static DataTable Search(string key)
    {
        DataSearch search = new DataSearch();
        search.PageSize = 10;
        search.PageIndex = 1;
        return search.Search("Article", new[] { "Title", "Content" }, key, new[] { "Guid", "Title" },
            new[] { BooleanClause.Occur.SHOULD, BooleanClause.Occur.SHOULD });
    }

    // A later batch is appended to the type's index (its "segments" file is there), not written over it.
    [Fact]
    public void SecondBatchAppendsToIndex()
    {
        Index("杭州西湖", "西湖风景");
        Index("杭州灵隐寺", "寺庙");
        Assert.Equal(2, Search("杭州").Rows.Count);
    }

    // The index files the process holds open or mapped.
    static int Open(string folder)
    {
        System.Diagnostics.ProcessStartInfo ls = new System.Diagnostics.ProcessStartInfo("ls", "-l /proc/" + System.Diagnostics.Process.GetCurrentProcess().Id + "/fd");
        ls.UseShellExecute = false; ls.RedirectStandardOutput = true;
        string fds = System.Diagnostics.Process.Start(ls).StandardOutput.ReadToEnd();
        return fds.Split('\n').Concat(System.IO.File.ReadAllLines("/proc/self/maps")).Count(l => l.Contains(folder));
    }

    // Searches and snapshots close the index they open, so a busy site does not run out of file handles.
    [Fact]
    public void SearchAndSnapshotCloseTheIndex()
    {
        string guid = Index("苏州园林", "园林");
        string folder = System.IO.Path.GetFullPath(SECaching.ConfigCaching.ComponentCaching.IndexSavePath.Replace('\\', '/') + "Article");
        int before = Open(folder);
        for (int i = 0; i < 20; i++)
        {
            Search("园林");
            new Snapshot().GetSnapshot("Article", guid);
        }
        Assert.Equal(before, Open(folder));
    }

    // AutoMatch files a text under the deepest related catalogue entry whose description holds one of its words.
    [Fact]
    public void LuceneMatchPicksDeepestCatalogEntry()
    {
        Assert.Equal("2=北京", new LuceneMatch().Match("Area", "我在北京工作"));
    }
}
