/*
 * Static helpers around System.IO to create directories and empty files, check free drive space,
 * and read, write and delete text files. They share no state. ReadFile and CreateDefaultXml always
 * use the gb2312 encoding, while SaveFile takes the encoding name from its caller.
 */
using System;
using System.Text;
using System.IO;

namespace Components
{
    /// <summary>
    /// 读写磁盘文件
    /// </summary>
    public class Disk
    {
        /// <summary>
        /// 建立目录
        /// </summary>
        /// <param name="strPath"></param>
        /// <returns></returns>
        public static bool CreateDirectory(string strPath)
        {
            // GetDirectoryName takes the parent folder of the path, so "C:\a\b.txt" creates
            // "C:\a".
            string DirectoryPath = Path.GetDirectoryName(strPath);
            try
            {
                if (strPath != "" && !Directory.Exists(DirectoryPath))
                {
                    Directory.CreateDirectory(DirectoryPath);
                }
                // Returns true also when the folder already exists or strPath is empty.
                return true;
            }
            catch (Exception)
            {
                // Any exception from creating the folder becomes false instead of propagating.
                return false;
            }
        }
        /// <summary>
        /// 磁盘检测
        /// </summary>
        /// <returns></returns>
        public static bool DiskFreeSpaceCheck(string FilePath)
        {
            // Keeps the drive letter before the colon, so "D:\data" checks drive "D". A path
            // without a colon (Unix) is checked as it is.
            if (FilePath.IndexOf(":") > 0) FilePath = FilePath.Substring(0, FilePath.IndexOf(":"));
            DriveInfo drive = new DriveInfo(FilePath);

            // Only free space strictly above 200,000,000 bytes passes; exactly that amount returns
            // false.
            if (drive.TotalFreeSpace > 200000000)  //200M
            {
                return true;
            }
            return false;
        }
        /// <summary>
        /// 读取文件
        /// </summary>
        /// <param name="strFileName"></param>
        /// <returns></returns>
        public static string ReadFile(string strFileName)
        {
            // A missing file yields "", so callers cannot tell it apart from an empty file.
            string strContent = "";
            if (File.Exists(strFileName))
            {
                StreamReader srdFile = new StreamReader(strFileName, Encoding.GetEncoding("gb2312"));
                strContent = srdFile.ReadToEnd();
                srdFile.Close();
            }
            return strContent;
        }

        public static void DelFile(string strFileName)
        {
            if (File.Exists(strFileName))
            {
                File.Delete(strFileName);
            }
        }
        /// <summary>
        /// 保存内容为文件
        /// </summary>
        /// <param name="strFileName"></param>
        /// <param name="strText"></param>
        /// <param name="strEncode"></param>
        /// <returns></returns>
        public static bool SaveFile(string strFileName, string strText, string strEncode)
        {
            // Empty text returns false and leaves any existing file untouched; null text throws
            // here.
            if (strText.Length < 1)
            {
                return false;
            }
            StreamWriter Writer;
            // The false append flag overwrites an existing file instead of adding to it.
            Writer = new StreamWriter(strFileName, false, Encoding.GetEncoding(strEncode));
            Writer.Write(strText);
            Writer.Close();
            return true;
        }

        public static bool FileExist(string strPath)
        {
            return File.Exists(strPath);
        }

        public static string CheckAndCreateFile(string strFileName, bool boolDelExist)
        {
            if (File.Exists(strFileName))
            {
                // An existing file is kept unless boolDelExist is set, and then it is replaced by
                // an empty one.
                if (boolDelExist)
                {
                    File.Delete(strFileName);
                    CreateFile(strFileName);
                }
            }
            else
            {
                // Only backslashes count as separators, so "logs/a.txt" creates no folder, and a
                // leading backslash (pos 0) also skips folder creation.
                int pos = strFileName.LastIndexOf("\\");
                if (pos > 0)
                {
                    string strPath = strFileName.Substring(0, pos);
                    if (!Directory.Exists(strPath))
                    {
                        Directory.CreateDirectory(strPath);
                    }
                }
                CreateFile(strFileName);
            }
            // Returns the input name unchanged.
            return strFileName;
        }

        public static void CreateFile(string strFileName)
        {
            // FileMode.Create truncates an existing file to zero length.
            FileStream fs = new FileStream(strFileName, FileMode.Create);
            fs.Close();
        }

        public static void CreateDefaultXml(string strFileName)
        {
            string strXmlDefaultConfig = "<?xml version=\"1.0\" encoding=\"gb2312\"?>" + "<configuration></configuration>";

            // This empty file is overwritten at once by the writer below.
            FileStream fs = new FileStream(strFileName, FileMode.Create);
            fs.Close();

            StreamWriter sWriter = new StreamWriter(strFileName, false, Encoding.GetEncoding("gb2312"));
            sWriter.Write(strXmlDefaultConfig);
            sWriter.Close();
        }
    }
}
