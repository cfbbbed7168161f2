/*
 * Matches a text value against a cached in-memory Lucene index of catalogue entries and returns
 * the best entry as "ID=Name". The key is filtered, passed through paragraph processing, and
 * parsed as a whitespace-tokenised query on the Description field. Every hit is then folded
 * through CompareCatalog, and AssociateCatalog decides whether a hit at another depth belongs to
 * the same top-level branch. A blank key or any exception (logged) gives string.Empty, and no hits
 * gives null.
 */
using System;
using System.Reflection;
using Components;
using Lucene;
using Lucene.Net;
using Lucene.Net.Analysis;
using Lucene.Net.Analysis.Chinese.Paragraph;
using Lucene.Net.Documents;
using Lucene.Net.Index;
using Lucene.Net.Search;
using Lucene.Net.Store;
using Lucene.Net.QueryParsers;
using Entity.AutoMatch;

namespace AutoMatchManage
{
    public class LuceneMatch
    {
        /// <summary>
        /// Callers treat both null and string.Empty as a miss, so only a non-empty "ID=Name" counts
        /// as a match.
        /// </summary>
        public string Match(string CatalogName, string key)
        {
            IndexSearcher searcher = null;
            try
            {
                RAMDirectory ramDirectory = SECaching.CatalogCache.GetRamDirectory(CatalogName);
                searcher = new IndexSearcher(ramDirectory);
                key = StringUtility.FilterCode(key);
                if (string.IsNullOrEmpty(key.Trim()))
                {
                    return string.Empty;
                }
                key = SingletonParagraph.Paragraph.ParagraphProcess(key);
                Analyzer analyzer = new WhitespaceAnalyzer();
                QueryParser queryParser = new QueryParser("Description", analyzer);
                // Parse can throw on query syntax left in the key; the catch turns that into an
                // empty result.
                Query query = queryParser.Parse(key);
                Hits hit = searcher.Search(query);

                CatalogBase matchCatalog = null;
                CatalogBase thisCatalog;
                // Hits are walked in relevance order, so among hits of equal depth the earliest,
                // highest-scoring one is kept.
                for (int i = 0; i < hit.Length(); i++)
                {
                    thisCatalog = new CatalogBase();
                    thisCatalog.ID = Convert.ToString(hit.Doc(i).Get("ID"));
                    thisCatalog.Name = Convert.ToString(hit.Doc(i).Get("Name"));
                    // Get returns null for an absent field, and calling ToString on it throws,
                    // which ends in an empty result.
                    thisCatalog.ParentID = (hit.Doc(i).Get("ParentID")).ToString();
                    thisCatalog.Depth = Convert.ToInt16(hit.Doc(i).Get("Depth"));
                    thisCatalog.OrderBy = (hit.Doc(i).Get("OrderBy")).ToString();

                    matchCatalog = CompareCatalog(matchCatalog, thisCatalog);
                }
                if (matchCatalog == null)
                {
                    return null;
                }
                else
                {
                    return matchCatalog.ID + "=" + matchCatalog.Name;
                }

            }
            catch (Exception error)
            {
                MessageLog.WriteLog(error, MethodBase.GetCurrentMethod().DeclaringType.ToString() + ":" + MethodBase.GetCurrentMethod().Name);
                return string.Empty;
            }
            finally
            {
                // The searcher is closed on every way out; the cached catalogue index stays open.
                if (searcher != null) searcher.Close();
            }
        }

        /// <summary>
        /// Example: the current entry has Depth 3 and OrderBy "05-02-01", and the new entry has
        /// Depth 1 and OrderBy "05". With IsGetTopCatalog true, the shallower entry shares prefix
        /// "05" and replaces the current one. With it false, only a deeper entry with the same
        /// prefix could replace it.
        /// </summary>
        CatalogBase CompareCatalog(CatalogBase Catalog, CatalogBase NewCatalog)
        {
            if (Catalog == null)
            {
                return NewCatalog;
            }
            // Equal depth keeps the earlier hit.
            if (Catalog.Depth == NewCatalog.Depth)
            {
                return Catalog;
            }
            if (NewCatalog.Depth < Catalog.Depth && SECaching.ConfigCaching.ComponentCaching.IsGetTopCatalog)
            {
                if (AssociateCatalog(Catalog, NewCatalog))
                {
                    return NewCatalog;
                }
            }
            else if (NewCatalog.Depth > Catalog.Depth && !SECaching.ConfigCaching.ComponentCaching.IsGetTopCatalog)
            {
                if (AssociateCatalog(NewCatalog, Catalog))
                {
                    return NewCatalog;
                }
            }
            return Catalog;
        }

        bool AssociateCatalog(CatalogBase LowCatalog, CatalogBase TopCatalog)
        {
            // Only the text before the first '-' is compared; "05-02" and "05" both give "05", so
            // they are treated as the same branch.
            if (LowCatalog.OrderBy.Split("-".ToCharArray())[0] == TopCatalog.OrderBy.Split("-".ToCharArray())[0])
            {
                return true;
            }
            return false;
        }
    }
}
