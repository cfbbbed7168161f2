/*
 * Keeps one shared in-memory DataTable per parsing type in the runtime cache under the type name
 * plus "Result", with columns from that type's field list plus four fixed ones. Producers call
 * GetRow for a detached row with the right schema, fill it, and hand it back through ResultAdd,
 * which appends it under the per-type lock from Locker; GetResultTable returns the live table
 * itself. The entry has no dependency, so it lasts until removed or evicted.
 */
using System;
using System.Data;
using SECaching.ConfigCaching;
using Entity.Config;
using Components;
using System.Reflection;
namespace SECaching.Pool
{
    /// <summary>
    /// 解析结果缓存池，单例
    /// </summary>
    public class ParsingResultCache
    {
        /// <summary>
        /// Builds the empty result table once per parsing type. The per-type lock object comes from
        /// Locker.GetLocker, which creates it under the shared dictionary lock, and the table is
        /// then created under that per-type lock.
        /// </summary>
        private static void init(string ParsingType)
        {
            try
            {
                if (System.Web.HttpRuntime.Cache[ParsingType + "Result"] == null)
                {
                    lock (Locker.GetLocker(ParsingType, "Result"))
                    {
                        // Checked again inside the lock so that threads which waited on it do not
                        // build a second table.
                        if (System.Web.HttpRuntime.Cache[ParsingType + "Result"] == null)
                        {

                            System.Web.HttpRuntime.Cache.Insert(ParsingType + "Result", CreateTable(ParsingType));
                        }
                    }

                }
            }
            catch (Exception e)
            {
                // Failures while building, such as a missing parsing config or a field with the
                // same name as a fixed column, are only logged; the table is then absent and
                // GetResultTable returns null.
                MessageLog.WriteLog(e, MethodBase.GetCurrentMethod().DeclaringType.ToString() + ":" + MethodBase.GetCurrentMethod().Name);
            }
        }
        private static DataTable CreateTable(string ParsingType)
        {
            ParsingTypeBase config = SearchConfigCaching.ParsingType(ParsingType);
            DataTable dt = new DataTable();
            foreach (FieldBase f in config.Fields)
            {
                // Columns added by name are string-typed; e.g. fields Title and Price give Title,
                // Price, Guid, SourceUrl, ParentGuid, Status.
                dt.Columns.Add(f.Name);
            }
             dt.Columns.Add("Guid");
            dt.Columns.Add("SourceUrl");
            dt.Columns.Add("ParentGuid");
            dt.Columns.Add("Status");

            return dt;
             
        }


        /// <summary>
        /// 获取结果表标准结构
        /// </summary>
        /// <param name="ParsingType">解析类型</param>
        /// <returns>结果表</returns>
        public static DataTable GetResultTable(string ParsingType)
        {
            init(ParsingType);
            return (DataTable)System.Web.HttpRuntime.Cache[ParsingType + "Result"];
        }
        /// <summary>
        /// 添加行，失败返回False
        /// </summary>
        /// <param name="row">datarow</param>
        /// <param name="ParsingType">解析类型</param>
        /// <returns></returns>
        public static bool ResultAdd(DataRow row,string ParsingType)
        {
            try
            {
                init(ParsingType);

                lock (Locker.GetLocker(ParsingType, "Result"))
                {
                    DataTable dt =(DataTable)System.Web.HttpRuntime.Cache[ParsingType + "Result"];
                    // The row must come from GetRow on this same table; a row from another table
                    // makes Rows.Add throw, which is reported as false.
                    dt.Rows.Add(row);
                }
                return true;
            }
            catch (Exception e)
            {
                MessageLog.WriteLog(e, MethodBase.GetCurrentMethod().DeclaringType.ToString() + ":" + MethodBase.GetCurrentMethod().Name);
                return false;
            }
        }
        /// <summary>
        /// 获取缓冲池中解析配置配置结果的
        /// </summary>
        /// <param name="ParsingType"></param>
        /// <returns>返回datarow</returns>
        public static DataRow GetRow(string ParsingType)
        {
            init(ParsingType);

            DataTable dt = (DataTable)System.Web.HttpRuntime.Cache[ParsingType + "Result"];


            return dt.NewRow();


        }
    }
}
