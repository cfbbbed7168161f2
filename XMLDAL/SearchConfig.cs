/*
 * Saves and loads search settings keyed by a parsing-type name, one file per name at
 * SearchConfig/<name>.xml under ConfigPath. Read returns null for a missing or unreadable file.
 * Write creates the folder, serializes, and returns false after logging any exception.
 */
using System;
using System.IO;
using System.Configuration;
using IDAL;
using Entity.SearchConfig;
using Components;
using Entity.Config;
namespace XMLDAL
{
    public class SearchConfig:ISearchConfig
    {
        #region ISearchConfig 成员

        /// <summary>
        /// The ParsingType string is used only as a file name, so passing the same value to Write
        /// and Read reaches the same file.
        /// </summary>
        public  SearchConfigBase Read(string ParsingType)
        {
            if (!File.Exists(ConfigurationManager.AppSettings["ConfigPath"] + "SearchConfig/" + ParsingType+ ".xml"))
            {
                return null;
            }
            try
            {
                return (SearchConfigBase)DBUtility.XMLHelper.Deserialize(ConfigurationManager.AppSettings["ConfigPath"] + "SearchConfig/" + ParsingType + ".xml", typeof(SearchConfigBase));
            }
            catch (Exception e)
            {
                Components.MessageLog.WriteLog(e, System.Reflection.MethodBase.GetCurrentMethod().DeclaringType.ToString() + ":" + System.Reflection.MethodBase.GetCurrentMethod().Name);
                return null;
            }
        }

        /// <summary>
        /// Unlike the other named writers in this layer, this one takes the name first and the
        /// object second.
        /// </summary>
        public bool Write(string ParsingType, SearchConfigBase SearchConfig)
        {
            try
            {
                Disk.CreateDirectory(ConfigurationManager.AppSettings["ConfigPath"] + "SearchConfig/");
                return DBUtility.XMLHelper.Serializer(SearchConfig, ConfigurationManager.AppSettings["ConfigPath"] + "SearchConfig/" + ParsingType + ".xml");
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
