/*
 * Adapts the Manage base to the spider. Thread limits come from configuration, BLL.Domain supplies
 * and resets the domains to download, and each domain config is run to completion by a
 * DownloadThread. DomainLog writes begin and end records and takes or releases the per-domain
 * "Load" and "DomainConfig" locks.
 */
using System;
using ServiceManage;
using SECaching;
using ConfigCaching = SECaching.ConfigCaching;
using Pool = SECaching.Pool;
namespace SpiderManage
{
	public class DownloadMain : Manage
	{
		public DownloadMain()
		{
			// Number of domains processed at once and threads per domain.
			DomainThreadNum = ConfigCaching.ComponentCaching.SpiderDomainNum;
			ThreadNumPerDomain = ConfigCaching.ComponentCaching.SpiderPerDomainNum;
		}

		public override void StatusReset()
		{
			BLL.Domain domainController = new global::BLL.Domain();
			domainController.DownloadStatusReset();
		}

		/// <summary>
		/// 开启线程池
		/// 线程池最大数量
		/// </summary>
		public override void ManageMain()
		{
			base.StartThreadPool();
		}

		/// <summary>
		/// Runs the whole domain task synchronously before returning true.
		/// </summary>
		public override object StartDomainThread(object obj)
		{
			DownloadThread downloadThread = new DownloadThread((Entity.Config.DomainConfigBase)obj);
            downloadThread.TaskThreadMain();
			return true;
		}

		public override Entity.DomainBase DomainLoad()
		{
			try
			{
				BLL.Domain domainController = new global::BLL.Domain();
				Entity.DomainBase result = domainController.DownloadLoad();
				// A missing domain, an empty name and an exception all return null.
				if (result == null || result.DomainName.Length < 1)
				{
					return null;
				}
                
				return result;
			}
			catch (Exception ex)
			{
				Components.MessageLog.WriteLog(ex,System.Reflection.MethodBase.GetCurrentMethod().DeclaringType.ToString() + ":" + System.Reflection.MethodBase.GetCurrentMethod().Name);
                return null;
			}
		}

		public override void DomainLog(string DomainName, string TimeType)
		{
			// Any TimeType other than "begin" is treated as the end.
			if (TimeType == "begin")
			{
				BLL.Domain.DomainLog(DomainName, "spider", TimeType);
				// GetLocker adds the key only when it is missing, so a site that starts again
				// keeps its lock.
				Pool.Locker.GetLocker("Load", DomainName);

			}
			else
			{
				// While the service is switched off, the end is not logged and the locks are kept.
				if (ConfigCaching.ComponentCaching.SpiderServiceStatus)
				{
					BLL.Domain.DomainLog(DomainName, "spider", TimeType);
					Pool.Locker.RemoveLocker("Load", DomainName);
					Pool.Locker.RemoveLocker("DomainConfig", DomainName);
				}
			}
		}

		public override void ResultAdd(string DomainName)
		{
		}
	}
}
