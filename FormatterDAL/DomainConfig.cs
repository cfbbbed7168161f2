/*
 * Saves a domain's configuration object with BinaryFormatter to a file named after the domain plus
 * ".bin" in the current directory, and loads it back from that file. Write logs errors and returns
 * false, while Read lets exceptions reach the caller.
 */
using System;
using IDAL;
using System.Xml.Serialization;
using System.IO;
using System.Runtime.Serialization.Formatters.Binary;
using Components;
using Entity.Config;
namespace FormatterDAL
{
  internal  class DomainConfig:IDomainConfig
    {
        public Entity.Config.DomainConfigBase Read(string DomainName)
        {
             BinaryFormatter binFormatter = new BinaryFormatter();
             using (FileStream filestream = new FileStream(DomainName + ".bin", FileMode.Open))
             {
                 filestream.Seek(0, SeekOrigin.Begin);
                 // The cast throws if the file holds a different type, and FileMode.Open throws
                 // when the file does not exist.
                 return (DomainConfigBase)binFormatter.Deserialize(filestream);
             }
        }

        public bool Write(Entity.Config.DomainConfigBase Config, string DomainName)
        {
            try
            {
                BinaryFormatter binFormatter = new BinaryFormatter();
                // FileMode.Create replaces any existing file for this domain.
                using (FileStream filestream = new FileStream(DomainName + ".bin", FileMode.Create))
                {
                    binFormatter.Serialize(filestream, Config);
                }
                return true;
            }
            catch (Exception ex)
            {
               // Message and stack trace are logged together under this source tag.
               MessageLog.WriteLog(ex.Message+ex.StackTrace, "DomainConfig/Write");
                return false;
            }
        }
    }
}
