/*
 * Creates the Lucene analyzer and the index data object by reflection, each from an assembly name
 * and a class name that are both read from ComponentCaching on every call.
 */
using System.Reflection;
using Lucene.Net.Analysis;
using SECaching.ConfigCaching;

namespace DALFactory
{
    public class IndexFactory
    {
        public static Analyzer CreateAnalyzer()
        {
            string assembly = ComponentCaching.IndexAnalyseAssembly;
            string nameClass = ComponentCaching.IndexAnalyseClass;

            // Here the class name is configured as a separate full type name, so it does not have
            // to begin with the assembly name.
            object objType = Assembly.Load(assembly).CreateInstance(nameClass);
            return (Analyzer)objType;
        }

        public static IDAL.IIndexData CreateData()
        {
            string assembly = ComponentCaching.IndexDataAssembly;
            string nameClass = ComponentCaching.IndexDataClass;

            object objType = Assembly.Load(assembly).CreateInstance(nameClass);
            return (IDAL.IIndexData)objType;
        }
    }
}
