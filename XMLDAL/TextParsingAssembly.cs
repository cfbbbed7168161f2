/*
 * Holds the text-parsing assembly settings in one fixed file, Assembly/TextParsingAssembly.xml
 * under ConfigPath. Write creates the Assembly folder and serializes the object, and Read
 * deserializes it after checking that the file exists. Errors are logged with the type and method
 * name and come back as false or null.
 */
using System;
using System.Configuration;
using IDAL;
using Entity.AssemblyConfig;
using System.IO;
using Components;
namespace XMLDAL
{
    class TextParsingAssembly : ITextParsingAssembly
    {

        #region ITextParsingAssembly 成员

        private TextParsingAssemblyBase Read()
        {
            // Returning before the try block keeps a missing file from being logged as an error.
            if (!File.Exists(ConfigurationManager.AppSettings["ConfigPath"] + "Assembly/TextParsingAssembly.xml"))
            {
                return null;
            }
            try
            {
                return (TextParsingAssemblyBase)DBUtility.XMLHelper.Deserialize(ConfigurationManager.AppSettings["ConfigPath"] + "Assembly/TextParsingAssembly.xml", typeof(TextParsingAssemblyBase));
            }
            catch (Exception e)
            {
                MessageLog.WriteLog(e, System.Reflection.MethodBase.GetCurrentMethod().DeclaringType.ToString() + ":" + System.Reflection.MethodBase.GetCurrentMethod().Name);
                return null;
            }
        }


        public bool Write(TextParsingAssemblyBase TextAssembly)
        {
            try
            {
                // The folder name has no trailing slash, so ConfigPath must end in a separator for
                // the file to land inside this folder.
                Disk.CreateDirectory(ConfigurationManager.AppSettings["ConfigPath"] + "Assembly");
                return DBUtility.XMLHelper.Serializer(TextAssembly, ConfigurationManager.AppSettings["ConfigPath"] + "Assembly/TextParsingAssembly.xml");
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
