/*
 * Builds a Lucene index folder for each data type from the rows of a DataTable, using the field
 * list cached for that type to decide how each column is stored and tokenized. Index first checks
 * that every configured field exists as a column, then CreateFsDirectory opens the writer held in
 * fsWrite, each passing row becomes one document, and the writer is closed before returning. The
 * returned dictionary maps a Guid to a status code only for rows that were not indexed; rows added
 * successfully get no entry.
 */
using System;
using System.Collections.Generic;
using System.Data;
using Entity.Config;
using DALFactory;
using System.IO;
using Lucene.Net.Analysis.Chinese;
using Lucene.Net.Analysis;
using Lucene.Net.Analysis.Chinese.Paragraph;
using SECaching.ConfigCaching;
using Lucene.Net.Index;
using Components;
using System.Reflection;
using System.Threading;
namespace LuceneDAL
{
    public class DataIndex
    {
        private Analyzer analyzer;
        /// <summary>
        /// Set by CreateFsDirectory at the start of each Index call and used for every row in that
        /// call.
        /// </summary>
        private IndexWriter fsWrite;
        public DataIndex()
        {
            analyzer = IndexFactory.CreateAnalyzer();
        }
        /// <summary>
        /// 建立索引
        /// </summary>
        /// <param name="DataType">数据类型</param>
        /// <returns>返回Guid与状态的集合</returns>
        public Dictionary<string, int> Index(DataTable Table, string DataType)
        {
            //解析数据
            if (Table == null) { return null; }
            // Null and an empty table both return null rather than an empty dictionary, and
            // nothing is opened.
            if (Table.Rows.Count == 0) { return null; }
            ParsingTypeBase PType = SearchConfigCaching.ParsingType(DataType);
            //检查配置的列是否和数据表中的列一致
            if (!CheckTableColumns(PType, Table.Columns))
            {
                // On a column mismatch the service is stopped and every row is reported with
                // status 0, without opening the writer.
                Components.MessageLog.WriteLog("类型配置文件与提交的数据表中有列不一致,"
                    + "请通过管理界面操作同步配置文件列与数据表的列,类型名为：" + DataType
                    + " 索引服务因此被暂停，请更新后重启服务!"
                    , "索引服务/DataIndex/Index", ErrorLevel.Height);
                ComponentCaching.StopIndexService();
                return ResetAllStatus(Table);
            }
            bool flag;
            Dictionary<string, int> ResultStatus;
            try
            {
                // The flag is reset for each row; false means a required field was empty and the row
                // is skipped.
                flag = true;
                ResultStatus = new Dictionary<string, int>();
                CreateFsDirectory(DataType);
                foreach (DataRow dr in Table.Rows)
                {
                    flag = true;
                    Lucene.Net.Documents.Document doc
                        = new Lucene.Net.Documents.Document();
                    foreach (FieldBase field in PType.Fields)
                    {
                        // Convert.ToString turns DBNull into an empty string, so a database null
                        // counts as empty here.
                        if (!String.IsNullOrEmpty(Convert.ToString(dr[field.Name])))
                        {
                            // Matching ignores case, and an unrecognised LuceneType adds nothing
                            // for that column. "keyword" is searchable and retrievable, "index" is
                            // searchable but not stored, and "storage" is stored but not
                            // searchable; the position term vectors are what DataSearch reads to
                            // highlight.
                            switch (field.LuceneType.ToLower())
                            {
                                case "keyword":
                                    // ParagraphProcess runs on the text before indexing;
                                    // DataSearch runs the same call on the query key so both go
                                    // through one step.
                                    doc.Add(new Lucene.Net.Documents.Field(
                                        field.Name, SingletonParagraph.Paragraph.ParagraphProcess(dr[field.Name].ToString())
                                        , Lucene.Net.Documents.Field.Store.YES
                                        , Lucene.Net.Documents.Field.Index.TOKENIZED
                                        , Lucene.Net.Documents.Field.TermVector.WITH_POSITIONS_OFFSETS));
                                    break;
                                case "index":
                                    doc.Add(new Lucene.Net.Documents.Field(
                                        field.Name, SingletonParagraph.Paragraph.ParagraphProcess(dr[field.Name].ToString())
                                        , Lucene.Net.Documents.Field.Store.NO
                                        , Lucene.Net.Documents.Field.Index.TOKENIZED
                                        , Lucene.Net.Documents.Field.TermVector.WITH_POSITIONS_OFFSETS));

                                    break;
                                case "storage":
                                    doc.Add(new Lucene.Net.Documents.Field(
                                        field.Name, dr[field.Name].ToString()
                                        , Lucene.Net.Documents.Field.Store.YES
                                        , Lucene.Net.Documents.Field.Index.NO
                                        , Lucene.Net.Documents.Field.TermVector.NO
                                        ));
                                    break;
                                default:
                                    break;
                            }

                        }
                        else
                        {
                            // Fields marked IsNull may be empty and are simply left out of the
                            // document.
                            if (field.IsNull)
                            {
                                continue;
                            }
                            else
                            {
                                // Status 5 is recorded and the remaining fields are not read. A
                                // Guid already in the dictionary makes Add throw, which the outer
                                // catch turns into a null result.
                                ResultStatus.Add(dr["Guid"].ToString(), 5);
                                flag = false;
                                break;
                            }
                        }
                    }
                    //增加必要的系统字段
                    doc.Add(new Lucene.Net.Documents.Field(
                        "SourceUrl", dr["SourceUrl"].ToString()
                        , Lucene.Net.Documents.Field.Store.YES
                        , Lucene.Net.Documents.Field.Index.UN_TOKENIZED));
                    // SourceUrl and Guid are indexed untokenized so a whole value is one term,
                    // which lets Snapshot find a document by an exact TermQuery on Guid.
                    // CheckTableColumns does not check either column, so both must exist in the
                    // table.
                    doc.Add(new Lucene.Net.Documents.Field(
                        "Guid", dr["Guid"].ToString()
                        , Lucene.Net.Documents.Field.Store.YES
                        , Lucene.Net.Documents.Field.Index.UN_TOKENIZED));
                    try
                    {
                        if (flag)
                        {
                            fsWrite.AddDocument(doc);
                        }
                    }
                    catch (Exception er)
                    {
                        MessageLog.WriteLog(er.Message + er.StackTrace + "数据Guid=" + dr["Guid"].ToString()
                            , MethodInfo.GetCurrentMethod().DeclaringType.ToString() + ":" + MethodInfo.GetCurrentMethod().Name);
                        // A failed add is logged and reported with status 4 while the loop goes on
                        // with the next row.
                        ResultStatus.Add(dr["Guid"].ToString(), 4);
                    }
                    Thread.Sleep(ComponentCaching.IndexSleep);
                }
                // The writer is closed here and, when an exception reaches the outer catch, there, so
                // its write lock never outlives the call.
                fsWrite.Close();
                return ResultStatus;
            }
            catch (Exception er)
            {
                MessageLog.WriteLog(er, MethodInfo.GetCurrentMethod().DeclaringType.ToString() + ":" + MethodInfo.GetCurrentMethod().Name);
                if (fsWrite != null)
                {
                    fsWrite.Close();
                }
                return null;
            }
        }
        /// <summary>
        /// 建立索引文件夹
        /// </summary>
        /// <param name="DataType"></param>
        private void CreateFsDirectory(string DataType)
        {

            // IndexSavePath is joined without a separator, so it is expected to end with one; for
            // a path ending in a backslash and type News, the folder is that path plus News\.
            string path = ComponentCaching.IndexSavePath + DataType + @"\";
            Disk.CreateDirectory(path);
            // An existing segments file means an index is already there, so the writer opens it
            // with create false and appends; otherwise create true starts a new index.
            if (File.Exists(path + @"segments"))
            {
                fsWrite = new IndexWriter(path, analyzer, false);
            }
            else
            {
                fsWrite = new IndexWriter(path, analyzer, true);
            }
        }
        /// <summary>
        /// 检查数据表的列和类型配置是否一致
        /// </summary>
        /// <param name="ParsingType"></param>
        /// <param name="Columns"></param>
        /// <returns></returns>
        private bool CheckTableColumns(ParsingTypeBase ParsingType, DataColumnCollection Columns)
        {
            // Only configured fields are checked: extra table columns are allowed, and the first
            // missing one returns false.
            foreach (FieldBase config in ParsingType.Fields)
            {
                if (Columns.IndexOf(config.Name) < 0)
                {
                    return false;
                }
            }
            return true;
        }
        /// <summary>
        /// 如果数据表格式错误，将所有数据标记为失效
        /// </summary>
        /// <param name="table"></param>
        /// <returns></returns>
        private Dictionary<string, int> ResetAllStatus(DataTable table)
        {
            Dictionary<string, int> result = new Dictionary<string, int>();
            foreach (DataRow dr in table.Rows)
            {
                // Reads the Guid column of every row, so a table without one makes Index throw
                // instead of returning a result.
                result.Add(dr["Guid"].ToString(), 0);
            }
            return result;
        }
    }
}
