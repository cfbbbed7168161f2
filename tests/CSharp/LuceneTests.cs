using System;
using System.Collections.Generic;
using System.Data;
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

    // The index service writes a row; the search page finds it by a Chinese word inside a sentence and marks the word.
    [Fact]
    public void IndexedRowIsFoundByChineseWordWithHighlight()
    {
        string guid = Index("上海天气晴朗", "今天上海的天气很好");
        DataTable found = Search("天气");
        Assert.Equal(1, found.Rows.Count);
        Assert.Equal(guid, found.Rows[0]["Guid"]);
        Assert.Equal("上海<em>天气</em>晴朗", found.Rows[0]["Title"]);
    }

    // A later batch is appended to the type's index (its "segments" file is there), not written over it.
    [Fact]
    public void SecondBatchAppendsToIndex()
    {
        Index("杭州西湖", "西湖风景");
        Index("杭州灵隐寺", "寺庙");
        Assert.Equal(2, Search("杭州").Rows.Count);
    }

    // The snapshot page shows a row's stored fields by its Guid.
    [Fact]
    public void SnapshotReturnsStoredFields()
    {
        string guid = Index("广州美食", "早茶点心");
        Dictionary<string, string> shot = new Snapshot().GetSnapshot("Article", guid);
        Assert.Equal("<b>标题</b>:广州美食", shot["Title"]);
        Assert.Equal("<b>内容</b>:早茶点心", shot["Content"]);
    }

    // AutoMatch files a text under the deepest related catalogue entry whose description holds one of its words.
    [Fact]
    public void LuceneMatchPicksDeepestCatalogEntry()
    {
        Assert.Equal("2=北京", new LuceneMatch().Match("Area", "我在北京工作"));
    }
}
