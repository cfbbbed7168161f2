/*
 * Stores and loads one domain's configuration as DomainConfig/<DomainName>.xml under ConfigPath.
 * Write creates the folder and then serializes, while Read checks that the file exists before
 * deserializing. Both turn errors into a plain result: false from Write and null from Read.
 */
using System;
using System.Configuration;
using IDAL;
using Entity.Config;
using System.IO;
using Components;
namespace XMLDAL
{
    public class DomainConfig : IDomainConfig
    {
        #region IDomainConfig 成员

        private DomainConfigBase Read(string DomainName)
        {
            // A missing file returns null without calling the deserializer, so null from Read
            // means either that no file exists or that loading failed.
            if (!File.Exists(ConfigurationManager.AppSettings["ConfigPath"] + "DomainConfig/" + DomainName + ".xml"))
            {
                return null;
            }
            try
            {
                // The explicit cast throws InvalidCastException if the deserialized object is of
                // another type, and the catch below turns that into null.
                return (DomainConfigBase)DBUtility.XMLHelper.Deserialize(ConfigurationManager.AppSettings["ConfigPath"] + "DomainConfig/" + DomainName + ".xml", typeof(DomainConfigBase));
            }
            catch (Exception e)
            {
                MessageLog.WriteLog(e,System.Reflection.MethodBase.GetCurrentMethod().DeclaringType.ToString() + ":" + System.Reflection.MethodBase.GetCurrentMethod().Name);
                return null;
            }
        }

        public bool Write(DomainConfigBase Config, string DomainName)
        {
            try
            {
                Disk.CreateDirectory(ConfigurationManager.AppSettings["ConfigPath"] + "DomainConfig/");
                return  DBUtility.XMLHelper.Serializer(Config, ConfigurationManager.AppSettings["ConfigPath"] + "DomainConfig/" + DomainName + ".xml");
            }
            catch(Exception e)
            {
                Components.MessageLog.WriteLog(e.Message+ e.StackTrace, "DomainConfig/Write");
                return false;
            }
        }
        #endregion
    }
}
