/*
 * Builds and caches an in-memory Lucene index of one catalog's entries, so callers can search
 * catalog descriptions and read back each hit's Name, ID, ParentID, OrderBy and Depth.
 * GetRamDirectory runs init first, which builds the index only when the cache holds no entry for
 * "Catalog" plus the name. The entry is tied to the dependency for that catalog's
 * Catalog/<name>.xml config file when dependencies are configured, so after it is evicted the next
 * call rebuilds it from the catalog DAL.
 */
using System;
using System.Collections.Generic;
using System.Data;
using System.Web.Caching;
using Lucene.Net.Documents;
using Lucene.Net.Index;
using Lucene.Net.Analysis;
using Lucene.Net.Store;
using static Lucene.Net.Analysis.Chinese.Paragraph.SingletonParagraph;
using Entity.AutoMatch;
namespace SECaching
{
    public class CatalogCache
    {
         public  static void init(string CatalogName)
        {
            if (System.Web.HttpRuntime.Cache["Catalog" + CatalogName] == null)
            {
                AggregateCacheDependency dependency = DependencyFacade.GetSearchConfigDependency("Catalog", CatalogName);

                List<CatalogBase> items = Factory.CreateCatalog().Reader(CatalogName);
                // A null list from the reader (for the XML DAL, a missing or unreadable file)
                // caches nothing, and GetRamDirectory then returns null.
                if (items == null)
                    return;
                RAMDirectory directory = new RAMDirectory();

                //分词器
                Analyzer analyzer = new WhitespaceAnalyzer();

                //创建一个索引文件 人工创建  True是覆盖
                IndexWriter writer = new IndexWriter(directory, analyzer, true);



                foreach (CatalogBase itemsModule in items)
                {
                    Document doc = new Document();
                    // Only Description is searchable; the other fields are stored for retrieval
                    // but not indexed, so queries on Name or ID find nothing.
                    doc.Add(new Field("Description", Paragraph.ParagraphProcess(itemsModule.Description), Field.Store.NO, Field.Index.TOKENIZED));
                    doc.Add(new Field("Name", itemsModule.Name, Field.Store.YES, Field.Index.NO));
                    doc.Add(new Field("ID", itemsModule.ID, Field.Store.YES, Field.Index.NO));
                    doc.Add(new Field("ParentID", itemsModule.ParentID, Field.Store.YES, Field.Index.NO));
                    doc.Add(new Field("OrderBy", itemsModule.OrderBy, Field.Store.YES, Field.Index.NO));
                    doc.Add(new Field("Depth", itemsModule.Depth.ToString(), Field.Store.YES, Field.Index.NO));
                    writer.AddDocument(doc);
                }
                // The writer is closed before the directory is cached, so readers only ever get
                // the finished index.
                writer.Close();
                System.Web.HttpRuntime.Cache.Insert("Catalog" + CatalogName, directory, dependency);
            }
        }
         public static RAMDirectory GetRamDirectory(string CatalogName)
         {
             init(CatalogName);
             return (RAMDirectory)System.Web.HttpRuntime.Cache["Catalog" + CatalogName];
         }
    }
}
