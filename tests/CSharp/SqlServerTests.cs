using System.Collections.Generic;
using System.Data;
using System.Data.SqlClient;
using DBUtility;
using Entity.Config;
using SECaching.ConfigCaching;
using Xunit;

/// <summary>
/// The DAL's System.Data.SqlClient calls through the SQL Server stand-in (stubs/SqlServer) to MariaDB; both are
/// started by .ci/run. ResultSqlDAL uses ResultConnString, with Result_SqlTest* tables of its own.
/// </summary>
public class SqlServerTests
{
    public SqlServerTests() { TestConfig.Prepare(); }

    // a parsing type with the given fields, saved as A7 saves it
    static void Write(string name, params string[] fields)
    {
        List<FieldBase> list = new List<FieldBase>();
        foreach (string f in fields) list.Add(new FieldBase(f, f == "Price" ? "int" : "varchar(400)", "System.String", "keyword", true, f, "0:"));
        Assert.True(new BLL.ParsingType().Write(new ParsingTypeBase(list), name));
    }

    static void Result(string sql) { SqlHelper.ExecuteNonQuery(ComponentCaching.ResultConnString, CommandType.Text, sql); }

    // its result table made afresh by CreateStore
    static void Store(string name, params string[] fields)
    {
        Result("drop table if exists Result_" + name);
        Write(name, fields);
        new ResultSqlDAL.ParsingTypeStore().CreateStore(name);
    }

    static string Columns(string table)
    {
        DataSet ds = SqlHelper.ExecuteDataSet(ComponentCaching.ResultConnString, CommandType.Text, "select group_concat(column_name order by ordinal_position) from information_schema.columns where table_schema=database() and table_name=@t", new SqlParameter("@t", table));
        return ds.Tables[0].Rows[0][0].ToString();
    }

    // sys.tables finds the table, sys.columns lists its columns: a new field is added, a dropped one removed.
    [Fact]
    public void CreateStoreOnExistingTableAddsAndDropsColumns()
    {
        Result("drop table if exists Result_SqlTestAlter");
        Result("create table Result_SqlTestAlter (Guid varchar(36) not null, Title varchar(400), Old varchar(400), ChildGuids varchar(370), SourceUrl varchar(800) not null, ID bigint auto_increment unique, Status tinyint not null default 0)");
        Write("SqlTestAlter", "Title", "Price");
        new ResultSqlDAL.ParsingTypeStore().CreateStore("SqlTestAlter");
        Assert.Equal("Guid,Title,ChildGuids,SourceUrl,ID,Status,Price", Columns("Result_SqlTestAlter"));
    }

    // ResultAdd: insert of a parent row, isnull(..)+..+.. merge of a child into it; ReadResult: row_number batch,
    // then the batch is marked read.
    [Fact]
    public void ResultAddMergesChildAndReadResultHandsOutBatchOnce()
    {
        Store("SqlTestRes", "Title", "Price");
        DataTable t = new DataTable();
        foreach (string c in new string[] { "Title", "Price", "Guid", "SourceUrl", "ParentGuid", "Status" }) t.Columns.Add(c);
        t.Rows.Add("书名", "", "p1", "http://127.0.0.1:8081/1.html", "", "0");
        t.Rows.Add("", "12", "c1", "http://127.0.0.1:8081/2.html", "p1", "0");
        t.Rows.Add("", "", "c2", "http://127.0.0.1:8081/3.html", "p1", "0");
        ResultSqlDAL.Result result = new ResultSqlDAL.Result();
        Assert.Equal("", result.ResultAdd(t, "SqlTestRes"));
        DataTable read = result.ReadResult("SqlTestRes");
        Assert.Equal(1, read.Rows.Count);
        Assert.Equal("书名", read.Rows[0]["Title"]);
        Assert.Equal("12", read.Rows[0]["Price"]);
        Assert.Equal("c1,c2,", read.Rows[0]["ChildGuids"]);
        Assert.Equal(1L, (long)read.Rows[0]["ID"]);
        Assert.Null(result.ReadResult("SqlTestRes"));
    }
}
