/*
 * Flushes the parsed results that build up in a cached table for each parsing type into saved
 * results, and records each saved path as an XML file entry. The instance ResultAdd saves when the
 * table reaches the configured row count or when forced, works under a lock for that type, and
 * clears the rows afterwards. The static ResultAdd runs that flush for every assembly in the
 * cached text-parsing configuration. The other methods forward reads and writes of results and
 * match tables to the data layer.
 */
using System;
using System.Web;
using System.Collections.Generic;
using System.Data;
using Entity.AssemblyConfig;
using Entity;
using SECaching.Pool;
using System.Reflection;
using Components;
using SECaching.ConfigCaching;

namespace BLL
{
    public class Result : IDAL.IIndexData
    {
        //数据访问层实例化
        private static readonly IDAL.IResult result = DALFactory.DataAccess.CreateResult();

        /// <summary>
        /// 保存解析结果
        /// </summary>
        /// <param name="ParsingType"></param>
        /// <param name="MustSave"></param>
        /// <returns></returns>
        public string ResultAdd(string ParsingType, bool MustSave)
        {
            try
            {
                string resultStr = string.Empty;
                DataTable table = ParsingResultCache.GetResultTable(ParsingType);
                // This first check takes no lock; an empty table returns an empty string without
                // saving.
                if (table.Rows.Count == 0) { return string.Empty; }
                // For example, with ResultSaveNum at 100, a table of 40 rows stays cached unless
                // MustSave is true, and a table of 100 or more rows is written.
                if (table.Rows.Count >= ComponentCaching.ResultSaveNum || MustSave)
                {
                    lock (Locker.GetLocker(ParsingType, "Result"))
                    {
                        // The table is fetched again under the lock, so the row count is rechecked
                        // after any other thread holding the lock has finished its flush.
                        table = ParsingResultCache.GetResultTable(ParsingType);
                        if (table.Rows.Count > 0)
                        {
                            resultStr = result.ResultAdd(table, ParsingType);
                            // Rows are cleared only after the data layer returns; if that call
                            // throws, the rows stay cached for the next save.
                            table.Rows.Clear();
                        }
                    }
                    // The file record is added outside the lock, and only when the data layer
                    // returned a non-empty path.
                    if (!string.IsNullOrEmpty(resultStr))
                    {
                        XMLFile xml = new XMLFile();
                        Entity.XMLFileBase info = new Entity.XMLFileBase();
                        info.SavePath = resultStr;
                        info.Type = ParsingType;
                        xml.Insert(info);
                    }
                }
                return resultStr;
            }
            catch (Exception err)
            {
                // A failure is logged with the class and method name and returns an empty string,
                // the same value as when nothing was saved.
                MessageLog.WriteLog(err, MethodBase.GetCurrentMethod().DeclaringType.ToString() + ":" + MethodBase.GetCurrentMethod().Name);
                return "";

            }
        }

        /// <summary>
        /// 生成解析结果xml静态方法
        /// </summary>
        /// <returns></returns>
        public static void ResultAdd(bool MustSave)
        {
            try
            {
                //得到附件库
                TextParsingAssemblyBase entity = SearchConfigCaching.TextParsingAssembly();
                Result rt = new Result();
                foreach (AssemblyItemBase item in entity.Assemblys)
                {
                    // Each type is flushed on its own and its returned path is ignored. Because
                    // the instance method catches its own errors, a failure in one type does not
                    // stop the later ones.
                    rt.ResultAdd(item.Name, MustSave);
                }
            }
            catch (Exception err)
            {
                MessageLog.WriteLog(err, MethodBase.GetCurrentMethod().DeclaringType.ToString() + ":" + MethodBase.GetCurrentMethod().Name);
            }
        }
        /// <summary>
        /// 读结果文件
        /// </summary>
        /// <param name="FilePath"></param>
        /// <param name="ParsingType"></param>
        /// <returns></returns>
        public DataTable ReaderResult(string FilePath, string ParsingType)
        {
            return result.ReadResult(FilePath, ParsingType);
        }

        /// <summary>
        /// 读匹配的数据
        /// </summary>
        /// <returns></returns>
        public DataTable ReadResult(string ParsingType)
        {
            return result.ReadResult(ParsingType);
        }

        /// <summary>
        /// 更新匹配状态
        /// </summary>
        /// <param name="ParsingType">解析类型</param>
        /// <param name="StatusList">需要更新的状态</param>
        /// <returns></returns>
        public void ReturnStatus(string ParsingType, Dictionary<string, int> StatusList)
        {
            result.ReturnStatus(ParsingType, StatusList);
        }

        /// <summary>
        /// 读匹配表
        /// </summary>
        /// <param name="ParsingType"></param>
        /// <param name="MatchColumns"></param>
        public DataTable ReadMatch(string ParsingType, Dictionary<string, string> MatchColumns)
        {
            return result.ReadMatch(ParsingType, MatchColumns);
        }

        /// <summary>
        /// 写匹配表
        /// </summary>
        /// <param name="ParsingType"></param>
        /// <param name="Table"></param>
        public void WriteMatch(string ParsingType, DataTable Table)
        {
            result.WriteMatch(ParsingType, Table);
        }

    }
}
