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
            // Links with "#" or "@", a missing parent, or an address that cannot be resolved
            // become "" and strDomain keeps its old value.
            if (strNewURL.IndexOf("#") >= 0 || strNewURL.IndexOf("@") >= 0 || string.IsNullOrEmpty(strParentUrl))
            {
                strNewURL = "";
                return;
            }

            try
            {
                Uri uriParent = new Uri(strParentUrl);
                Uri uri = new Uri(uriParent, strNewURL);
                strNewURL = uri.ToString();
                strDomain = uri.Host;
            }
            catch (UriFormatException)
            {
                strNewURL = "";
            }
        }
    }
}
