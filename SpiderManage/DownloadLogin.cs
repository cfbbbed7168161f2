/*
 * Keeps one CookieContainer per instance and routes every request through it, so cookies set by a
 * login carry into later requests, including those the downloaders make via LoginCookie.
 * RequestCookie and Get_Login perform the login, GetPage fetches a page with the session, and
 * HttpWebAlternation sends a POST or GET with caller headers and returns response headers plus
 * body. Except for GetPage, failures are logged and swallowed.
 */
using System;
using System.Text;
using System.Net;
using System.IO;

namespace SpiderManage
{
	public class DownloadLogin
	{
		/// <summary>
		/// Created in the constructor; PostData and GetData recreate it only if it is null.
		/// </summary>
		private CookieContainer cookie;

		public CookieContainer LoginCookie
		{
			get { return cookie; }
		}

		public DownloadLogin()
		{
			cookie = new CookieContainer();
		}

		/// <summary>
		/// An empty strUrlPara leaves the request as a plain GET with no body; a non-empty one is
		/// posted as form data.
		/// </summary>
		public void RequestCookie(string LoginURL, string strUrlPara)
		{
			try
			{
				String URL = LoginURL;

				//定義請求對象

				HttpWebRequest request = WebRequest.Create(LoginURL) as HttpWebRequest;

				// The referer is the login URL itself.
				request.Referer = LoginURL;

				request.AllowAutoRedirect = true;

				request.UserAgent = "Mozilla/4.0 (compatible; MSIE 6.01; Windows NT 5.0)";

				// The container must be set before GetResponse so cookies from the response and
				// any followed redirects are stored in it.
				request.CookieContainer = cookie;


				Uri uri = new Uri(URL);

				//處理傳入的數據流，流內是key，value的鍵值對 

				//ContentType = application/x-www-form-urlencoded

				if (strUrlPara.Length > 0)
				{
					request.ContentType = "application/x-www-form-urlencoded";

					request.Method = "POST";

					// The body is encoded with the system default encoding, and ContentLength must
					// equal its byte count and be set before the request stream is opened.
					byte[] data = Encoding.Default.GetBytes(strUrlPara);

					request.ContentLength = data.Length;

					Stream writer = request.GetRequestStream();

					writer.Write(data, 0, data.Length);

					writer.Close();
				}
				// The response is closed unread, because only the cookies it sets are kept.
				HttpWebResponse response = request.GetResponse() as HttpWebResponse;

				response.Close();
			}
			catch (Exception ex)
			{
				Components.MessageLog.WriteLog(ex,System.Reflection.MethodBase.GetCurrentMethod().DeclaringType.ToString() + ":" + System.Reflection.MethodBase.GetCurrentMethod().Name);

			}
		}

        /// <summary>
        /// Always posts, even with empty data, encoding the body as ASCII, so characters outside
        /// ASCII become '?'.
        /// </summary>
        public void Get_Login(string LoginURL, string strUrlPara)
		{
			try
			{
				String url = LoginURL;
				//設置POST的數據，轉換爲字符嗎

				string content = strUrlPara;
				//將字符碼轉換成ASCII碼

				System.Text.ASCIIEncoding encoding = new System.Text.ASCIIEncoding();

				byte[] bytes = encoding.GetBytes(content);

				//建立http對象 

				HttpWebRequest request = (System.Net.HttpWebRequest)HttpWebRequest.Create(url);

				//以POST模式發送數據

				request.Method = "POST";

				request.ContentType = "application/x-www-form-urlencoded";

				request.ContentLength = bytes.Length;

				request.UserAgent = "Mozilla/4.0 (compatible; MSIE 6.0; Windows NT 5.1; SV1; .NET CLR 1.1.4322)";

				//輸出流，向對象輸出數據流

				Stream outstream = request.GetRequestStream();

				//寫入參數數據到請求的數據流裏面

				outstream.Write(bytes, 0, bytes.Length);

				//關閉輸出流

				outstream.Close();

				//發送對象的時候傳遞cookie到對面的服務器

				request.CookieContainer = cookie;

				//得到響應對象

				HttpWebResponse response = (HttpWebResponse)request.GetResponse();

				// With a container set, the request already stores these cookies, so this adds or
				// overwrites the same entries.
				cookie.Add(response.Cookies);


				//轉成網頁的原始數據

				System.IO.Stream resstream = response.GetResponseStream();

				// The body is read to the end and then discarded.
				System.IO.StreamReader reader = new System.IO.StreamReader(resstream, System.Text.Encoding.Default);

				string htmlCode = reader.ReadToEnd();
				reader.Close();
				response.Close();
			}
			catch (Exception ex)
			{
				Components.MessageLog.WriteLog(ex,System.Reflection.MethodBase.GetCurrentMethod().DeclaringType.ToString() + ":" + System.Reflection.MethodBase.GetCurrentMethod().Name);

			}

		}




		/// <summary>
		/// There is no try here, so network errors reach the caller.
		/// </summary>
		public string GetPage(string url)
		{
            HttpWebRequest request = (HttpWebRequest)WebRequest.Create(url);
			request.CookieContainer = cookie;
			HttpWebResponse response = (HttpWebResponse)request.GetResponse();
			cookie.Add(response.Cookies);
			System.IO.Stream resstream = response.GetResponseStream();
			System.IO.StreamReader reader = new System.IO.StreamReader(resstream, System.Text.Encoding.Default);
			string htmlCode = reader.ReadToEnd();
			reader.Close();
			response.Close();
			return htmlCode;
		}



		public void Browse()
		{
		}



		/// <summary>
		/// Returns the response header block, a CRLF and the decoded body, or "" after logging an
		/// exception.
		/// </summary>
		private string PostData(string url, string indata, System.Collections.Hashtable myWebHeaders, System.Text.Encoding myEncoding)
		{
			try
			{
				string htmlCode = string.Empty;
				HttpWebRequest request = WebRequest.Create(url) as HttpWebRequest;
				request.ContentType = "application/x-www-form-urlencoded";
				request.Method = "POST";
				// The body is written as its encoded bytes, so the length is their count.
				byte[] data = myEncoding.GetBytes(indata);
				request.ContentLength = data.Length;

				if (this.cookie == null)
				{
					this.cookie = new CookieContainer();
				}
				request.CookieContainer = this.cookie;
				// Caller headers are applied after the cookie container and before the request
				// stream is opened.
				this.SetRequestHeaders(request, myWebHeaders);

				Stream myRequestStream = request.GetRequestStream();
				myRequestStream.Write(data, 0, data.Length);
				myRequestStream.Close();

				HttpWebResponse response = request.GetResponse() as HttpWebResponse;
				// The response's cookie collection is replaced by the container's cookies for the
				// request URI.
				response.Cookies = this.cookie.GetCookies(request.RequestUri);

				Stream myResponseStream = response.GetResponseStream();
				StreamReader myStreamReader = new StreamReader(myResponseStream, myEncoding);

				htmlCode = myStreamReader.ReadToEnd();
				myStreamReader.Close();
				myResponseStream.Close();

				// Headers.ToString ends with a blank line, so the body follows after an extra
				// CRLF.
				return response.Headers.ToString() + "\r\n" + htmlCode;
			}
			catch (Exception ex)
			{
				Components.MessageLog.WriteLog(ex,System.Reflection.MethodBase.GetCurrentMethod().DeclaringType.ToString() + ":" + System.Reflection.MethodBase.GetCurrentMethod().Name);

				return "";
			}
		}



		/// <summary>
		/// Mirrors PostData without a body.
		/// </summary>
		private string GetData(string url, System.Collections.Hashtable myWebHeaders, System.Text.Encoding myEncoding)
		{
			try
			{
				string htmlCode = string.Empty;

				HttpWebRequest request = WebRequest.Create(url) as HttpWebRequest;
				request.ContentType = "application/x-www-form-urlencoded";
				request.Method = "GET";

				if (this.cookie == null)
				{
					this.cookie = new CookieContainer();
				}
				request.CookieContainer = cookie;
				this.SetRequestHeaders(request, myWebHeaders);


				HttpWebResponse response = request.GetResponse() as HttpWebResponse;
				response.Cookies = cookie.GetCookies(request.RequestUri);

				Stream myResponseStream = response.GetResponseStream();
				StreamReader myStreamReader = new StreamReader(myResponseStream, myEncoding);

				htmlCode = myStreamReader.ReadToEnd();
				myStreamReader.Close();
				myResponseStream.Close();

				return response.Headers.ToString() + "\r\n" + htmlCode;
			}
			catch (Exception ex)
			{
				Components.MessageLog.WriteLog(ex,System.Reflection.MethodBase.GetCurrentMethod().DeclaringType.ToString() + ":" + System.Reflection.MethodBase.GetCurrentMethod().Name);

				return "";
			}
		}


		private void SetRequestHeaders(HttpWebRequest request, System.Collections.Hashtable htHeaders)
		{
			foreach (System.Collections.DictionaryEntry myEntry in htHeaders)
			{
				// Referer is a restricted header that cannot be set through the Headers
				// collection, so it goes through the property. Any other restricted key would
				// throw, and the caller's catch would turn that into "".
				if (myEntry.Key.ToString() == "Referer")
				{
					request.Referer = myEntry.Value.ToString();
				}
				else
				{
					request.Headers[myEntry.Key.ToString()] = myEntry.Value.ToString();
				}
			}
		}



		/// <summary>
		/// For example, indata "a=1" is posted and "" becomes a GET. A null indata throws here,
		/// outside any try.
		/// </summary>
		public string HttpWebAlternation(string url, string indata, System.Collections.Hashtable myWebHeaders, System.Text.Encoding myEncoding)
		{
			if (indata.Length > 0)
			{
				return this.PostData(url, indata, myWebHeaders, myEncoding);
			}
			else
			{
				return this.GetData(url, myWebHeaders, myEncoding);
			}
		}


	}
}
