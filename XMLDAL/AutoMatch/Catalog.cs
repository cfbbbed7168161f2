/*
 * Saves a list of catalog entries as XML in the Catalog folder under the configured ConfigPath,
 * one file per name. Any exception is logged and reported as false.
 */
using System;
using System.Collections.Generic;
using System.Configuration;
using IDAL.AutoMatch;
using Entity.AutoMatch;
using Components;
namespace XMLDAL.AutoMatch
{
    public class Catalog : ICatalog
    {
        #region ICatalog 成员

        public bool Write(List<CatalogBase> Catalogs, string Name)
        {
            try
            {
                Disk.CreateDirectory(ConfigurationManager.AppSettings["ConfigPath"] + "Catalog");
                // ConfigPath must end in a separator: with "cfg/" and Name "books" the target is
                // "cfg/Catalog/books.xml".
                return DBUtility.XMLHelper.Serializer(Catalogs, ConfigurationManager.AppSettings["ConfigPath"] + "Catalog/" + Name + ".xml");
            }
            catch (Exception e)
            {
                MessageLog.WriteLog(e, System.Reflection.MethodBase.GetCurrentMethod().DeclaringType.ToString() + ":" + System.Reflection.MethodBase.GetCurrentMethod().Name);
                return false;
            }
        }

        #endregion
    }
}
