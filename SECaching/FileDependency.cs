/*
 * Base for cache dependencies built from a list of files; the constructor assembles one
 * AggregateCacheDependency and GetDependency returns that same object. Files that do not exist are
 * logged and skipped, so with none present the dependency is empty and file edits never evict the
 * entry.
 */
using System.Web.Caching;
using System.IO;
using Components;
using System.Reflection;
namespace SECaching
{
    /// <summary>
    /// 文件依赖基类
    /// </summary>
    internal abstract class FileDependency : ICacheDependency
    {
        protected char[] configurationSeparator = new char[] { ',' };
        //依赖体
        protected AggregateCacheDependency dependency = new AggregateCacheDependency();
        /// <summary>
        /// 初始化依赖，DependencyFiles为需要 依赖的文件列表。
        /// </summary>
        /// <param name="DependencyFiles"></param>
         protected FileDependency(string[] DependencyFiles)
        {
            if (DependencyFiles != null)
            {
                foreach (string s in DependencyFiles)
                {
                    if (File.Exists(s))
                    {
                        dependency.Add(new CacheDependency(s));
                    }
                    else
                    {
                        MessageLog.WriteLog("文件缓冲依赖文件未找到，文件名：" + s, MethodBase.GetCurrentMethod().DeclaringType.ToString() + ":" + MethodBase.GetCurrentMethod().Name);
                    }
                }
            }
        }
         /// <summary>
         /// 返回依赖体
         /// </summary>
         /// <returns></returns>
        public AggregateCacheDependency GetDependency()
        {
            // ASP.NET allows a dependency object on only one cache entry, so each Insert needs a
            // fresh instance; DependencyAccess creates one per call.
            return dependency;
        }
    }
}
