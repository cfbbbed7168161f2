/*
 * Reads the cached text-parsing assembly configuration and runs one catalogue-matching pass for
 * each configured item, named by that item's Name. StartThread creates no thread. Each pass runs
 * on the caller's thread, one after another, so ManageMain returns only when every pass has
 * finished.
 */
using Components;

namespace AutoMatchManage
{
    public class AutoMatchMain
    {
        /// <summary>
        /// 开始组件
        /// </summary>
        public void ManageMain()
        {
            Entity.AssemblyConfig.TextParsingAssemblyBase assembly = SECaching.ConfigCaching.SearchConfigCaching.TextParsingAssembly();
            // A missing configuration, or one with no items, ends the run without doing any work.
            if (assembly == null)
            {
                return;
            }
            if (assembly.Assemblys.Count == 0)
            {
                return;
            }
            foreach (Entity.AssemblyConfig.AssemblyItemBase parsingType in assembly.Assemblys)
            {
                StartThread(parsingType.Name);
            }
        }

        private object StartThread(object obj)
        {
            // The argument must be a string; any other type makes this cast throw.
            string parsingType = (string)obj;
            AutoMatchThread thread = new AutoMatchThread();
            thread.TaskThreadMain(parsingType);
            return true;
        }

        /// <summary>
        /// 停止组件
        /// </summary>
        public void Stop()
        {            
        }
    }
}
