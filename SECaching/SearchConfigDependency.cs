using System;

using System.Configuration;

namespace SECaching
{
    /// <summary>
    /// 配置文件依赖
    /// </summary>
    internal class SearchConfigDependency : FileDependency
    {
        /// <summary>        
        /// <param name="Type">类型</param>
        /// <param name="Name">名称</param>
        public SearchConfigDependency(string Type, string Name)
            : base(new string[1] { ConfigurationManager.AppSettings["ConfigPath"].ToString() + Type + "/" + Name + ".xml" })
        {
            
        }
    }
}
