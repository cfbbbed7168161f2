/*
 * Creates cache-dependency objects by reflection from the assembly named in the
 * CacheDependencyAssembly setting, looking up the class as that assembly name, a dot and the class
 * name. ComponentConfigDependency is built with its parameterless constructor and
 * SearchConfigDependency with its (Type, Name) constructor; DependencyFacade calls these only when
 * the setting is non-empty.
 */
using System;

using System.Configuration;
using System.Reflection;
namespace SECaching
{
    internal static class DependencyAccess
    {
        //缓冲配置依赖实例化
        public static ICacheDependency CreateComponentConfig()
        {
            return LoadInstance("ComponentConfigDependency");
        }
        //配置文件依赖实例化
        public static ICacheDependency CreateSearchConfig(string Type,string Name)
        {
            return LoadInstance("SearchConfigDependency", Type, Name);
        }
        private static ICacheDependency LoadInstance(string className, string Type, string Name)
        {

            string path = ConfigurationManager.AppSettings["CacheDependencyAssembly"];
            string typeName = path + "." + className;
            // The type name is matched ignoring case here; if no type matches, CreateInstance
            // returns null and the caller's GetDependency call throws.
            return
                (ICacheDependency)Assembly.Load(path).CreateInstance(typeName, true, System.Reflection.BindingFlags.Default, null,
                 new object[2] { Type, Name },
                 null,
                 null);

        }
        private static ICacheDependency LoadInstance(string className)
        {

            string path = ConfigurationManager.AppSettings["CacheDependencyAssembly"];
            string typeName = path + "." + className;
            return (ICacheDependency)Assembly.Load(path).CreateInstance(typeName);
        }

    }
}
