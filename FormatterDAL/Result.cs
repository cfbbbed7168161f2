/*
 * Saves a DataTable as a binary-serialized file under the configured ResultSavePath and returns
 * the relative path, which ReadResult later joins to the same root to load the table. The path is
 * built from the parsing type, the current date and time, and a Guid.
 */
using System;
using System.Data;
using System.IO;
using System.Runtime.Serialization.Formatters.Binary;
using Components;
using ConfigCaching = SECaching.ConfigCaching;
namespace FormatterDAL
{
    public class Result
    {
        public string ResultAdd(DataTable Table, string ParsingType)
        {
            try
            {

                BinaryFormatter binFormatter = new BinaryFormatter();
                string FilePath = CreateSavePath(ParsingType);
                Disk.CreateDirectory(ConfigCaching.ComponentCaching.ResultSavePath + FilePath);
                using (FileStream filestream = new FileStream(ConfigCaching.ComponentCaching.ResultSavePath + FilePath, FileMode.Create))
                {
                    binFormatter.Serialize(filestream, Table);
                }
                return FilePath;
            }
            catch (Exception ex)
            {
                // Errors are logged and turned into an empty string, which is how a caller tells a
                // failed save from a saved path.
                MessageLog.WriteLog(ex.Message + ex.StackTrace, "Result/ResultAdd");
                return "";
            }
        }
        public DataTable ReadResult(string ParsingType)
        {
            // Always returns null; only the overload taking a path reads data.
            return null;
        }
        public DataTable ReadResult(string FilePath, string ParsingType)
        {
            BinaryFormatter binFormatter = new BinaryFormatter();
            using (FileStream filestream = new FileStream(ConfigCaching.ComponentCaching.ResultSavePath + FilePath, FileMode.Open))
            {
                filestream.Seek(0, SeekOrigin.Begin);
                return (DataTable)binFormatter.Deserialize(filestream);
            }
        }
        private string CreateSavePath(string ParsingType)
        {
            // Date and time text follow the current culture; if the short time reads 09:05 and the
            // millisecond is 7, the name begins 09057_, and the Guid adds 32 hex digits with no
            // hyphens.
            DateTime Now = System.DateTime.Now;
            // A Guid ends the name, so two saves in the same millisecond get files of their own.
            return ParsingType + @"\" + Now.ToShortDateString() + @"\" +Now.ToShortTimeString().Replace(":","")+Now.Millisecond+ "_" + Guid.NewGuid().ToString("N") + ".bin";
        }
    }
}
