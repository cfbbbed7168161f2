/*
 * Fetches a text resource over HTTP, sending the login's cookies when present, and decodes it with
 * the charset named in Content-Type or else the system default encoding. Download saves the text
 * and returns SaveFile's result. GetDownload returns the text and saves it only for a non-trivial
 * path. Both return false or an empty string for non-text responses and for any exception, which
 * they log.
 */
using System;
using System.Text;
using System.Net;
using System.IO;
namespace SpiderManage
{
	/// <summary>
	/// 页面下载器
	/// </summary>
	public class DownloadHtml : IDownloadFile
	{

		#region IDownloadFile 成员
		/// <summary>
		/// 下载页面，把texe保存到指定路径
		/// </summary>
		/// <param name="Url"></param>
		/// <param name="Path"></param>
		/// <returns></returns>
		public bool Download(string Url, string Path, DownloadLogin Login)
		{
			bool result = false;
			// When the header names no charset, this default is the name given to SaveFile, while
			// reading uses Encoding.Default.
			string Charset = "gb2312";
			WebResponse resp = null;
			System.IO.Stream stream = null;
			System.IO.StreamReader SReader = null;
			try
			{
				HttpWebRequest webRequest;
				webRequest = (HttpWebRequest)WebRequest.Create(Url);
				// Cookies are attached only when both the login and its container exist.
				if (Login != null)
				{
					if (Login.LoginCookie != null)
					{
						webRequest.CookieContainer = Login.LoginCookie;
					}
				}
				resp = webRequest.GetResponse();
				stream = resp.GetResponseStream();

				// The prefix test is case-insensitive, so "Text/HTML" passes and "image/png"
				// returns false; finally still closes what was opened.
				if (!resp.ContentType.ToLower().StartsWith("text/"))
				{
					return result;
				}

				// This search is case-sensitive, so only a lowercase "charset" reaches
				// GetCharType.
				if (resp.ContentType.IndexOf("charset") == -1)
				{
					SReader = new System.IO.StreamReader(stream, Encoding.Default);
				}
				else
				{
					Charset = GetCharType(resp.ContentType);
					SReader = new System.IO.StreamReader(stream, System.Text.Encoding.GetEncoding(Charset));
				}
				// The path goes through CheckAndCreateFile before the whole decoded body is
				// written.
				result = Components.Disk.SaveFile(Components.Disk.CheckAndCreateFile(Path,true), SReader.ReadToEnd(), Charset);
			}
			catch (Exception ex)
			{

				// The URL is appended so a failed page can be identified in the log.
				Components.MessageLog.WriteLog(ex + "\r\nURL:" + Url,System.Reflection.MethodBase.GetCurrentMethod().DeclaringType.ToString() + ":" + System.Reflection.MethodBase.GetCurrentMethod().Name);
				return result;
			}
			finally
			{
				// The reader is closed before its stream and the response.
				if (SReader != null) SReader.Close();
				if (stream != null) stream.Close();
				if (resp != null) resp.Close();
			}
			return result;
		}



		/// <summary>
		/// Same request and decoding as Download, but the text is returned and the save happens
		/// afterwards, outside the try.
		/// </summary>
		public string GetDownload(string Url, string Path, DownloadLogin Login)
		{
			string Charset = "gb2312";
			string result = string.Empty;
			WebResponse resp = null;
			System.IO.Stream stream = null;
			System.IO.StreamReader SReader = null;
			try
			{
				HttpWebRequest webRequest;
				webRequest = (HttpWebRequest)WebRequest.Create(Url);
				if (Login != null)
				{
					if (Login.LoginCookie != null)
					{
						webRequest.CookieContainer = Login.LoginCookie;
					}
				}
				resp = webRequest.GetResponse();
				stream = resp.GetResponseStream();

				if (!resp.ContentType.ToLower().StartsWith("text/"))
				{
					return "";
				}

				if (resp.ContentType.IndexOf("charset") == -1)
				{
					SReader = new System.IO.StreamReader(stream, Encoding.Default);
				}
				else
				{
					Charset = GetCharType(resp.ContentType);
					SReader = new System.IO.StreamReader(stream, System.Text.Encoding.GetEncoding(Charset));
				}
				result = SReader.ReadToEnd();

			}
			catch (Exception ex)
			{
				Components.MessageLog.WriteLog(ex,System.Reflection.MethodBase.GetCurrentMethod().DeclaringType.ToString() + ":" + System.Reflection.MethodBase.GetCurrentMethod().Name);
				return "";
			}
			finally
			{
				if (SReader != null) SReader.Close();
				if (stream != null) stream.Close();
				if (resp != null) resp.Close();
			}
			// The save is skipped for an empty or very short path (two characters or fewer), and
			// also whenever an earlier return gave "", because those returns exit first.
			if (Path.Length > 2)
			{
				Components.Disk.SaveFile(Components.Disk.CheckAndCreateFile(Path,true), result, Charset);
			}
			return result;
		}

		/// <summary>
		/// 获取页面编码
		/// </summary>
		/// <param name="ContentType"></param>
		/// <returns></returns>
		private string GetCharType(string ContentType)
		{
			// The text after "charset=" up to the next ";" is the name, without quotes; e.g.
			// "text/html; charset=\"utf-8\"; x=1" gives "utf-8".
			int index = ContentType.IndexOf("charset=") + 8;
			return ContentType.Substring(index, ContentType.Length - index).Split(';')[0].Trim().Trim('"');
		}

		#endregion
	}
}
