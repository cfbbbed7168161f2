/*
 * Forwards URL pool reads and additions to UrlPoolCache unchanged, passing the Domain name
 * straight through. It adds no caching or checks of its own.
 */
using System.Collections.Generic;

using Entity;
namespace SECaching.Pool
{
    /// <summary>
    /// 对URLPOOLCaching实例化。
    /// </summary>
    public class UrlPoolCaching
    {
        /// <summary>
        /// 获取url池，Domain参数为搜索对象名称
        /// </summary>
        /// <param name="Domain"></param>
        /// <returns></returns>
        public static Dictionary<string, string> UrlPool(string Domain)
        {
            return UrlPoolCache.GetUrlPool(Domain);
        }
        /// <summary>
        /// 添加一个url到池
        /// </summary>
        /// <param name="Domain"></param>
        /// <param name="urlBase"></param>
        public static void UrlAdd(string Domain, UrlBase urlBase)
        {
            UrlPoolCache.UrlAdd(Domain, urlBase);
        }
        public static List<UrlBase> NewUrlPool(string Domain)
        {
            return UrlPoolCache.GetNewUrlPool(Domain);
        }
    }
}
