using System.IO;
namespace SpiderManage
{
	/// <summary>
	/// 远程下载单位，负责下载单个远程文件
	/// 需要添加下载图片，text等功能需要继承于此基类
	/// </summary>
	public interface IDownloadFile
	{
		/// <summary>
		/// 下载远程文件，需要实现其功能
		/// </summary>
		/// <param name="Url">地址</param>
		/// <param name="Path">保存本地地址</param>
		/// <returns></returns>
		bool Download(string Url, string Path, DownloadLogin Login);

	}
}
