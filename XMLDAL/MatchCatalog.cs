/*
 * Keeps the list of match-catalog assemblies in the single file Assembly/MatchCatalogAssembly.xml
 * under ConfigPath. Read returns null when the file is absent or cannot be loaded. Write creates
 * the Assembly folder before serializing and returns false on any exception.
 */
using System;
using System.Collections.Generic;
using IDAL;
using System.Configuration;
using Entity.AutoMatch;
using System.IO;
using Components;
namespace XMLDAL
{
    public class MatchCatalog : IMatchCatalog
    {
        #region IMatchCatalog 成员

        public List<CatalogAssemblyBase> Read()
        {
            // Null here signals that nothing has been saved yet, so callers must check for it
            // before iterating the list.
            if (!File.Exists(ConfigurationManager.AppSettings["ConfigPath"] + "Assembly/MatchCatalogAssembly.xml"))
            {
                return null;
            }
            try
            {
                return (List<CatalogAssemblyBase>)DBUtility.XMLHelper.Deserialize(ConfigurationManager.AppSettings["ConfigPath"] + "Assembly/MatchCatalogAssembly.xml", typeof(List<CatalogAssemblyBase>));
            }
            catch (Exception e)
            {
                MessageLog.WriteLog(e, System.Reflection.MethodBase.GetCurrentMethod().DeclaringType.ToString() + ":" + System.Reflection.MethodBase.GetCurrentMethod().Name);
                return null;
            }
        }


        public bool Write(List<CatalogAssemblyBase> MatchCatalogs)
        {
            try
            {
                Disk.CreateDirectory(ConfigurationManager.AppSettings["ConfigPath"] + "Assembly/");
                // This is the same path string as in Read; both must change together, or saved
                // lists will no longer be found.
                return DBUtility.XMLHelper.Serializer(MatchCatalogs, ConfigurationManager.AppSettings["ConfigPath"] + "Assembly/MatchCatalogAssembly.xml");
            }
            catch (Exception e)
            {
                Components.MessageLog.WriteLog(e.Message + e.StackTrace, "UrlAssembly/Write");
                return false;
            }
        }

        #endregion
    }
}
