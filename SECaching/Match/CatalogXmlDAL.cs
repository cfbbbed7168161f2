/*
 * Stores each catalog as a serialized List<CatalogBase> at ConfigPath + "Catalog/" + name +
 * ".xml"; with ConfigPath "D:\cfg\", catalog "shoes" maps to "D:\cfg\Catalog/shoes.xml", so
 * ConfigPath must end with a separator. Reader returns null for a missing file and for a file that
 * fails to deserialize, and Write returns false on any exception; exceptions are logged in both
 * methods.
 */
using System;
using System.Collections.Generic;

using System.IO;
using System.Reflection;
using Entity.AutoMatch;
using Components;
using DBUtility;
using Entity.SearchConfig;
using IDAL;
using System.Configuration;
using SECaching.ConfigCaching;
namespace SECaching.Match
{
    /// <summary>
    /// 使用xml文件作为存取分类的方式
    /// </summary>
    public class CatalogXmlDAL:ICatalog
    {

        #region ICatalog 成员
        /// <summary>
        /// 读取
        /// </summary>
        /// <param name="CatalogName"></param>
        /// <returns></returns>
        public List<CatalogBase> Reader(string CatalogName)
        {
            string path = System.Configuration.ConfigurationManager.AppSettings["ConfigPath"] + "Catalog/" + CatalogName + ".xml";

            if (!File.Exists(path))
                return null;
            try
            {
                return (List<CatalogBase>)XMLHelper.Deserialize(path, typeof(List<CatalogBase>));
            }
            catch (Exception e)
            {
                MessageLog.WriteLog(e, MethodBase.GetCurrentMethod().DeclaringType.ToString() + ":" + MethodBase.GetCurrentMethod().Name);
                return null;
            }
        }
        /// <summary>
        /// 写入
        /// </summary>
        /// <param name="Catalogs"></param>
        /// <param name="CatalogName"></param>
        /// <returns></returns>
        public bool Write(List<CatalogBase> Catalogs, string CatalogName)
        {
            try
            {
                string path = ConfigurationManager.AppSettings["ConfigPath"] + "Catalog/" + CatalogName + ".xml";
                Disk.CreateDirectory(Path.GetDirectoryName(path));
                // Returns whatever XMLHelper.Serializer reports; only an exception is turned into
                // false here.
                return XMLHelper.Serializer(Catalogs, path);

            }
            catch (Exception e)
            {
                MessageLog.WriteLog(e.Message + e.StackTrace, "DomainConfig/Write");
                return false;
            }
        }

        #endregion
    }
}
