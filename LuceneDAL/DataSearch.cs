/*
 * Runs a multi-field query against one data type's index folder and returns a single page of hits
 * as a DataTable of strings. The caller sets PageSize and PageIndex before calling Search. Search
 * sets RecordCount, then CreatePageIndex derives PageCount and the half-open row range beginID to
 * endID, which the result loop walks. Fields indexed with position term vectors are highlighted,
 * others fall back to a shortened stored value, and every value is HTML-encoded.
 */
using Entity;
using Entity.Config;
using Lucene.Net.Analysis;
using Lucene.Net.Analysis.Standard;
using Lucene.Net.Highlight;
using Lucene.Net.Index;
using Lucene.Net.QueryParsers;
using Lucene.Net.Search;
using Lucene.Net.Store;
using SECaching.ConfigCaching;
using System;
using System.Data;
namespace LuceneDAL
{
    public class DataSearch
    {
        private Analyzer analyzer;
        private string IndexPath;
        /// <summary>
        /// PageSize and PageIndex are inputs set before Search; RecordCount and PageCount are
        /// filled by it.
        /// </summary>
        public int PageSize;
        public int PageIndex;
        public int RecordCount;
        public int PageCount;
        private int beginID;
        private int endID;
        /*提供查询需要的功能
         * 1、高亮
         * 2、分页
         * 3、多域
         * */
        public DataSearch()
        { 
            analyzer=new Lucene.Net.Analysis.Chinese.ChineseSpaceAnalyzer();
            IndexPath = ComponentCaching.IndexSavePath;
        }
        /// <summary>
        /// 搜索
        /// </summary>
        ///<param name="ParsingType">搜索类型</param>
        /// <param name="Fields">搜索范围</param>
        /// <param name="Key">搜索关键字</param>
        /// <param name="ResultColumns">结果列</param>
        /// <returns></returns>
        public DataTable Search(string ParsingType, string[] Fields, string Key, string[] ResultColumns, BooleanClause.Occur[] Flags)
        {
            #region 完整代码
            // IndexSavePath plus the type name is the folder DataIndex writes to; false opens an
            // existing folder without creating one.
            Directory dir = FSDirectory.GetDirectory(IndexPath + ParsingType, false); //使用FSDirectory.GetDirectory方法读取本地文件夹
            IndexSearcher searcher = new IndexSearcher(dir);
            // The searcher and the folder are closed on every way out, including a key that does
            // not parse.
            try
            {
                Lucene.Net.Analysis.Chinese.Paragraph.IParagraph parag
                    = Lucene.Net.Analysis.Chinese.Paragraph.SingletonParagraph.Paragraph;
                Key=parag.ParagraphProcess(Key);
                // Fields and Flags are paired by position, each flag saying whether its field
                // must, should or must not match.
                Query query = MultiFieldQueryParser.Parse(Key, Fields, Flags, analyzer);
                Hits hit = searcher.Search(query);
                RecordCount = hit.Length();
                CreatePageIndex();
                //创建高亮器
                //格式化器 
                SimpleHTMLFormatter sHtmlFormatter = new SimpleHTMLFormatter("<begin>", "<end>");
                //高亮器 
                Highlighter highlighter = new Highlighter(sHtmlFormatter, new QueryScorer(query));
                highlighter.SetTextFragmenter(new SimpleFragmenter(ComponentCaching.SearchTextLength));//参数是显示简介的文字总长度。
                //创建结果数据表
                DataTable table = CreateTable(ResultColumns);

                for (int k = beginID; k <endID; k++)
                {
                    DataRow dr = table.NewRow();
                    foreach (string col in ResultColumns)
                    {
                        string content = hit.Doc(k).Get(col);
                    
                        // Uses the hit's internal document number. Only fields written with
                        // position term vectors come back as TermPositionVector, so stored-only
                        // fields skip highlighting.
                        TermFreqVector freq = searcher.GetIndexReader().GetTermFreqVector(hit.Id(k),col);
                        if (freq is TermPositionVector)
                        {
                            TermPositionVector tv = (TermPositionVector)freq;
                            //将要使用的高亮文字的token放到TokenStream中 
                            TokenStream tokenStream = TokenSources.GetTokenStream(tv);
                            //取出最佳的3个片断，并使用...符号链接 
                            content = highlighter.GetBestFragments(tokenStream, content, 3, "...");
                            content = content.Replace(" ", "");
                            // Encoding happens after highlighting, so the "<begin>"/"<end>" markers
                            // become "&lt;begin&gt;" and are then swapped for the configured styles;
                            // the other text stays encoded.
                            content = HtmlEncode(content);
                            // A missing BeginStyle or EndStyle setting makes Replace remove the
                            // marker instead of inserting a style.
                            content = content.Replace("&lt;begin&gt;", System.Configuration.ConfigurationManager.AppSettings["BeginStyle"]);
                            content = content.Replace("&lt;end&gt;", System.Configuration.ConfigurationManager.AppSettings["EndStyle"]);
                        
                            dr[col] = content;
                        }
                        // A fresh row's cell is DBNull, read here as empty, so this fallback runs
                        // when highlighting was skipped or produced an empty string and the stored
                        // value is non-empty.
                        if (String.IsNullOrEmpty(Convert.ToString(dr[col])) && !String.IsNullOrEmpty(hit.Doc(k).Get(col)))
                        {
                            content = hit.Doc(k).Get(col);
                            content = content.Replace(" ", "");
                            // Cutting happens before encoding, so an encoded value can exceed
                            // SearchTextLength; with a length of 100, a 250-character value keeps
                            // its first 100 characters.
                            if (content.Length > ComponentCaching.SearchTextLength)
                            {
                                dr[col] = HtmlEncode(content.Substring(0, ComponentCaching.SearchTextLength));
                                continue;
                            }
                            dr[col] = HtmlEncode(content);
                       
                        }
                    }
                    table.Rows.Add(dr);
                }
                return table;
            }
            finally
            {
                searcher.Close();
                dir.Close();
            }
            #endregion
        }
        /// <summary>
        /// 创建结果数据表
        /// </summary>
        /// <param name="Columns">需要的列</param>
        /// <returns>返回创建好的数据表</returns>
        private static string HtmlEncode(string text)
        {
            if (text == null) { return null; }
            // The ampersand is replaced first so the entities added by the later replacements are
            // not encoded again; null passes through.
            return text.Replace("&", "&amp;").Replace("<", "&lt;").Replace(">", "&gt;")
                .Replace("\"", "&quot;").Replace("'", "&#39;");
        }
        private DataTable CreateTable(string[] Columns)
        {
            DataTable dataTable = new DataTable();
            foreach (string colName in Columns)
            {
                // Columns added by name only are string-typed, and a repeated name in
                // ResultColumns throws.
                dataTable.Columns.Add(colName);
            }
            return dataTable;
        }
        /// <summary>
        /// 创建页码的索引
        /// </summary>
        private void CreatePageIndex()
        {

            // Example: 23 records with PageSize 10 give PageCount 3; PageIndex 3 then yields
            // beginID 20 and endID 30, clamped to 23. A PageSize of zero throws here.
            PageCount = RecordCount % PageSize == 0 ? RecordCount / PageSize : RecordCount / PageSize + 1;
            // An out-of-range page falls back to page 1. With no records PageCount is 0, so page 1
            // is used and the range 0 to 0 returns an empty table.
            if (PageIndex > PageCount || PageIndex < 1)
            {
                PageIndex = 1;
            }
            beginID = ((PageIndex - 1) * PageSize);
            endID = PageSize * PageIndex;
            if (endID > RecordCount)
            {
                endID = RecordCount;
            }

        }
    }
}
