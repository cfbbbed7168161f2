/*
 * Loads and saves the URL assembly settings in the fixed file Assembly/UrlAssembly.xml under
 * ConfigPath, in the same Assembly folder as the other assembly files. Read yields null when the
 * file is missing or cannot be deserialized. Write yields false after logging a failure.
 */
using System;
using System.Configuration;
using IDAL;
using Entity.AssemblyConfig;
using System.IO;
using Components;
namespace XMLDAL
{
    class UrlAssembly:IUrlAssembly
    {

        #region IUrlAssembly 成员

        public UrlAssemblyBase Read()
        {
            if (!File.Exists(ConfigurationManager.AppSettings["ConfigPath"] + "Assembly/UrlAssembly.xml"))
            {
                return null;
            }
            try
            {
                // The cast throws if the file holds another type, and the catch below turns that
                // into null.
                return (UrlAssemblyBase)DBUtility.XMLHelper.Deserialize(ConfigurationManager.AppSettings["ConfigPath"] + "Assembly/UrlAssembly.xml", typeof(UrlAssemblyBase));
            }
            catch (Exception e)
            {
                MessageLog.WriteLog(e, System.Reflection.MethodBase.GetCurrentMethod().DeclaringType.ToString() + ":" + System.Reflection.MethodBase.GetCurrentMethod().Name);
                return null;
            }
        }


        public bool Write(UrlAssemblyBase UrlAssembly)
        {
            try
            {
                Disk.CreateDirectory(ConfigurationManager.AppSettings["ConfigPath"] + "Assembly/");
                return DBUtility.XMLHelper.Serializer(UrlAssembly, ConfigurationManager.AppSettings["ConfigPath"] + "Assembly/UrlAssembly.xml");
            }
            catch (Exception e)
            {
                // Unlike Read, this log entry records the message and stack trace as text under a
                // fixed tag instead of passing the exception object.
                Components.MessageLog.WriteLog(e.Message + e.StackTrace, "UrlAssembly/Write");
                return false;
            }
        }
        #endregion
    }
}
