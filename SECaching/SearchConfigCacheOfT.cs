/*
 * Loads an XML file chosen by Type and Name from the ConfigPath folder, deserializes it to T and
 * keeps it in HttpRuntime.Cache under the key Type+Name with a dependency from DependencyFacade.
 * GetKey checks its arguments, calls init, then reads the cache, logging and returning default(T)
 * on a miss.
 */
using System;
using System.Web;
using System.Reflection;

namespace SECaching
{
    /// <summary>
    /// 对xml数据进行缓存
    /// </summary>
    class SearchConfigCache<T>
    {
        private static void init(string Type, string Name)
        {
            if (HttpRuntime.Cache[Type + Name] == null)
            {
                lock (Pool.Locker.GetLocker(Type,Name))
                {
                    string tmpSystemPath = System.Configuration.ConfigurationManager.AppSettings["ConfigPath"].ToString();    
                    // Parts are joined directly, so ConfigPath "D:/cfg/", Type "Search", Name
                    // "Main" gives "D:/cfg/Search/Main.xml".
                    string filepath=tmpSystemPath+Type+"/"+Name+".xml";
                    if (!System.IO.File.Exists(filepath))
                    {
                        // With no file nothing is cached, so GetKey logs a miss.
                        return;
                    }
                    System.Web.Caching.AggregateCacheDependency dependency =
                         DependencyFacade.GetSearchConfigDependency(Type, Name);

                    HttpRuntime.Cache.Insert(Type + Name, 
                        DBUtility.XMLHelper.Deserialize(tmpSystemPath + Type + "/" + Name + ".xml",
                        typeof(T)), dependency);
                }
            }
        }

        public static T GetKey(string Type, string Name)
        {
            // Null or empty parts return default(T) without touching the cache.
            if (string.IsNullOrEmpty(Type) || string.IsNullOrEmpty(Name))
            {
                return default(T);
            }
            init(Type, Name);
            // The entry can be absent here if the file was missing or the entry was removed after
            // init.
            T obj = (T)HttpRuntime.Cache[Type + Name];
            if (obj != null)
            {
                return obj;
            }
            else
            {
                Components.MessageLog.WriteLog("在缓冲区没有找到需要的键:" + Type + Name + "，可能是键名称错误，或配置文件中无此项！", MethodInfo.GetCurrentMethod().DeclaringType.ToString() + ":" + MethodInfo.GetCurrentMethod().Name);
                return default(T);
            }
        }
    }
}
