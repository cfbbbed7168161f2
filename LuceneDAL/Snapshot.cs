/*
 * Looks up one document by its exact Guid term in a data type's index folder. It returns that
 * document's stored, non-empty configured fields as labelled HTML snippets keyed by field name.
 * The searcher and folder are closed in finally on both returns.
 */
using System;
using System.Collections.Generic;
using Lucene.Net.Store;
using Lucene.Net.Search;
using Lucene.Net.Index;
using SECaching.ConfigCaching;
using Entity.Config;

namespace LuceneDAL
{
    public class Snapshot
    {
        /// <summary>
        /// 获取快照
        /// </summary>
        /// <param name="ParsingType"></param>
        /// <param name="Guid"></param>
        /// <returns></returns>
        public Dictionary<string, string> GetSnapshot(string ParsingType, string Guid)
        {
            string IndexPath = ComponentCaching.IndexSavePath;
            Directory dir = FSDirectory.GetDirectory(IndexPath + ParsingType, false); //使用FSDirectory.GetDirectory方法读取本地文件夹
            IndexSearcher searcher = new IndexSearcher(dir);
            // The searcher and the folder are closed on every way out, the early return too.
            try
            {
                // DataIndex indexes Guid untokenized, so this term matches the whole value; only
                // the first hit is read.
                Query query = new TermQuery(new Term("Guid", Guid));
                Hits hit = searcher.Search(query);
                IndexReader reader = searcher.GetIndexReader();
                if (hit.Length() == 0)
                {
                    return null;
                }
                ParsingTypeBase PType = SearchConfigCaching.ParsingType(ParsingType);
                //创建结果集合
                Dictionary<string, string> result = new Dictionary<string, string>();
                string val;
                foreach (FieldBase df in PType.Fields)
                {
                    // Fields that are not stored, such as those of type index, read back as null
                    // and are left out.
                    val = hit.Doc(0).Get(df.Name);
                    if (!string.IsNullOrEmpty(val))
                    {
                        // The description goes inside bold tags as it is, while the value has its
                        // spaces removed and is encoded. A duplicate field name in the
                        // configuration makes Add throw.
                        result.Add(df.Name, "<b>" + df.Description + "</b>:" + HtmlEncode(val.Replace(" ", "")));
                    }
                }
                return result;
            }
            finally
            {
                searcher.Close();
                dir.Close();
            }
        }
        private static string HtmlEncode(string text)
        {
            if (text == null) { return null; }
            return text.Replace("&", "&amp;").Replace("<", "&lt;").Replace(">", "&gt;")
                .Replace("\"", "&quot;").Replace("'", "&#39;");
        }
    }
}
