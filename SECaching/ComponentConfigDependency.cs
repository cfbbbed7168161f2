/*
 * Makes a file dependency on one path joined from two app settings.
 */
using System.Configuration;

namespace SECaching
{
    class ComponentConfigDependency : FileDependency
    {
        /// <summary>
        /// No separator is added between the settings, so ConfigPath must end with one.
        /// </summary>
        public ComponentConfigDependency()
            : base(new string[] 
            {
                (ConfigurationManager.AppSettings["ConfigPath"].ToString()
                +
                ConfigurationManager.AppSettings["ComponentConfigFile"].ToString()) 
            })
        {
        }
    }
}
