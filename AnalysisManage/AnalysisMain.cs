/*
 * Plugs the analysis stage into the Manage base class. The constructor sets the domain and
 * per-domain thread counts from configuration, and ManageMain starts the base thread pool. The
 * overrides supply the per-domain steps: loading the next domain to analyse, running an
 * AnalysisThread over it, logging its start and end, and flushing new URLs and parsed results.
 */
using System;
using System.Collections.Generic;
using ServiceManage;
using Components;
using SECaching.ConfigCaching;
using SECaching.Pool;
using System.Reflection;
using Entity.Config;
using BLL;
using Entity;

namespace AnalysisManage
{
    public class AnalysisMain : Manage
    {

        /// <summary>
        /// 任务厚管理类
        /// </summary>
        public AnalysisMain()
        {
            // Both counts are read once, when the manager is constructed, so later configuration
            // changes need a new instance.
            this.DomainThreadNum = ComponentCaching.AnalyserDomainNum;
            this.ThreadNumPerDomain = ComponentCaching.AnalysePerDomainNum;
        }

        /// <summary>
        /// 状态重置
        /// </summary>
        public override void StatusReset()
        {
            // Resetting analysis status is delegated entirely to the Domain business object.
            Domain domain = new Domain();
            domain.AnalysisStatusReset();
        }

        /// <summary>
        /// 管理线程
        /// </summary>
        public override void ManageMain()
        {

            base.StartThreadPool();
        }

        /// <summary>
        /// 启动域名线程
        /// </summary>
        /// <param name="obj">域名</param>
        /// <returns>是否成功</returns>
        public override object StartDomainThread(object obj)
        {
            try
            {
                // obj must be a DomainConfigBase; a wrong type throws InvalidCastException, which
                // the handler below catches. TaskThreadMain runs synchronously, so true is
                // returned only after the whole domain has been processed.
                AnalysisThread thread = new AnalysisThread((DomainConfigBase)obj);
                thread.TaskThreadMain();
                return true;
            }
            catch (Exception ex)
            {
                // With IsDebug set to 1, the error is rethrown as a plain Exception carrying the
                // message and stack text. Any other value logs the error and reports false.
                if (ComponentCaching.IsDebug == 1)
                {
                    throw new Exception(ex.Message + ex.StackTrace);
                }
                MessageLog.WriteLog(ex, MethodBase.GetCurrentMethod().DeclaringType.ToString() + ":" + MethodBase.GetCurrentMethod().Name);
                return false;
            }
        }

        /// <summary>
        /// 域名加载
        /// </summary>
        /// <returns></returns>
        public override Entity.DomainBase DomainLoad()
        { 
            Domain domainBLL = new Domain();
            DomainBase domainBase = domainBLL.AnalysisLoad();
            // A missing record or an empty domain name both come back as null, meaning there is
            // nothing to analyse.
            if (domainBase == null) return null;
            if (domainBase.DomainName.Length < 1) return null;
            return domainBase;
        }

        /// <summary>
        /// 域名记录
        /// </summary>
        /// <param name="DomainName"></param>
        /// <param name="TimeType"></param>
        public override void DomainLog(string DomainName,string TimeType)
        {
            // Only the exact string "begin" takes this branch and the "Analyse" locker for the
            // domain; every other TimeType is handled as an end.
            if (TimeType == "begin")
            {
                Domain.DomainLog(DomainName, "analysis", TimeType); 
                Locker.GetLocker("Analyse", DomainName);
            }
            else
            {
                // End logging and locker removal happen only while the service is on. If the
                // service was stopped, the locker taken at begin stays in place.
                if (ComponentCaching.AnalysisServiceStatus)
                {
                    Domain.DomainLog(DomainName, "analysis", TimeType);     
                    Locker.RemoveLocker("Analyse", DomainName);
                    // In incessant mode the domain's download status is set back to 0 and Lasttime
                    // is backdated two months, so the domain reads as last run two months ago.
                    if (ComponentCaching.Incessancy)
                    {
                        Domain DomainBLL = new Domain();
                        Entity.DomainBase DomainBaseEntity = new DomainBase();
                        DomainBaseEntity.DomainName = DomainName;
                        DomainBaseEntity.Status = 0;
                        DomainBaseEntity.Lasttime = DateTime.Now.AddMonths(-2);  
                        DomainBLL.DownloadStatusChange(DomainBaseEntity);
                    }
                }
            }
        }

        /// <summary>
        /// 新链接加载
        /// </summary>
        /// <param name="DomainName"></param>
        public override void ResultAdd(string DomainName)
        {
            // New URLs are inserted and results flushed with the force flag set to true, unlike
            // ResultSave, which passes the caller's flag.
            Url.NewUrlInsert(DomainName,true);
            Result.ResultAdd(true);
        }  
    }
}
