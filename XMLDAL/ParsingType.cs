/*
 * Keeps one parsing type per file, as ParsingType/<TypeName>.xml under ConfigPath. Write creates
 * the folder and serializes, turning exceptions into false. Read maps a missing or unreadable file
 * to null.
 */
using System;
using IDAL;
using Entity.Config;
using System.Configuration;
using System.IO;
using Components;
namespace XMLDAL
{
    class ParsingType : IParsingType
    {
        #region IParsingType 成员

        private ParsingTypeBase Read(string TypeName)
        {
            // The path depends only on ConfigPath and TypeName, so a TypeName of "html" maps to
            // ParsingType/html.xml.
            string Path = ConfigurationManager.AppSettings["ConfigPath"] + "ParsingType/" + TypeName + ".xml";
            if (!File.Exists(Path))
            {
                return null;
            }
            try
            {
                // Because the cast is explicit, a deserialized object of any other type throws, is
                // logged, and comes back as null.
                return (ParsingTypeBase)DBUtility.XMLHelper.Deserialize(ConfigurationManager.AppSettings["ConfigPath"] + "ParsingType/" + TypeName + ".xml", typeof(ParsingTypeBase));
            }
            catch (Exception e)
            {
                MessageLog.WriteLog(e, System.Reflection.MethodBase.GetCurrentMethod().DeclaringType.ToString() + ":" + System.Reflection.MethodBase.GetCurrentMethod().Name);
                return null;
            }
        }

        public bool Write(ParsingTypeBase ParsingType, string TypeName)
        {
            try
            {
                Disk.CreateDirectory(ConfigurationManager.AppSettings["ConfigPath"] + "ParsingType/");
                // Write must use the same folder and name pattern as Read, so that a saved type
                // can be read back under its TypeName.
                return DBUtility.XMLHelper.Serializer(ParsingType, ConfigurationManager.AppSettings["ConfigPath"] + "ParsingType/" + TypeName + ".xml");
            }
            catch (Exception e)
            {
                Components.MessageLog.WriteLog(e.Message + e.StackTrace, "DomainConfig/Write");
                return false;
            }
            
        }
        #endregion
    }
}
