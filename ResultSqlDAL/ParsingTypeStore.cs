/*
 * Keeps a SQL Server table named Result_ plus the parsing type name in step with that type's field
 * list from the configuration cache. CreateStore checks sys.tables and then takes one of two
 * paths. ParsingTypeAdd builds a new table with fixed system columns, a clustered key and two
 * indexes. ParsingTypeUpdate compares the existing columns in sys.columns with the configured
 * fields, adds missing ones and drops unlisted ones. Both paths store int, datetime, float and
 * money fields as varchar(400). The private name field carries the column under test from
 * ParsingTypeUpdate into the FindField predicate.
 */
using System;
using System.Text;
using System.Data;
using System.Data.SqlClient;

namespace ResultSqlDAL
{
    /// <summary>
    /// 类名：ParsingTypeStore
    /// 描述：解析结果存储物理结构管理
    /// </summary>
    public class ParsingTypeStore:IDAL.IParsingTypeStore
    {
        /// <summary>
        /// 创建结果存储结构
        /// </summary>
        /// <param name="ParsingTypeName">解析类型名称</param>
        /// <returns>返回false</returns>
        public bool CreateStore(string  ParsingTypeName)
        {
            //存储结构是否存在,如果存在则比较，如果增加列则新建列，如果删除列则删除
            if (this.TableExists(ParsingTypeName))
            {
                // An existing table is altered in place, so rows already stored keep their values
                // in every column that remains.
                this.ParsingTypeUpdate(ParsingTypeName);
            }
            else
            {
                this.ParsingTypeAdd(ParsingTypeName);
            }
            return false;
        }
        /// <summary>
        /// 结果存储结构比较添加
        /// </summary>
        /// <param name="ParsingTypeName"></param>
        /// <returns></returns>
        private bool  ParsingTypeUpdate(string ParsingTypeName)
        {
            Entity.Config.ParsingTypeBase PT = SECaching.ConfigCaching.SearchConfigCaching.ParsingType(ParsingTypeName);
            // Loads the current column names once, before any ALTER runs; both the add loop and
            // the drop loop below work from this snapshot.
            DataSet ds = DBUtility.SqlHelper.ExecuteDataSet(SECaching.ConfigCaching.ComponentCaching.ResultConnString, CommandType.Text, "select c.name from sys.columns c inner join sys.tables t on c.object_id=t.object_id where t.name=@Name", new SqlParameter("@Name", "Result_" + ParsingTypeName));
            string SQL;
            foreach (Entity.Config.FieldBase  field in PT.Fields)
            {
                //增加列
                if (ds.Tables[0].Select("name='" + field.Name + "'").Length == 0)
                {
                    // DataTable.Select compares case-insensitively by default, so a column that
                    // differs from the field only in case counts as present and is not added
                    // again.
                    SQL = "ALTER TABLE dbo.Result_" + ParsingTypeName + " ADD\t[" + field.Name + "] ";
                    // The check lowercases SqlType, so "INT" or "DateTime" is also mapped to
                    // varchar(400), matching the column type ParsingTypeAdd would create.
                    if (field.SqlType.ToLower() == "int" || field.SqlType.ToLower() == "datetime" || field.SqlType.ToLower() == "float" || field.SqlType.ToLower() == "money")
                    {
                        SQL = SQL + " varchar(400)";
                    }
                    else
                    {
                        SQL = SQL + field.SqlType;
                    }
                    SQL = SQL + " NULL";
                    DBUtility.SqlHelper.ExecuteNonQuery(SECaching.ConfigCaching.ComponentCaching.ResultConnString, CommandType.Text, SQL);
                }
            }
            //删除列,搜索结存存储结构中的字段需要删除，系统预留字段不能删除
            foreach (DataRow dr in ds.Tables[0].Rows)
            {
                // Reserved columns created by ParsingTypeAdd are matched by lowercase name, so
                // they are kept whatever case the database reports.
                string FieldName = dr["name"].ToString().ToLower();
                if (FieldName == "guid" || FieldName == "childguids" || FieldName == "sourceurl" || FieldName == "id" || FieldName == "status")
                {
                    continue;
                }
                // FindField reads this shared field, so it must be set before Exists runs; the
                // comparison there is an exact, case-sensitive match.
                name = Convert.ToString(dr["name"]);
                if (!PT.Fields.Exists(new Predicate<Entity.Config.FieldBase>(FindField)))
                {
                    // Any column not named by a configured field is dropped along with its data.
                    SQL = "ALTER TABLE dbo.Result_" + ParsingTypeName + " DROP COLUMN [" + dr["name"] + "]";
                    DBUtility.SqlHelper.ExecuteNonQuery(SECaching.ConfigCaching.ComponentCaching.ResultConnString, CommandType.Text, SQL);
                }
            }
            
            return true;
        }
        /// <summary>
        /// Holds the column name under test for FindField; only ParsingTypeUpdate sets it.
        /// </summary>
        string name;
        /// <summary>
        /// 查看当前字段结构中是否存在某一个字段
        /// </summary>
        /// <param name="fieldBase"></param>
        /// <returns></returns>
        private bool FindField(Entity.Config.FieldBase fieldBase)
        {
            if (fieldBase.Name == name)
            {
                return true;
            }
            return false;
        }
        /// <summary>
        /// 新增存储结构
        /// </summary>
        /// <param name="ParsingTypeName">解析类型名称</param>
        /// <returns></returns>
        private bool  ParsingTypeAdd(string ParsingTypeName)
        {
            Entity.Config.ParsingTypeBase PT= SECaching.ConfigCaching.SearchConfigCaching.ParsingType(ParsingTypeName);
            StringBuilder sb = new StringBuilder();
            // Guid comes first, then the configured fields in list order, then the reserved
            // columns. Example: type News with fields Title nvarchar(200) and Price int gives
            // [Guid] [varchar](36) NOT NULL,[Title] nvarchar(200) Null,[Price] varchar(400) Null,
            // followed by ChildGuids, SourceUrl, ID and Status.
            sb.Append("CREATE TABLE [dbo].[Result_" + ParsingTypeName + "](");
            sb.Append("[Guid] [varchar](36) NOT NULL,");
            foreach (Entity.Config.FieldBase field in PT.Fields)
            {
                sb.Append("[" + field.Name + "] ");
                if (field.SqlType.ToLower() == "int" || field.SqlType.ToLower() == "datetime" || field.SqlType.ToLower() == "float" || field.SqlType.ToLower() == "money")
                {
                    sb.Append("varchar(400)");
                }
                else
                {
                    sb.Append(field.SqlType);
                }
                sb.Append(" Null");
                sb.Append(",");
            }
            sb.Append("[ChildGuids] [varchar](370) NULL,");
            sb.Append("[SourceUrl] [varchar](800) NOT NULL,");
            // ID is an identity column; ReadResult in Result orders by it when it hands out
            // waiting rows.
            sb.Append("[ID] [bigint] IDENTITY (1, 1) NOT NULL,");
            // Status defaults to 0, the value ReadResult treats as waiting; the constraint name
            // includes the type name, so each table gets its own constraint.
            sb.Append("[Status]tinyint NOT NULL CONSTRAINT DF_Result_" + ParsingTypeName + "_Status DEFAULT 0)");
            //创建表
            int i = DBUtility.SqlHelper.ExecuteNonQuery(SECaching.ConfigCaching.ComponentCaching.ResultConnString, CommandType.Text, sb.ToString());
            if (i > -1)
            {
                return false;
            }
            // The primary key on Guid is added in a separate statement after the table exists;
            // WITH NOCHECK skips validating rows already present.
            i = DBUtility.SqlHelper.ExecuteNonQuery(SECaching.ConfigCaching.ComponentCaching.ResultConnString, CommandType.Text, "ALTER TABLE [dbo].[Result_" + ParsingTypeName +
            "] WITH NOCHECK ADD " +
            "\t\t\tCONSTRAINT [Result_" + ParsingTypeName + "_PK] PRIMARY KEY  CLUSTERED " +
            "(\t[Guid]) " +
            " ON [PRIMARY] ");
            if (i > -1)
            {
                return false;
            }
            // The indexes on ID and Status serve the Status=0 and ID range queries used when rows
            // are read back.
            i = DBUtility.SqlHelper.ExecuteNonQuery(SECaching.ConfigCaching.ComponentCaching.ResultConnString, CommandType.Text, " CREATE  INDEX [IX_" + ParsingTypeName + "ID] ON [dbo].[Result_" + ParsingTypeName + "]([ID]) ON [PRIMARY]");
            if (i > -1)
            {
                return false;
            }
            i = DBUtility.SqlHelper.ExecuteNonQuery(SECaching.ConfigCaching.ComponentCaching.ResultConnString, CommandType.Text, " CREATE  INDEX [IX_" + ParsingTypeName + "Status] ON [dbo].[Result_" + ParsingTypeName + "]([Status]) ON [PRIMARY]");
            if (i > -1)
            {
                return false;
            }
            return true;
        }
        /// <summary>
        /// 判断表是否存在
        /// </summary>
        /// <param name="ParsingTypeName">解析类型名称</param>
        /// <returns></returns>
        private bool  TableExists(string ParsingTypeName)
        {
            // ExecuteScalar yields the first column of the first row, so any matching row in
            // sys.tables gives a non-null object.
            object obj=DBUtility.SqlHelper.ExecuteScalar(SECaching.ConfigCaching.ComponentCaching.ResultConnString, CommandType.Text, "select * from sys.tables where name=@Name", new SqlParameter("@Name", "Result_" + ParsingTypeName));
            if (obj != null)
            {
                return true;
            }
            return false;
        }
    }
}
