/*
 * Base for cache dependencies on database tables: the constructor adds one SqlCacheDependency for
 * each table named in a comma-separated setting, all against the database entry named by
 * CacheDatabaseName. GetDependency returns the combined object.
 */
using System;

using System.Web.Caching;
using System.Configuration;

namespace SECaching
{
    /// <summary>
    /// 数据库表依赖抽象类
    /// </summary>
    internal abstract class TableDependency : ICacheDependency
    {
        protected char[] configurationSeparator = new char[] { ',' };
        //依赖体
        protected AggregateCacheDependency dependency = new AggregateCacheDependency();
        /// <summary>
        /// 初始化依赖
        /// </summary>
        /// <param name="configKey">配置文件关键字：名称
        /// 配置文件添加形式 <add key="CacheDatabaseName" value="SearchDb"/>
        /// </param>
        protected TableDependency(string configKey)
        {
            string dbName = ConfigurationManager.AppSettings["CacheDatabaseName"];
            string tableName = ConfigurationManager.AppSettings[configKey];
            // Names are not trimmed, so "Domain, Url" yields "Domain" and " Url"; a missing
            // configKey setting makes Split throw NullReferenceException.
            string[] tables = tableName.Split(configurationSeparator);
            foreach (string table in tables)
            {
                dependency.Add(new SqlCacheDependency(dbName, table));
            }
        }

        #region ICacheDependency 成员
        /// <summary>
        /// 返回依赖体
        /// </summary>
        /// <returns></returns>
        public AggregateCacheDependency GetDependency()
        {
            return dependency;
        }

        #endregion
    }
}
