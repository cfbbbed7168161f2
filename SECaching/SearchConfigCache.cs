/*
 * Loads configuration objects from XML files laid out as ConfigPath + Type + "/" + Name + ".xml"
 * and caches each under Type + Name, e.g. ("ParsingType", "news") under "ParsingTypenews". GetKey
 * calls init, which deserializes the file into ClassType only when nothing is cached, under a lock
 * per Type + Name. When dependencies are configured, the entry is tied to that file, so an edit
 * evicts it and the next GetKey reloads.
 */
using System;

using System.Web.Caching;
using System.IO;
using Components;
using DBUtility;
using System.Reflection;
using System.Configuration;
namespace SECaching
{
    /// <summary>
    /// 配置文件缓冲
    /// </summary>
    internal class SearchConfigCache 
    {

        /// <summary>
        /// 如果配置文件已发生改动则重新加载
        /// 加载格式 Searchconfig/Type/Name.xml
        /// </summary>
        /// <param name="Type"></param>
        /// <param name="Name"></param>
        private static void init(string Type, string Name, Type ClassType)
        {


            if (System.Web.HttpRuntime.Cache[Type + Name] == null)
            {
                lock (Pool.Locker.GetLocker(Type, Name))
                {
                    string path = ConfigurationManager.AppSettings["ConfigPath"].ToString();
                    if (!File.Exists(path + Type + "/" + Name + ".xml"))//路径不存在则返回
                        return;

                    AggregateCacheDependency dependency = DependencyFacade.GetSearchConfigDependency(Type, Name);
                    // ClassType matters only on this load, and a later GetKey with a different
                    // ClassType gets the object already cached. Exceptions from
                    // XMLHelper.Deserialize are not caught here.
                    System.Web.HttpRuntime.Cache.Insert(Type + Name, XMLHelper.Deserialize(path + Type + "/" + Name + ".xml", ClassType), dependency);
                }
            }


        }
        /// <summary>
        /// 获取缓冲项
        /// </summary>
        /// <param name="Type"></param>
        /// <param name="Name"></param>
        /// <returns>失败返回NULL</returns>
        public static object GetKey(string Type,string Name,Type ClassType)
        {


            if (string.IsNullOrEmpty(Type) || string.IsNullOrEmpty(Name))
            {
                return null;
            }
            init(Type, Name, ClassType);
            object value = System.Web.HttpRuntime.Cache[Type + Name];
            if (value != null)
                return value;
            else
            {
                MessageLog.WriteLog("在缓冲区没有找到需要的键:" + Type + Name + "，可能是键名称错误，或配置文件中无此项！", MethodBase.GetCurrentMethod().DeclaringType.ToString() + ":" + MethodBase.GetCurrentMethod().Name);
                return null;
            }
        }
    }
}
