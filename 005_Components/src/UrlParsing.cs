using System;

namespace Components
{
    /// <summary>
    /// 提取域名，URL补全
    /// </summary>
    public class UrlParsing
    {
        public static void GetPath(string strParentUrl, ref string strNewURL, ref string strDomain)
        {
            // Links with "#" or "@", or a missing parent, become "" and strDomain keeps its old
            // value.
            if (strNewURL.IndexOf("#") >= 0 || strNewURL.IndexOf("@") >= 0 || string.IsNullOrEmpty(strParentUrl))
            {
                strNewURL = "";
                return;
            }

            Uri uriParent = new Uri(strParentUrl);
            Uri uri = new Uri(uriParent, strNewURL);
            strNewURL = uri.ToString();
            strDomain = uri.Host;
        }
    }
}
