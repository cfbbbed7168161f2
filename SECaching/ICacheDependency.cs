using System.Web.Caching;


namespace SECaching
{
    /// <summary>
    /// Lets each source combine all of its cache dependencies into one AggregateCacheDependency.
    /// </summary>
    interface ICacheDependency
    {
        /// <summary>
        /// 返回一个聚合依赖项(System.Web.Caching.AggregateCacheDependency),
        /// 其包含所有缓存依赖项(current dependencies).
        /// </summary>
        /// <returns>AggregateCacheDependency object </returns>
        System.Web.Caching.AggregateCacheDependency GetDependency();
    }
}
