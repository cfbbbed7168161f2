/*
 * Runs indexing for each configured text-parsing type. ManageMain reads the assembly list from the
 * search config cache and, while the index service status flag is true, passes each item's name to
 * StartThread. StartThread is called directly, so each type's IndexThread loop finishes on the
 * calling thread before the next type starts. Exceptions are logged with the declaring type and
 * method name, not rethrown.
 */
using System;
using System.Reflection;

using Amib.Threading;

using Entity.AssemblyConfig;

using Components;

using SECaching.ConfigCaching;

using BLL;

namespace IndexManage
{
    public class IndexMain
    {
        private IWorkItemResult[] itemResult;
        private SmartThreadPool _smartThreadPool;
        private IWorkItemsGroup workItemsGroup;
        private int indexThreadNum;

        public IndexMain()
        {
            indexThreadNum = ComponentCaching.IndexThreadNum;
        }

        public void ManageMain()
        {
            try
            {
                _smartThreadPool = new SmartThreadPool();//创建线程池
                // Resizing the null array allocates indexThreadNum slots, each null until a work
                // result is stored.
                Array.Resize(ref itemResult, indexThreadNum);
                workItemsGroup = _smartThreadPool.CreateWorkItemsGroup(indexThreadNum);//创建线程组

                TextParsingAssembly tpa = new TextParsingAssembly();
                TextParsingAssemblyBase parsingTypes = SearchConfigCaching.TextParsingAssembly();
                // With no assembly list, or an empty one, nothing is indexed.
                if (parsingTypes == null)
                    return;
                if (parsingTypes.Assemblys.Count == 0)
                    return;

                foreach (AssemblyItemBase item in parsingTypes.Assemblys)
                {
                    if (ComponentCaching.IndexServiceStatus == true)
                        StartThread(item.Name);
                }
            }
            catch (Exception ex)
            {
                MessageLog.WriteLog(ex, MethodBase.GetCurrentMethod().DeclaringType.ToString() + ":" + MethodBase.GetCurrentMethod().Name);
            }
        }

        /// <summary>
        /// Returns the first slot that is null or whose work item has completed, or -1 when all are
        /// busy; with three slots, slot 0 running and slot 1 null, it returns 1.
        /// </summary>
        private int ThreadStatusTest()
        {
            int taskNum = -1;
            for (int i = 0; i < indexThreadNum; i++)
            {
                if (itemResult[i] != null)
                {
                    if (!itemResult[i].IsCompleted)
                        continue;
                    else
                        taskNum = i;
                    break;
                }
                else
                {
                    taskNum = i;
                    break;
                }
            }
            return taskNum;
        }

        private object StartThread(object obj)
        {
            string DataType = (string)obj;
            IndexThread it = new IndexThread();
            it.TaskThreadMain(DataType);
            return true;
        }

        public void Stop()
        {
            ComponentCaching.StopIndexService();
        }
    }
}
