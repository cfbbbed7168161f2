/*
 * Reads and updates URL records for a domain through a shared data-access object, and saves the
 * cached pool of newly found URLs for each domain. The string overloads build a DomainBase from
 * the name and hold a lock keyed on the domain while they read, so calls for the same key run one
 * at a time. The batch helpers mark URLs as downloaded or analysed one at a time. The static
 * NewUrlInsert writes a domain's new-URL pool once it is large enough or when forced, then resets
 * it; a forced save also drops both cached pools.
 */
using System;
using System.Collections.Generic;
using Entity;
using System.Reflection;
using Components;
using SECaching.Pool;
using System.Web;
using SECaching.ConfigCaching;

namespace BLL
{
    /// <summary>
    /// 业务逻辑层 URL
    /// </summary>
    public class Url
    {
        private static readonly IDAL.IUrl url = DALFactory.DataAccess.CreateUrl();

        /// <summary>
        /// 得到所有未解析完成的Uri实体
        /// </summary>
        public List<UrlBase> GetAnalysisList(DomainBase domainBase)
        {
            if (domainBase == null)
            {
                // A null domain gives null, not an empty list, so callers must check the result.
                return null;
            }
            return url.GetAnalysisList(domainBase);
        }

        /// <summary>
        /// 得到所有未解析完成的Uri实体
        /// </summary>
        public List<UrlBase> GetAnalysisList(string strDomain)
        {
            DomainBase domainBase = new DomainBase();
            domainBase.DomainName = strDomain;
            lock (Locker.GetLocker("Analyse", strDomain))
            {
                return url.GetAnalysisList(domainBase);//数据操作
            }
        }

        /// <summary>
        /// 得到所有未下载的URL
        /// </summary>
        public List<UrlBase> GetDownloadList(DomainBase domainBase)
        {
            if (domainBase == null)
            {
                return null;
            }
            return url.GetDownloadList(domainBase);
        }

        /// <summary>
        /// URL地址下载完毕更新
        /// </summary>
        public bool URLDownloaded(UrlBase urlBase)
        {
            if (urlBase == null)
            {
                return false;
            }
            return url.URLDownloaded(urlBase);
        }

        /// <summary>
        /// URL地址解析完毕跟新
        /// </summary>
        public bool URLAnalysed(UrlBase urlBase)
        {
            if (urlBase == null)
            {
                return false;
            }
            return url.URLAnalysed(urlBase);
        }

        //清空已经完成的解析 通用层调用 解决持读写的问题
        public bool URLAnalysEnd(List<UrlBase> uBase)
        {
            if (uBase == null)
            {
                // A null list counts as success, unlike the single-URL methods, which return false
                // for null.
                return true;
            }
            foreach (UrlBase urlBase in uBase)
            {
                // Each URL is updated separately and its result is ignored, so the method returns
                // true even when some updates fail.
                URLAnalysed(urlBase);
            }
            // The caller's list is empty when the method returns.
            uBase.Clear();
            return true;
        }

        /// <summary>
        /// 网站地址单个添加
        /// </summary>
        public bool Insert(UrlBase urlBase)
        {
            if (urlBase == null)
            {
                return false;
            }
            return url.Insert(urlBase);
        }

        //访问器获取下载的列表
        public List<UrlBase> GetDownloadUrlByDomain(string strDomain)
        {
            DomainBase domainBase = new DomainBase();
            domainBase.DomainName = strDomain;
            lock (Locker.GetLocker("Load", strDomain))
            {
                return GetDownloadList(domainBase);
            }
        }

    
        /// <summary>
        /// 当URL下载结束
        /// </summary>
        /// <returns></returns>
        public bool UrlDownLoadEnd(List<UrlBase> uBase)
        {
            // Unlike URLAnalysEnd, this leaves the list unchanged; each per-URL result is ignored.
            foreach (UrlBase urlBase in uBase)
            {
                URLDownloaded(urlBase);
            }
            return true;
        }

        /// <summary>
        /// 向数据库中插入新的URL
        /// </summary>
        public bool NewUrlInsert(List<UrlBase> Urls)
        {
            return url.NewUrlInsert(Urls);
        }

        /// <summary>
        /// 判断新取出来的URL地址的个数是否大于规定个数
        /// </summary>
        /// <param name="Domain">Domain</param>
        /// <param name="MustSave">是否保存</param>
        /// <returns></returns>
        public static bool NewUrlInsert(string Domain, bool MustSave)
        {
            try
            {
                Url NewUrl = new Url();
                List<UrlBase> NewUrlList = UrlPoolCaching.NewUrlPool(Domain);
                // The first pool read takes no lock. For example, with NewUrlNum at 50, a pool of
                // 30 URLs stays cached unless MustSave is true.
                if (NewUrlList.Count >= ComponentCaching.NewUrlNum || MustSave)
                {
                    lock (Locker.GetLocker(Domain, "NewUrlPool"))
                    {
                        // The pool is read again under the lock, so the insert uses what is cached
                        // now.
                        NewUrlList = UrlPoolCaching.NewUrlPool(Domain);

                        // A failed insert keeps the pool, so its URLs are tried again with the next save.
                        if (!NewUrl.NewUrlInsert(NewUrlList))
                        {
                            return false;
                        }
                        // A new empty list replaces the cached pool under the same key, which
                        // starts the next pool.
                        HttpRuntime.Cache.Insert(Domain + "NewUrlPool", new List<UrlBase>());
                    }
                }

                if (MustSave)
                {
                    lock (Locker.GetLocker(Domain, "NewUrlPool"))
                    {
                        // On a forced save both cached pools are removed, each under its own lock.
                        // The new-URL pool is removed even if it was just replaced.
                        HttpRuntime.Cache.Remove(Domain + "NewUrlPool");//新的URL地址
                    }
                    lock (Locker.GetLocker(Domain, "UrlPool"))
                    {
                        HttpRuntime.Cache.Remove(Domain + "UrlPool");//下载完成的URL地址池
                    }

                }
                return true;
            }
            catch (Exception err)
            {
                // An exception is logged and returns false, the same result as a failed insert.
                MessageLog.WriteLog(err, MethodBase.GetCurrentMethod().DeclaringType.ToString() + ":" + MethodBase.GetCurrentMethod().Name);
                return false;
            }
        }
    }
}
