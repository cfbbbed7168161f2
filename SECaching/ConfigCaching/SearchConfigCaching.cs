/*
 * Gives typed access to the XML configuration objects cached by SearchConfigCache. Each method
 * passes a folder (Type), a file name and the class to deserialize into, so DomainConfig("news")
 * loads ConfigPath + "DomainConfig/news.xml" as a DomainConfigBase and caches it under
 * "DomainConfignews". A call returns null when its name is null or empty or its file is missing.
 */
using System.Collections.Generic;
using Entity.AssemblyConfig;
using Entity.Config;
using Entity.AutoMatch;
using Entity.SearchConfig;
namespace SECaching.ConfigCaching
{
    /// <summary>
    /// SearchConfig缓冲，通过此方式使程序使用缓冲变得简单统一，避免缓冲实现方式变动造成改动。
    /// </summary>
    public class SearchConfigCaching
    {
        /// <summary>
        /// 获取域名配置
        /// </summary>
        /// <param name="Name"></param>
        /// <returns></returns>
        public static DomainConfigBase DomainConfig(string Name)
        {
            return (DomainConfigBase)SearchConfigCache.GetKey("DomainConfig", Name, typeof(DomainConfigBase));

        }
        /// <summary>
        /// 获取解析类型配置
        /// </summary>
        /// <param name="Name"></param>
        /// <returns></returns>
        public static ParsingTypeBase ParsingType(string Name)
        {
            return (ParsingTypeBase)SearchConfigCache.GetKey("ParsingType", Name, typeof(ParsingTypeBase));

        }
        /// <summary>
        /// 获取URL组件配置
        /// </summary>
        /// <returns></returns>
        public static UrlAssemblyBase UrlAssembly()
        {
           
            // Both assembly configs share the Assembly folder and differ only by file name.
            return (UrlAssemblyBase)SearchConfigCache.GetKey("Assembly", "UrlAssembly", typeof(UrlAssemblyBase));

        }
        /// <summary>
        /// 获取文本分析组件配置
        /// </summary>
        /// <returns></returns>
        public static TextParsingAssemblyBase TextParsingAssembly()
        {
            return (TextParsingAssemblyBase)SearchConfigCache.GetKey("Assembly", "TextParsingAssembly", typeof(TextParsingAssemblyBase));

        }
        /// <summary>
        /// 获取搜索配置
        /// </summary>
        /// <param name="Name"></param>
        /// <returns></returns>
        public static SearchConfigBase GetSearchConfig(string Name)
        {
            return (SearchConfigBase)SearchConfigCache.GetKey("SearchConfig", Name, typeof(SearchConfigBase));
        }
        /// <summary>
        /// 获取分类组件配置
        /// </summary>
        /// <returns></returns>
        public static List<CatalogAssemblyBase> GetCatalogAssembly
        {
            // Read from Catalog/CatalogAssembly.xml, the folder GetCatalog also uses, so
            // GetCatalog("CatalogAssembly") would share this file and cache entry.
            get { return (List<CatalogAssemblyBase>)SearchConfigCache.GetKey("Catalog", "CatalogAssembly", typeof(List<CatalogAssemblyBase>)); }
        }
        /// <summary>
        /// 获取分类配置
        /// </summary>
        /// <param name="Name"></param>
        /// <returns></returns>
        public static List<CatalogBase> GetCatalog(string Name)
        {
            // The returned list is the cached object itself, shared by every caller until the
            // entry is evicted.
            return (List<CatalogBase>)SearchConfigCache.GetKey("Catalog", Name, typeof(List<CatalogBase>));
        }
    }
}
