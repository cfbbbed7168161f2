/*
 * Resolves a configured path: if no file exists there, it is prefixed with the application base
 * directory by plain concatenation and returned even if that file is missing too.
 */
using System;

using System.IO;

namespace SECaching
{
    public class FileCheck
    {
        /// <summary>
        /// 处理配置文件中的路径，在采用相对路径时可以进行处理
        /// </summary>
        /// <param name="path"></param>
        /// <returns></returns>
        public static string GetConfigPath(string path)
        {
            if (!File.Exists(path))   //如果路径不存在则尝试加入当前文件夹路径
            {
                path = System.AppDomain.CurrentDomain.BaseDirectory + path;
            }
            return path;
        }
    }
}
