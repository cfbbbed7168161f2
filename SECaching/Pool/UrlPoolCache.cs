using System;
using System.Collections.Generic;
using Entity;
using System.Web;
using System.Web.Caching;
using SECaching;
namespace SECaching.Pool
{
    /// <summary>
    /// Holds two cache entries per domain: "UrlPool", the set of addresses already seen, and
    /// "NewUrlPool", the queue of found ones. Each has its own lock object in Locker.LockerObject
    /// under the same key.
    /// </summary>
    class UrlPoolCache
    {
        /// <summary>
        /// Creates both per-domain entries if they are missing. Every public method calls it first,
        /// so the later casts and lock lookups find their keys.
        /// </summary>
        private static void init(string Domain)
        {
            //如果对应域名的UrlPool或NewUrlPool 没有初始化的则进行初始化操作
            if (System.Web.HttpRuntime.Cache[Domain + "UrlPool"] == null)
            {
                // The per-domain lock comes from Locker.GetLocker, which creates it under the
                // dictionary's own lock. Locking per domain and checking the cache again means only
                // one thread inserts the pool. A second Insert would replace a pool that other
                // threads already hold.
                lock (Locker.GetLocker(Domain, "UrlPool"))
                {
                    if (System.Web.HttpRuntime.Cache[Domain + "UrlPool"] == null)
                        //如果存储URL池为对应域名的UrlPool当前为空   则进行新建特定域名的UrlPool
                        System.Web.HttpRuntime.Cache.Insert(Domain + "UrlPool", new Dictionary<string, string>());
                        
                }
            }

            if (System.Web.HttpRuntime.Cache[Domain + "NewUrlPool"] == null)
            {
                // The same double-checked creation as UrlPool, with its own lock, so UrlAdd can
                // hold the UrlPool lock while it calls UrlBaseAdd.
                lock (Locker.GetLocker(Domain, "NewUrlPool"))
                {
                    if (System.Web.HttpRuntime.Cache[Domain + "NewUrlPool"] == null)
                        //如果存储URL池为对应域名的NewUrlPool当前为空   则进行新建特定域名的NewUrlPool
                        System.Web.HttpRuntime.Cache.Insert(Domain + "NewUrlPool", new List<UrlBase>());
                        
                }
            }
        }
        /// <summary>
        /// 获取指定域名的URL集
        /// </summary>
        /// <returns></returns>
        public static Dictionary<string,string> GetUrlPool(string Domain)
        {
            init(Domain);
            return (Dictionary<string, string>)System.Web.HttpRuntime.Cache[Domain + "UrlPool"];
        }

        /// <summary>
        /// 获取指定域名的最新的URL集
        /// </summary>
        /// <returns></returns>
        public static List<UrlBase> GetNewUrlPool(string Domain)
        {
            // Any failure is logged and turned into null, so callers must handle a null list.
            try
            {
                init(Domain);
                return (List<UrlBase>)System.Web.HttpRuntime.Cache[Domain + "NewUrlPool"];
            }
            catch (Exception ex)
            {
                Components.MessageLog.WriteLog(ex, System.Reflection.MethodBase.GetCurrentMethod().DeclaringType.ToString() + ":" + System.Reflection.MethodBase.GetCurrentMethod().Name);
                return null;
            }
        }

        /// <summary>
        /// Queues an address the first time it is seen. A known address is queued again only when
        /// it has a ParentGuid, so it can appear in the queue more than once. Returns false only on
        /// an exception.
        /// </summary>
        public static bool UrlAdd(string Domain, UrlBase urlBase)
        {
            try
            {
                init(Domain);
                // The check and the add run under one lock, so two threads cannot both find the
                // address absent.
                lock (Locker.GetLocker(Domain, "UrlPool"))
                {

                    if (!((Dictionary<string, string>)System.Web.HttpRuntime.Cache[Domain + "UrlPool"]).ContainsKey(urlBase.Url))
                    {
                        ((Dictionary<string, string>)System.Web.HttpRuntime.Cache[Domain + "UrlPool"]).Add(urlBase.Url, "");
                        UrlBaseAdd(Domain, urlBase);
                    }
                    //父guid不为空，同样添加
                    else if (!string.IsNullOrEmpty(urlBase.ParentGuid))
                        UrlBaseAdd(Domain, urlBase);
                }
                return true;
            }
            catch (Exception ex)
            {
                Components.MessageLog.WriteLog(ex, System.Reflection.MethodBase.GetCurrentMethod().DeclaringType.ToString() + ":" + System.Reflection.MethodBase.GetCurrentMethod().Name);
                return false;
            }
        }

        /// <summary>
        /// 向URLbase队列中添加URL
        /// </summary>
        /// <param name="Domain">域名</param>
        /// <param name="urlBase">URL</param>
        /// <returns></returns>
        private static bool UrlBaseAdd(string Domain, UrlBase urlBase)
        {
            try
            {
                // Always reached while the caller holds the UrlPool lock. The locks are always
                // taken in the order UrlPool, then NewUrlPool.
                lock (Locker.GetLocker(Domain, "NewUrlPool"))
                {
                    ((List<UrlBase>)System.Web.HttpRuntime.Cache[Domain + "NewUrlPool"]).Add(urlBase);
                }
                return true;
            }
            catch (Exception ex)
            {
                Components.MessageLog.WriteLog(ex, System.Reflection.MethodBase.GetCurrentMethod().DeclaringType.ToString() + ":" + System.Reflection.MethodBase.GetCurrentMethod().Name);
                return false;
            }
        }
    }
}
