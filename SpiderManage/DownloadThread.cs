/*
 * Downloads the queued URLs of one domain. The constructor optionally logs in, UrlLoad fetches the
 * list, DiskCheck waits for free space, and Task saves each URL under _SavePath/FileType through
 * the factory's downloader while tracking status and response time. Consecutive failures beyond a
 * threshold mark the domain as erroneous, and TaskEnd passes the list back to opUrl.
 */
using System;
using System.Collections.Generic;
using System.Timers ;

namespace SpiderManage
{
	class DownloadThread : ServiceManage.Thread
	{
		/// <summary>
		/// Consecutive-failure limit, read once when the thread is constructed.
		/// </summary>
		int _FailDownload;
		DownloadLogin myLogin;
		public DownloadThread(Entity.Config.DomainConfigBase Config)
			: base(Config)
		{
			try
			{
				_FailDownload = SECaching.ConfigCaching.ComponentCaching.DownloadErrorNum;
				// With no config, or no login URL, myLogin stays null and downloads send no
				// cookies.
				if (_DomainConfigBase != null)
				{
					if (!string.IsNullOrEmpty(_DomainConfigBase.LoginInfo.LoginUrl))
					{
						myLogin = new DownloadLogin();
						// The three fields are joined with "&" as given, so the body has at least
						// two characters and RequestCookie always posts.
						myLogin.RequestCookie(_DomainConfigBase.LoginInfo.LoginUrl, _DomainConfigBase.LoginInfo.UserID + "&" + _DomainConfigBase.LoginInfo.Password + "&" + _DomainConfigBase.LoginInfo.Parame);
					}
				}
				
			}
			catch (Exception e)
			{
				Components.MessageLog.WriteLog(e,System.Reflection.MethodBase.GetCurrentMethod().DeclaringType.ToString()+":"+System.Reflection.MethodBase.GetCurrentMethod().Name );

			}
		}

		public override void TaskEnd()
		{
			opUrl.UrlDownLoadEnd(urlList);
		}

		public override bool DiskCheck()
		{
			// The warning is logged once; the loop below then re-checks every minute until space
			// is free, so this always returns true.
			if (!Components.Disk.DiskFreeSpaceCheck(SECaching.ConfigCaching.ComponentCaching.DownLoadSavePath))
			{
				Components.MessageLog.WriteLog("硬盘空间不足服务中止", "SpiderService");
			}
			while (!Components.Disk.DiskFreeSpaceCheck(SECaching.ConfigCaching.ComponentCaching.DownLoadSavePath))
				System.Threading.Thread.Sleep(1000 * 60);
			return true;
		}

		public override bool UrlLoad()
		{
			// A null or empty list both report that there is nothing to do.
			urlList = opUrl.GetDownloadUrlByDomain(_DomainConfigBase.Domain );
			if (urlList == null)
			{
				return false;
			}
			if (urlList.Count == 0)
			{
				return false;
			}
			else
				return true;
		}


		public override bool ServiceStatus()
		{
			return SECaching.ConfigCaching.ComponentCaching.SpiderServiceStatus;
		}




		public override void Task()
		{
			try
			{
				byte Status = 0;
				int errorNum = 0;
				string path = string.Empty;
				foreach (Entity.UrlBase urladdr in urlList.ToArray())
				{
					// Once the service is switched off, each remaining address is dropped from the
					// list rather than downloaded; the loop runs over a copy, so removing is safe.
					if (ServiceStatus() == false)
					{
						urlList.Remove(urladdr);
						continue;
					}
					DateTime time;
					time = DateTime.Now;
					// For example, _SavePath "D:\s\", FileType "html" and SavePath "/a/b.htm" give
					// "D:\s\html\a\b.htm".
					string folder = this._SavePath + urladdr.FileType + "\\";
					path = folder + urladdr.SavePath.Replace('/', '\\').TrimStart('\\');
					IDownloadFile downloader = DownloadFactory.Downloader(urladdr.FileType);
					// The containment check runs first, so a path outside the type folder counts
					// as a failure without any download.
					if (IsInsideFolder(folder, path) && downloader.Download(urladdr.Url, path, myLogin))
					{
						// The timing includes saving the file.
						System.TimeSpan restime = DateTime.Now - time;
						urladdr.ResponseTime = (int)restime.TotalMilliseconds;
						// Resetting on success makes errorNum count consecutive failures only.
						errorNum = 0;
						Status = 0;
					}
					else
					{

						errorNum++;
						urladdr.ResponseTime = 0;
						Status = 2;
						#region 错误处理代码
						// With DownloadErrorNum 10, the fifth failure in a row and later ones each
						// sleep, and the tenth stops the task with the remaining URLs left
						// unprocessed. With a value of 1, the half becomes 0, so every failure
						// sleeps.
						if (errorNum >= SECaching.ConfigCaching.ComponentCaching.DownloadErrorNum / 2) System.Threading.Thread.Sleep(SECaching.ConfigCaching.ComponentCaching.DownloadErrorSleep);
						if (errorNum >= _FailDownload)
						{
							opDomain.DomainError(_DomainConfigBase.Domain);
							return;
						}
						#endregion
					}

					// 0 marks success and 2 failure.
					urladdr.Status = Status;
					urladdr.Domain = _DomainConfigBase.Domain;
					System.Threading.Thread.Sleep(SECaching.ConfigCaching.ComponentCaching.SpiderSleep);
				}
			}
			catch (Exception ex)
			{
				
				// An exception ends the loop for the remaining URLs.
				Components.MessageLog.WriteLog(ex.Message + ex.StackTrace, "SpiderManage/DownloadThread/DownloadTask()");
			}
		}

		public override void ResultSave(bool MustSave)
		{
		}

		/// <summary>
		/// Compares full paths against the folder with a trailing separator, so "html2\x" does not
		/// match folder "html". The comparison ignores case, and a path that cannot be resolved
		/// returns false.
		/// </summary>
		private static bool IsInsideFolder(string folder, string file)
		{
			try
			{
				string root = System.IO.Path.GetFullPath(folder);
				if (!root.EndsWith(System.IO.Path.DirectorySeparatorChar.ToString())) root += System.IO.Path.DirectorySeparatorChar;
				return System.IO.Path.GetFullPath(file).StartsWith(root, StringComparison.OrdinalIgnoreCase);
			}
			catch (Exception)
			{
				return false;
			}
		}

	}
}
