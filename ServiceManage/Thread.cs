/*
 * Base for one site worker that keeps the site configuration, a per-site save path and data-access
 * objects in public fields for derived classes. TaskThreadMain repeats Task, TaskEnd and
 * ResultSave(false) while UrlLoad, ServiceStatus and DiskCheck all return true, checked in that
 * order.
 */
using System;
using System.Collections.Generic;
using System.Threading;
using Config = Entity.Config;

using MessageLog = Components.MessageLog;

namespace ServiceManage
{
    public abstract class Thread
    {
        public Config.DomainConfigBase _DomainConfigBase;
        public string DomainDirectory;
        public BLL.Domain opDomain;
        public BLL.Url opUrl;
        /// <summary>
        /// Not assigned in this class, so it stays null until a derived class sets it.
        /// </summary>
        public List<Entity.UrlBase> urlList;

        public String _SavePath = string.Empty;

        #region ServiceManage.Thread
        /// <summary>
        /// An exception here is logged and rethrown, so no worker runs half-built.
        /// </summary>
        public Thread(Config.DomainConfigBase Config)
        {
            try
            {
                _DomainConfigBase = Config;
                DomainDirectory = _DomainConfigBase.Domain;
                _SavePath = SECaching.ConfigCaching.ComponentCaching.DownLoadSavePath;
                // The base path is used as given, so it needs its own trailing separator. For
                // example, "D:\down\" and domain "site" give "D:\down\site\".
                _SavePath = _SavePath + _DomainConfigBase.Domain + "\\";
                opDomain = new BLL.Domain();
                opUrl = new BLL.Url();
            }
            catch (Exception ex)
            {
                MessageLog.WriteLog(ex.Message, System.Reflection.MethodBase.GetCurrentMethod().DeclaringType.ToString() + ":" + System.Reflection.MethodBase.GetCurrentMethod().Name);
                // A bare throw keeps the original stack trace, because only the message was
                // logged.
                throw;
            }
        }
        #endregion

        #region TaskThreadMain
        /// <summary>
        /// TaskThreadMain
        /// </summary>
        public void TaskThreadMain()
        {
            // A false result here ends the method before UrlLoad is ever called.
            if (!DiskCheck())
            {
                return;
            }
            // The conditions short-circuit: when UrlLoad returns false, neither ServiceStatus nor
            // DiskCheck is called. DiskCheck runs twice before the first Task.
            while (UrlLoad() && ServiceStatus() && DiskCheck())
            {
                Task();

                TaskEnd();
                // Each round saves with false; this method never passes true.
                ResultSave(false);
            }
        }
        #endregion

        #region ServiceStatus
        /// <summary>
        /// ServiceStatus
        /// </summary>
        /// <returns>bool</returns>
        public abstract bool ServiceStatus();
        #endregion
        #region ResultSave
        /// <summary>
        /// ResultSave
        /// </summary>
        /// <param name="MustSave">MustSave</param>
        public abstract void ResultSave(bool MustSave);
        #endregion
        #region TaskEnd
        /// <summary>
        /// TaskEnd
        /// </summary>
        public abstract void TaskEnd();
        #endregion
        #region DiskCheck
        /// <summary>
        /// DiskCheck
        /// </summary>
        /// <returns>bool</returns>
        public abstract bool DiskCheck();
        #endregion

        #region UrlLoad
        /// <summary>
        /// UrlLoad
        /// </summary>
        /// <returns>bool</returns>
        public abstract bool UrlLoad();
        #endregion

        #region Task
        /// <summary>
        /// Task
        /// </summary>
        public abstract void Task();
        #endregion
    }
}
