/*
 * Gives cache-insert code an AggregateCacheDependency for either the component settings or one
 * search-config file, or null when CacheDependencyAssembly is not set, in which case Cache.Insert
 * adds the entry with no dependency and it stays until evicted or removed.
 */
using System;

using System.Web.Caching;
using System.Configuration;

namespace SECaching
{
    /// <summary>
    /// 缓冲依赖外观类
    /// </summary>
    public static class DependencyFacade
    {

        /// <summary>
        /// 获取搜索配置依赖
        /// </summary>
        /// <returns>搜索配置依赖</returns>
        public  static AggregateCacheDependency GetSearchConfigDependency(string Type, string Name)
        {
            if (!string.IsNullOrEmpty(path))
            {
                return DependencyAccess.CreateSearchConfig(Type, Name).GetDependency();
            }
            return null;
        }
        /// <summary>
        /// 获取组件配置依赖
        /// </summary>
        /// <returns>组件配置依赖</returns>
        public static AggregateCacheDependency GetComponentConfigDependency()
        {
            if (!string.IsNullOrEmpty(path))
            {
                return DependencyAccess.CreateComponentConfig().GetDependency();
            }
            return null;
        }

        /// <summary>
        /// Read once when the class is first used; later changes to the setting are not seen.
        /// </summary>
        private static readonly string path = ConfigurationManager.AppSettings["CacheDependencyAssembly"];

    }

}
