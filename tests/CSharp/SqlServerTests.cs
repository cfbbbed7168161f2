using System;
using System.Collections.Generic;
using System.Data;
using System.Data.SqlClient;
using DBUtility;
using Entity.Config;
using SECaching.ConfigCaching;
using Xunit;

/// <summary>
/// The DAL's System.Data.SqlClient calls through the SQL Server stand-in (stubs/SqlServer) to MariaDB; both are
/// started by .ci/run. SqlHelper's own calls use the database se_test; ResultSqlDAL uses ResultConnString, with
/// Result_SqlTest* tables of its own.
/// </summary>
public class SqlServerTests
{
    const string TestDb = "Data Source=127.0.0.1,14330;Initial Catalog=se_test;User ID=se;Password=se";

    public SqlServerTests() { TestConfig.Prepare(); }

    static int Exec(string sql) { return SqlHelper.ExecuteNonQuery(TestDb, CommandType.Text, sql); }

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

    [Fact]
    public void SqlHelperTextCallsBringBackTypedValues()
    {
        Exec("drop table if exists helper_t");
        Assert.Equal(-1, Exec("create table helper_t (ID bigint auto_increment primary key, Guid varchar(36), Name varchar(50), Status tinyint unsigned, IsFillCell tinyint(1), Lasttime datetime, Price decimal(10,2))"));
        SqlParameter name = new SqlParameter("@Name", SqlDbType.VarChar, 50);
        name.Value = "新闻";
        Assert.Equal(1, SqlHelper.ExecuteNonQuery(TestDb, CommandType.Text, "insert into helper_t (Guid,Name,Status,IsFillCell,Lasttime,Price) values (@Guid,@Name,@Status,@IsFillCell,@Lasttime,@Price)",
            new SqlParameter("@Guid", "0b9f6c1e-0000-4000-8000-000000000001"), name, new SqlParameter("@Status", (byte)2), new SqlParameter("@IsFillCell", true), new SqlParameter("@Lasttime", new DateTime(2024, 5, 6, 7, 8, 9)), new SqlParameter("@Price", 12.5m)));
        Assert.Equal(1L, (long)SqlHelper.ExecuteScalar(TestDb, CommandType.Text, "select max(ID) from helper_t"));
        DataRow row = SqlHelper.ExecuteDataSet(TestDb, CommandType.Text, "select * from helper_t where Status=@Status", new SqlParameter("@Status", 2)).Tables[0].Rows[0];
        Assert.Equal("0b9f6c1e-0000-4000-8000-000000000001", (string)row["Guid"]);
        Assert.Equal("新闻", (string)row["Name"]);
        Assert.True((bool)row["IsFillCell"]);
        Assert.Equal(new DateTime(2024, 5, 6, 7, 8, 9), (DateTime)row["Lasttime"]);
        Assert.Equal(12.5m, (decimal)row["Price"]);
        using (SqlDataReader rd = SqlHelper.ExecuteReader(TestDb, CommandType.Text, "select Status from helper_t"))
        {
            Assert.True(rd.Read());
            Assert.Equal((byte)2, (byte)rd["Status"]);
        }
    }

    // An RPC calls the MariaDB procedure of that name; a name sent without '@' still binds, RETURN_VALUE is 0,
    // a procedure that ran counts as done (callers test result <= 0), and each SELECT is a result set of its own.
    [Fact]
    public void ProcedureCallCountsAsDoneAndReturnsEachResultSet()
    {
        Exec("create or replace procedure p_test_echo(Status tinyint unsigned, Name varchar(20)) begin select Status, Name; select concat(Name, '2') Again; end");
        SqlParameter rv = new SqlParameter("@RETURN_VALUE", SqlDbType.Int, 4);
        rv.Direction = ParameterDirection.ReturnValue;
        Assert.True(SqlHelper.ExecuteNonQuery(TestDb, CommandType.StoredProcedure, "p_test_echo", rv, new SqlParameter("Status", (byte)3), new SqlParameter("@name", "a")) > 0);
        Assert.Equal(0, rv.Value);
        using (SqlDataReader rd = SqlHelper.ExecuteReader(TestDb, CommandType.StoredProcedure, "p_test_echo", new SqlParameter("@Status", (byte)4), new SqlParameter("@Name", "b")))
        {
            Assert.True(rd.Read());
            Assert.Equal((byte)4, (byte)rd["Status"]);
            Assert.Equal("b", (string)rd["Name"]);
            Assert.True(rd.NextResult() && rd.Read());
            Assert.Equal("b2", (string)rd["Again"]);
        }
    }

    [Fact]
    public void FailingStatementRaisesSqlException()
    {
        Assert.Throws<SqlException>(() => Exec("select * from no_such_table"));
    }

    // CREATE TABLE [dbo].[..] IDENTITY / named DEFAULT, then PRIMARY KEY CLUSTERED and two indexes ON [PRIMARY]:
    // each step must return -1 for the next to run.
    [Fact]
    public void CreateStoreMakesResultTableWithKeyAndIndexes()
    {
        Store("SqlTestNew", "Title", "Price");
        Assert.Equal("Guid,Title,Price,ChildGuids,SourceUrl,ID,Status", Columns("Result_SqlTestNew"));
        DataSet keys = SqlHelper.ExecuteDataSet(ComponentCaching.ResultConnString, CommandType.Text, "select index_name from information_schema.statistics where table_schema=database() and table_name='Result_SqlTestNew' and index_name in ('PRIMARY','IX_SqlTestNewID','IX_SqlTestNewStatus')");
        Assert.Equal(3, keys.Tables[0].Rows.Count);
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

    // ReturnStatus puts a row into the match queue (2), ReadMatch takes it with SELECT top, WriteMatch writes it back.
    [Fact]
    public void MatchQueueReadAndWrittenBack()
    {
        Store("SqlTestMatch", "Title");
        DataTable t = new DataTable();
        foreach (string c in new string[] { "Title", "Guid", "SourceUrl", "ParentGuid", "Status" }) t.Columns.Add(c);
        t.Rows.Add("北京", "m1", "http://127.0.0.1:8081/1.html", "", "1");
        ResultSqlDAL.Result result = new ResultSqlDAL.Result();
        result.ResultAdd(t, "SqlTestMatch");
        result.ReturnStatus("SqlTestMatch", new Dictionary<string, int> { { "m1", 2 } });
        Dictionary<string, string> columns = new Dictionary<string, string> { { "Title", "Area" } };
        DataTable match = result.ReadMatch("SqlTestMatch", columns);
        Assert.Equal("北京", match.Rows[0]["Title"]);
        Assert.Equal((byte)2, (byte)match.Rows[0]["Status"]);
        match.Columns.Remove("Title");
        match.Rows[0]["Status"] = 3;
        result.WriteMatch("SqlTestMatch", match);
        Assert.Equal(0, result.ReadMatch("SqlTestMatch", columns).Rows.Count);
    }
}
