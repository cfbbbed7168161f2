/*
 * Saves the whole catalog-assembly list as one fixed file, CatalogAssembly.xml, in the same
 * Catalog folder as the named catalog files, so every call targets that one path.
 */
using System;
using System.Collections.Generic;
using System.Configuration;
using IDAL.AutoMatch;
using Entity.AutoMatch;
using Components;
namespace XMLDAL.AutoMatch
{
    class CatalogAssembly:ICatalogAssembly
    {
        #region ICatalogAssembly 成员

        public bool Write(List<CatalogAssemblyBase> CatalogAssemblys)
        {
            try
            {
                // The folder is created before serializing so the write has a directory to land
                // in. The folder name has no trailing slash, so ConfigPath must supply the
                // separator.
                Disk.CreateDirectory(ConfigurationManager.AppSettings["ConfigPath"] + "Catalog");
                return DBUtility.XMLHelper.Serializer(CatalogAssemblys, ConfigurationManager.AppSettings["ConfigPath"] + "Catalog/CatalogAssembly.xml");
            }
            catch (Exception e)
            {
                // A failure is logged with the declaring type and method name, then turned into
                // false instead of propagating.
                MessageLog.WriteLog(e, System.Reflection.MethodBase.GetCurrentMethod().DeclaringType.ToString() + ":" + System.Reflection.MethodBase.GetCurrentMethod().Name);
                return false;
            }
        }

        #endregion
    }
}
