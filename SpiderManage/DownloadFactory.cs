/*
 * Creates the downloader for a file type by reflection, loading the assembly named by the
 * configured class name's text before its first dot.
 */
using System;
using System.Reflection;

namespace SpiderManage
{
	/// <summary>
	/// 下载工厂
	/// 生产不同的下载类，并调用下载方法
	/// </summary>
	public class DownloadFactory
	{
		public static IDownloadFile Downloader(string type)
		{
            string Class = global::SECaching.ConfigCaching.ComponentCaching.DownLoadClass(type);
            return (IDownloadFile)Assembly.Load(Class.Split(".".ToCharArray())[0]).CreateInstance(Class);
		}
	}
}
