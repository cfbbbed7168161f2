/*
 * Writes an object to a file as XML and reads one back, building an XmlSerializer for the object's
 * runtime type or for the type passed in.
 */
using System;
using System.IO;
using System.Xml.Serialization;

namespace DBUtility
{
    /// <summary>
    /// XML 序列化帮助类
    /// </summary>
    public class XMLHelper
    {
        public static bool Serializer(object obj, string path)
        {
            // FileMode.Create overwrites any existing file.
            using (FileStream fs = new FileStream(path, FileMode.Create))
            {
                new XmlSerializer(obj.GetType()).Serialize(fs, obj);
            }
            return true;
        }

        public static object Deserialize(string path, Type type)
        {
            // FileShare.ReadWrite lets the file be read while another stream still has it open for
            // writing.
            using (FileStream fs = new FileStream(path, FileMode.Open, FileAccess.Read, FileShare.ReadWrite))
            {
                return new XmlSerializer(type).Deserialize(fs);
            }
        }
    }
}
