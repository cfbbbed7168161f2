/*
 * Reads and writes rows of the per-type Result_ tables over the result connection string.
 * ResultAdd inserts rows that have no ParentGuid. For a row with a ParentGuid it updates the
 * parent row instead and appends the child's Guid to ChildGuids. ReadResult hands out a batch of
 * rows with Status 0 and marks them 1, and ReturnStatus sets chosen rows to given Status values.
 * ReadMatch fetches up to 200 rows with Status 2, and WriteMatch writes changed columns back by
 * Guid. The table layout comes from ParsingTypeStore and the field list from the configuration
 * cache.
 */
using System;
using System.Collections.Generic;
using System.Text;
using System.Data.SqlClient;
using System.Data;
using System.Reflection;

namespace ResultSqlDAL
{
    /// <summary>
    /// 类名：Result
    /// 描述：结果存储SQLSERVER数据库访问类
    /// </summary>
    public class Result:IDAL.IResult
    {
        /// <summary>
        /// 读取待解析的结果数据
        /// </summary>
        /// <param name="FilePath">保存文件路径</param>
        /// <param name="ParsingType">解析类型</param>
        /// <returns>成功返回DataTable，失败返回null</returns>
        public DataTable ReadResult(string FilePath, string ParsingType)
        {
            return null;
        }
        /// <summary>
        /// 读取待解析的结果数据
        /// </summary>
        /// <param name="ParsingType">解析类型</param>
        /// <returns>成功返回DataTable，失败返回null</returns>
        public DataTable ReadResult(string ParsingType)
        {
            long MaxID;
            //判断结果保存的目标表是否存在
            object obj = DBUtility.SqlHelper.ExecuteScalar(SECaching.ConfigCaching.ComponentCaching.ResultConnString, CommandType.Text, "select * from sys.tables where name=@Name", new SqlParameter("@Name", "Result_" + ParsingType));
            if (obj == null)
            {
                Components.MessageLog.WriteLog("结果存储表：Result_" + ParsingType + "不存在，请先创建表。", MethodBase.GetCurrentMethod().DeclaringType.ToString() + ":" + MethodBase.GetCurrentMethod().Name);
                return null;
            }
            //出队列索引数据 
            obj = DBUtility.SqlHelper.ExecuteScalar(SECaching.ConfigCaching.ComponentCaching.ResultConnString, CommandType.Text, "select max(id) from (select row_number() over(order by id )rowNum,* from Result_" + ParsingType + " where Status=0) " + ParsingType + " where rowNum<=" + SECaching.ConfigCaching.ComponentCaching.IndexRowNum.ToString());
            if (obj == null)
            {
                return null;
            }
            // max over no rows gives SQL NULL, which comes back as DBNull whose ToString is empty,
            // so an empty queue returns null here.
            if (String.IsNullOrEmpty(obj.ToString()))
            {
                return null;
            }
            //用排序ID取数据
            MaxID = (long)obj;
            DataSet ds;
            // Reading before the update returns the rows with Status still 0; the update then
            // moves the same range to 1 so the next call skips them. In the example above, IDs 5,
            // 8 and 9 are returned and marked.
            ds = DBUtility.SqlHelper.ExecuteDataSet(SECaching.ConfigCaching.ComponentCaching.ResultConnString, CommandType.Text, "select * from Result_" + ParsingType + " where status=0 and id<=" + MaxID.ToString());
            DBUtility.SqlHelper.ExecuteNonQuery(SECaching.ConfigCaching.ComponentCaching.ResultConnString, CommandType.Text, "update Result_" + ParsingType + " set Status=1 where Status=0 and ID<=" + MaxID.ToString());
            if (ds == null)
            {
                return null;
            }
            return ds.Tables[0];
        }
        /// <summary>
        /// 添加待解析的数据
        /// </summary>
        /// <param name="Table">数据集</param>
        /// <param name="ParsingType">解析类型</param>
        /// <returns>成功返回string.Empty ，失败返回具体信息</returns>
        public string ResultAdd(DataTable Table, string ParsingType)
        {
            
            try
            {
                string SQL;
                int i;
                // The insert text is built once per call and reused for every top-level row; its
                // parameter names are the configured fields plus Guid, SourceUrl and Status.
                SQL =CreateInsertSQL(ParsingType);
                foreach( DataRow Row in Table.Rows)
                {
                    if (String.IsNullOrEmpty(Convert.ToString(Row["ParentGuid"])))
                    {
                        // One slot fewer than the column count because ParentGuid is not bound for
                        // the insert; the table's other columns must cover every name
                        // CreateInsertSQL emits.
                        SqlParameter[] Ps = new SqlParameter[Table.Columns.Count-1];
                        i = 0;
                        foreach (DataColumn Col in Table.Columns)
                        {
                            //添加Parameter的方法中没有ParentGuid方法
                            
                            if (Col.ColumnName.ToLower() != "parentguid")
                            {
                                if (Row[Col.ColumnName] == null)
                                {
                                    Ps[i]=new SqlParameter("@" + Col.ColumnName, DBNull.Value);
                                }
                                else
                                {
                                    Ps[i]=new SqlParameter("@" + Col.ColumnName, Row[Col.ColumnName]);
                                }
                                i = i + 1;
                            }          
                        }
                        DBUtility.SqlHelper.ExecuteNonQuery(SECaching.ConfigCaching.ComponentCaching.ResultConnString, CommandType.Text, SQL, Ps);
                    }
                    else
                    {
                        List<string> Parameters=new List<string>();
                        // The update text has its own variable, so a later parent row still gets
                        // the insert.
                        string UpdateSQL = CreateUpdateSQL(Row, ParsingType, ref Parameters);
                        // The extra slot holds @Guid, which the update text uses for the
                        // ChildGuids append but which CreateUpdateSQL does not list.
                        SqlParameter[] Ps=new SqlParameter[Parameters.Count+1];
                        for (i = 0; i < Parameters.Count; i++)
                        {
                            Ps[i] = new SqlParameter("@" + Parameters[i], Row[Parameters[i]]);
                        }
                        Ps[Parameters.Count] = new SqlParameter("@Guid", Row["Guid"]);
                        DBUtility.SqlHelper.ExecuteNonQuery(SECaching.ConfigCaching.ComponentCaching.ResultConnString, CommandType.Text, UpdateSQL, Ps);
                    }
                }
                return string.Empty;
            }
            catch (Exception ex)
            {
                Components.MessageLog.WriteLog(ex, MethodBase.GetCurrentMethod().DeclaringType.ToString() + ":" + MethodBase.GetCurrentMethod().Name);
                return string.Empty;
            }
        }
        /// <summary>
        /// 拼接Insert语句
        /// </summary>
        /// <param name="ParsingType"></param>
        /// <returns></returns>
        private string  CreateInsertSQL(string ParsingType)
        {
            StringBuilder sql = new StringBuilder();
            StringBuilder value = new StringBuilder();
            // Example: fields Title and Price give insert into
            // [Result_News]([Title],[Price],Guid,SourceUrl,Status)values(@Title,@Price,@Guid,@SourceUrl,@Status).
            // ID is filled by identity and ChildGuids is left null.
            sql.Append("insert into [Result_" + ParsingType + "](");
            Entity.Config.ParsingTypeBase Pt = SECaching.ConfigCaching.SearchConfigCaching.ParsingType(ParsingType);
            foreach (Entity.Config.FieldBase Fb in Pt.Fields)
            {
                sql.Append("[" + Fb.Name + "],");
                value.Append("@"+Fb.Name + ",");
            }
            sql.Append("Guid,SourceUrl,Status)");
            value.Append("@Guid,@SourceUrl,@Status)");
            sql.Append("values(" + value.ToString());
            return sql.ToString();
        }
        /// <summary>
        /// 拼接Update语句
        /// </summary>
        /// <param name="Row"></param>
        /// <param name="ParsingType"></param>
        /// <returns></returns>
        private string  CreateUpdateSQL(DataRow Row, string ParsingType,ref List<string> Parameters)
        {
            StringBuilder sb = new StringBuilder();
            // Example: a child row with Title set and Price empty gives UPDATE  Result_News SET
            // Title=@Title,ChildGuids=isnull(ChildGuids,'')+@Guid+',',Status=@Status WHERE
            // Guid=@ParentGuid. ChildGuids therefore grows as a comma-terminated list such as
            // a,b,.
            sb.Append("UPDATE  Result_" + ParsingType + " SET ");
            Entity.Config.ParsingTypeBase Pt = SECaching.ConfigCaching.SearchConfigCaching.ParsingType(ParsingType);
            foreach (Entity.Config.FieldBase Fb in Pt.Fields)
            {
                // Only fields with a non-empty value are set; DBNull prints as empty, so missing
                // values in a child row leave the parent's existing values untouched.
                if (Row[Fb.Name] != null && !string.IsNullOrEmpty(Row[Fb.Name].ToString()))
                {
                    sb.Append(Fb.Name + "=@" + Fb.Name+",");
                    Parameters.Add(Fb.Name);
                }
            }
            //ChildGuids用追加方式，因为属于子信息可以采用
            sb.Append("ChildGuids=isnull(ChildGuids,'')+@Guid+',',Status=@Status WHERE Guid=@ParentGuid");
            // ParentGuid and Status are listed so the caller binds them from the row alongside the
            // set fields.
            Parameters.Add("ParentGuid");
            Parameters.Add("Status");
            return sb.ToString();
        }
        /// <summary>
        /// 回退status
        /// </summary>
        /// <param name="ParsingType">解析类型</param>
        /// <param name="StatusList">需要回退的guid和status</param>
        public void ReturnStatus(string ParsingType, Dictionary<string, int> StatusList)
        {
            // Null or empty input does nothing.
            if (StatusList == null)
            {
                return;
            }
            if (StatusList.Keys.Count == 0)
            {
                return;
            }
            //没有参数时没办法把执行计划缓存
            string SQL = "UPDATE Result_" + ParsingType + " SET Status=@Status WHERE Guid=@Guid";
            // One UPDATE runs per key, each reusing the same parameterised text; the dictionary
            // value is the Status to set for that Guid.
            foreach (string Key in StatusList.Keys)
            {
                DBUtility.SqlHelper.ExecuteNonQuery(SECaching.ConfigCaching.ComponentCaching.ResultConnString, CommandType.Text, SQL, new SqlParameter("@Status", StatusList[Key]), new SqlParameter("@Guid", Key));
            }
        }
        /// <summary>
        /// 从Result表读取数据匹配的数据
        /// </summary>
        /// <param name="ParsingType"></param>
        /// <param name="MatchColumns">匹配的字段</param>
        /// <returns></returns>
        public DataTable ReadMatch(string ParsingType, Dictionary<string,string> MatchColumns)
        {
            // Only rows with Status=2 are returned, and at most 200 per call. The keys of
            // MatchColumns (the field names) are column names spliced in raw. A null
            // MatchColumns throws.
            string SQL = "SELECT top 200 Guid,Status";
            // Each key adds a column to the select list after Guid and Status; the dictionary
            // values are not read.
            foreach (string key in MatchColumns.Keys)
            {
                SQL = SQL + "," + key;
            }
            SQL = SQL + " FROM Result_" + ParsingType + " WHERE Status=" + 2.ToString();
            DataSet ds = DBUtility.SqlHelper.ExecuteDataSet(SECaching.ConfigCaching.ComponentCaching.ResultConnString, CommandType.Text, SQL);
            if (ds == null)
            {
                return null;
            }
            // A DataSet without any table also yields null.
            if (ds.Tables.Count == 0)
            {
                return null;
            }
            return ds.Tables[0];
        }
        /// <summary>
        /// 对匹配的数据进行写结果操作
        /// </summary>
        /// <param name="ParsingType"></param>
        /// <param name="Table"></param>
        public void WriteMatch(string ParsingType, DataTable Table)
        {
            if (Table == null)
            {
                return;
            }
            if (Table.Rows.Count == 0)
            {
                return;
            }
            string SQL=string.Empty;
            // Builds the SET list from every column except guid, in any case, joined by commas.
            // Example: columns Guid, Status and Score give UPDATE Result_X SET
            // Status=@Status,Score=@Score WHERE Guid=@Guid.
            foreach (DataColumn column in Table.Columns)
            {
                if (column.ColumnName.ToLower() != "guid")
                {
                    if (!String.IsNullOrEmpty(SQL))
                    {
                        SQL += ",";
                    }
                    SQL = SQL + column.ColumnName + "=@" + column.ColumnName;
                }
            }
            SQL = "UPDATE Result_" + ParsingType + " SET " + SQL + " WHERE Guid=@Guid";
            foreach( DataRow dr in Table.Rows)
            {
                // Every column, Guid included, gets a parameter, so the array has the full column
                // count and @Guid binds the WHERE clause.
                SqlParameter[] Ps = new SqlParameter[Table.Columns.Count];
                int i=0;
                foreach (DataColumn column in Table.Columns)
                {
                    if (dr[column.ColumnName] == null)
                    {
                        Ps[i]=new SqlParameter("@" + column.ColumnName, DBNull.Value);
                    }
                    else
                    {
                        Ps[i] = new SqlParameter("@" + column.ColumnName, dr[column.ColumnName]);
                    }
                    i++;
                }
                DBUtility.SqlHelper.ExecuteNonQuery(SECaching.ConfigCaching.ComponentCaching.ResultConnString, CommandType.Text, SQL, Ps);
            }
        }
    }
}
