/*
 * Maps a file type to its configured analyzer class name, loads the assembly named by the text
 * before the first dot and creates that class; returns null when nothing is configured.
 */
using System;
using SECaching.ConfigCaching;
using System.Reflection;

namespace AnalysisManage
{
    public class AnalyseFactory
    {
        public static IAnalyzer GetAnalyzer(string type)
        {
            string ClassName = ComponentCaching.AnalyseClass(type);
            if (!string.IsNullOrEmpty(ClassName))
            {
                return (IAnalyzer)Assembly.Load(ClassName.Split(".".ToCharArray())[0]).CreateInstance(ClassName);
            }
            return null;
        }
    }
}
