/*
 * Writes one object's configuration to ConfigPath + "BerkeleyDB/" + ObjectName + ".xml", creating
 * the folder first. It returns the serializer's result, and any exception becomes false.
 */
using System;
using System.Configuration;
using IDAL;
using Entity.BerkeleyDB;
using Components;
namespace XMLDAL.BerkeleyDB
{
    class BerkeleyDB
    {
        #region  成员

        public bool Write(ObjectConfigBase Config, string ObjectName)
        {
            try
            {
                Disk.CreateDirectory(ConfigurationManager.AppSettings["ConfigPath"] + "BerkeleyDB/");
                return DBUtility.XMLHelper.Serializer(Config, ConfigurationManager.AppSettings["ConfigPath"] + "BerkeleyDB/" + ObjectName + ".xml");
            }
            catch (Exception e)
            {
                // The log entry holds the exception message followed by its stack trace as plain
                // text.
                Components.MessageLog.WriteLog(e.Message + e.StackTrace, "DomainConfig/Write");
                return false;
            }
        }
        #endregion
    }
}
