/*
 * Loads the component settings file into a cached key/value dictionary and answers lookups from
 * it. GetKey calls init first, and init reads the XML at ConfigPath plus ComponentConfigFile only
 * while the cache holds no "ComponentConfig" entry. That entry is tied to the component-config
 * dependency, so a changed file forces a reload on the next lookup.
 */
using System.Collections.Generic;

using System.Reflection;
using System.Configuration;
using System.Data;
using System.Web.Caching;
using Entity.AssemblyConfig;
using Entity.AutoMatch;
using Components;
namespace SECaching
{
    /// <summary>
    /// 组件config缓冲
    /// </summary>
    internal class ComponentCache 
    {
        private static void init()
        {
            if (System.Web.HttpRuntime.Cache["ComponentConfig"] == null)
            {
                AggregateCacheDependency dependency = DependencyFacade.GetComponentConfigDependency();


                DataSet ds = new DataSet();
                ds.ReadXml(ConfigurationManager.AppSettings["ConfigPath"].ToString() + ConfigurationManager.AppSettings["ComponentConfigFile"]);

                Dictionary<string, string> config = new Dictionary<string, string>();

                // Rows come from the DataSet's second table (index 1), which must have key and
                // value columns; when a key repeats, the first row wins, e.g. LogPath=a then
                // LogPath=b keeps a.
                foreach (DataRow item in ds.Tables[1].Rows)
                {
                    if (!config.ContainsKey(item["key"].ToString()))
                    {
                        config.Add(item["key"].ToString(), item["value"].ToString());
                    }
                }
                System.Web.HttpRuntime.Cache.Insert("ComponentConfig",config, dependency);
            }
        }
        /// <summary>
        /// 根据key获取
        /// </summary>
        /// <param name="key"></param>
        /// <returns></returns>
        public static string GetKey(string key)
        {
            init();
           Dictionary<string, string> config = (Dictionary<string, string>)System.Web.HttpRuntime.Cache["ComponentConfig"];
           if (config.ContainsKey(key))
           {
               return config[key];
           }
           else
           {
               // Missing keys are logged and return null rather than throwing; the lookup is
               // case-sensitive.
               MessageLog.WriteLog("在缓冲区没有找到需要的键:" + key + "，可能是键名称错误，或配置文件中无此项！", MethodBase.GetCurrentMethod().DeclaringType.ToString() + ":" + MethodBase.GetCurrentMethod().Name);
               return null;
           }
           

        }
    }
}
