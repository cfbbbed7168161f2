using System;
using System.Net;
using System.Drawing ;
using System.Drawing.Imaging;
using System.IO;
namespace SpiderManage
{
	/// <summary>
	/// Image downloader: decodes the response as a bitmap and re-saves it, so the file is only
	/// written when the body is a readable image.
	/// </summary>
	public class DownloadImg : IDownloadFile
	{


		/// <summary>
		/// 下载图片
		/// </summary>
		/// <param name="url"></param>
		/// <param name="path"></param>
		/// <returns></returns>
		public bool Download(string Url, string Path, DownloadLogin Login)
		{
			bool result = true;

			// An existing file counts as done and is never downloaded again.
			if (System.IO.File.Exists(Path) == true)
			{
				return true;
			}
			HttpWebResponse response = null;
			System.Drawing.Image sourceImage = null;
			try
			{
				WebRequest request = WebRequest.Create(Url);
				// Timeout is 150 seconds.
				request.Timeout = 1000 * 150;
				response = (HttpWebResponse)request.GetResponse();
				//创建本地文件写入流
				sourceImage = new System.Drawing.Bitmap(response.GetResponseStream());
				sourceImage.Save(Components.Disk.CheckAndCreateFile(Path,true).Replace('\\', System.IO.Path.DirectorySeparatorChar));
			}
			catch (Exception e)
			{

				Components.MessageLog.WriteLog(e,System.Reflection.MethodBase.GetCurrentMethod().DeclaringType.ToString() + ":" + System.Reflection.MethodBase.GetCurrentMethod().Name);
				// Any network, decoding or disk error becomes a false result for the caller's
				// failure count.
				result = false;
			}
			finally
			{
				// The bitmap and the response are released on success and failure alike, so their
				// connections do not pile up.
				if (sourceImage != null) sourceImage.Dispose();
				if (response != null) response.Close();
			}
			return result;
		}

	}
}
