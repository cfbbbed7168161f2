/*
 * Runs sites on two levels of SmartThreadPool work. StartThreadPool fills up to DomainThreadNum
 * slots in itemResult with sites from DomainLoad, and each slot runs StartThread. StartThread
 * gives its site a private pool of ThreadNumPerDomain StartDomainThread workers, polls them until
 * all finish, then calls ResultAdd and DomainLog. ThreadStatusTest requeues finished or empty
 * slots, and CloseThreadPool waits for every slot before shutting the outer pool down.
 * StartThreadPool must run first, because the other two index itemResult and queue on
 * workItemsGroup.
 */
using System;
using Config = Entity.Config;
using MessageLog = Components.MessageLog;

using Amib.Threading;

using System.Threading;

namespace ServiceManage
{
    /// <summary>
    /// Runs up to DomainThreadNum sites at once and refills freed slots from DomainLoad. Each site
    /// runs its own pool of ThreadNumPerDomain workers.
    /// </summary>
    public abstract class Manage
    {
        /// <summary>
        /// One entry per concurrent site slot; a null entry means the slot was never filled.
        /// </summary>
        private IWorkItemResult[] itemResult;
        private SmartThreadPool _smartThreadPool;
        /// <summary>
        /// Group whose concurrency cap is DomainThreadNum, so no more than that many StartThread
        /// calls run at once.
        /// </summary>
        private IWorkItemsGroup workItemsGroup;

        #region DomainThread
        #region System
        /// <summary>
        /// Must be set before StartThreadPool, because it sizes itemResult and caps the group; with
        /// zero, no site is queued.
        /// </summary>
        public int DomainThreadNum;
        public int ThreadNumPerDomain;
        #endregion
        #endregion

        #region Manage
        /// <summary>
        /// The abstract StatusReset runs the derived override before the derived constructor body,
        /// so fields set in that body are not yet assigned when it runs.
        /// </summary>
        public Manage()
        {
            StatusReset();
        }
        #endregion

        #region StartThreadPool
        public void StartThreadPool()
        {
            try
            {
                _smartThreadPool = new SmartThreadPool();
                // Array.Resize creates the array when itemResult is null and keeps existing
                // entries when it is not.
                Array.Resize(ref itemResult, DomainThreadNum);
                workItemsGroup = _smartThreadPool.CreateWorkItemsGroup(DomainThreadNum);
                BLL.Domain opDomain = new BLL.Domain();
                for (int i = 0; i < DomainThreadNum; i++)
                {
                    Entity.DomainBase item = DomainLoad();
                    // Loading stops at the first null. For example, DomainThreadNum 4 with only
                    // two sites available fills slots 0 and 1 and leaves slots 2 and 3 null for
                    // ThreadStatusTest to fill later.
                    if (item == null)
                    {
                        break;
                    }
                    // The loaded site is passed as the state object that StartThread casts back to
                    // DomainBase.
                    itemResult[i] = workItemsGroup.QueueWorkItem(new WorkItemCallback(StartThread), item);
                }
            }
            catch (Exception ex)
            {
                MessageLog.WriteLog(ex, System.Reflection.MethodBase.GetCurrentMethod().DeclaringType.ToString() + ":" + System.Reflection.MethodBase.GetCurrentMethod().Name);
            }
        }
        #endregion



        #region StartThread
        public virtual object StartThread(object obj)
        {
            Entity.DomainBase domainBase = (Entity.DomainBase)obj;
            // The site's configuration comes from the cache by domain name, and every worker below
            // receives this same instance.
            Config.DomainConfigBase mConfig = SECaching.ConfigCaching.SearchConfigCaching.DomainConfig(domainBase.DomainName);
            DomainLog(mConfig.Domain, "begin");
            SmartThreadPool TaskThread = new SmartThreadPool();
            IWorkItemResult[] TaskItemResult = new IWorkItemResult[ThreadNumPerDomain];
            // The group's cap equals the worker count, so all of the site's workers may run
            // together.
            IWorkItemsGroup GroupTask = TaskThread.CreateWorkItemsGroup(ThreadNumPerDomain);
            for (int i = 0; i < ThreadNumPerDomain; i++)
            {
                TaskItemResult[i] = GroupTask.QueueWorkItem(new WorkItemCallback(StartDomainThread), mConfig);
            }
            bool All_Complete = false;
            int NumCount = 0;
            while (!All_Complete)
            {
                // Each pass assumes completion and clears the flag if any worker is still running.
                All_Complete = true;
                for (NumCount = 0; NumCount < ThreadNumPerDomain; NumCount++)
                {
                    if (TaskItemResult[NumCount].IsCompleted == false)
                    {
                        All_Complete = false;
                    }
                }
                // The sleep also follows the pass that finds all workers done, so this method
                // returns at least five seconds after the last worker ends. The full
                // System.Threading name is needed because inside this namespace the simple name
                // Thread resolves to ServiceManage.Thread.
                System.Threading.Thread.Sleep(5 * 1000);//5秒
            }
            // The site's own pool is shut down once its workers are done, so its threads end.
            TaskThread.Shutdown();
            // ResultAdd is called only after every worker of the site has finished.
            ResultAdd(mConfig.Domain);
            DomainLog(mConfig.Domain, "end");

            // The return value only satisfies WorkItemCallback's object result.
            return true;
        }
        #endregion

        #region ThreadStatusTest
        /// <summary>
        /// A slot is requeued when it is null or its site has completed. For example, if slot 1 is
        /// done and DomainLoad returns a site, slot 1 gets that site; the scan stops at the first
        /// null from DomainLoad.
        /// </summary>
        public void ThreadStatusTest()
        {
            try
            {
                for (int i = 0; i < DomainThreadNum; i++)
                {
                    if ((itemResult[i] == null) || (itemResult[i].IsCompleted))
                    {
                        Entity.DomainBase item = DomainLoad();
                        if (item == null)
                        {
                            break;
                        }
                        itemResult[i] = workItemsGroup.QueueWorkItem(new WorkItemCallback(StartThread), item);
                    }
                }
            }
            catch (WorkItemResultException ex)
            {
                // Only WorkItemResultException is caught here; other exceptions reach the caller.
                MessageLog.WriteLog(ex + ex.StackTrace, "ServiceManage/Manage/ThreadStatusTest");
            }
        }
        #endregion

        #region CloseThreadPool
        public void CloseThreadPool()
        {
            try
            {
                while (true)
                {
                    bool Status_AllItemComplete = true;
                    for (int i = 0; i < DomainThreadNum; i++)
                    {
                        // Null slots were never queued and count as done.
                        if (itemResult[i] != null)
                        {
                            if (itemResult[i].IsCompleted == false)
                            {
                                Status_AllItemComplete = false;
                            }
                        }
                    }
                    if (Status_AllItemComplete)
                    {
                        break;
                    }
                    // Unlike StartThread, the sleep is skipped once everything is complete.
                    System.Threading.Thread.Sleep(5 * 1000);
                }
                if (_smartThreadPool != null)
                {
                    _smartThreadPool.Shutdown();
                    // Clearing the field makes a later call skip Shutdown.
                    _smartThreadPool = null;
                }
            }
            catch (Exception ex)
            {
                MessageLog.WriteLog(ex, System.Reflection.MethodBase.GetCurrentMethod().DeclaringType.ToString() + ":" + System.Reflection.MethodBase.GetCurrentMethod().Name);
            }
        }
        #endregion

        #region StatusReset
        /// <summary>
        /// StatusReset
        /// </summary>
        public abstract void StatusReset();
        #endregion

        #region ManageMain
        /// <summary>
        /// ManageMain
        /// </summary>
        public abstract void ManageMain();
        #endregion

        #region ResultAdd
        /// <summary>
        /// ResultAdd
        /// </summary>
        public abstract void ResultAdd(string DomainName);
        #endregion

        #region StartDomainThread
        /// <summary>
        /// StartDomainThread
        /// </summary>
        public abstract object StartDomainThread(object obj);
        #endregion

        #region DomainLog
        /// <summary>
        /// DomainLog
        /// </summary>
        /// <param name="TimeType">begin|end</param>
        public abstract void DomainLog(string Domain, string TimeType);
        #endregion

        #region DomainLoad
        /// <summary>
        /// DomainLoad
        /// </summary>
        /// <returns>Status</returns>
        public abstract Entity.DomainBase DomainLoad();

        #endregion
    }
}
