/*
 * Base for link extractors. HtmlAnalyzer sets the public fields and calls ParsingUrl. GetNewUrl
 * runs the subclass's GetUrlMatches, resolves each "URL" capture against the parent URL, applies
 * the parent-domain and filter checks, and adds URLs not yet in the domain's pool as new records
 * one level deeper. TextParsing also uses the static GetPath and GetSavePath to resolve URLs and
 * build save paths.
 */
using System;
using System.Linq;
using System.Text.RegularExpressions;
using Entity;
using Components;
using System.Reflection;
using Entity.Config;
using SECaching.Pool;

namespace AnalysisManage
{
    public abstract class UrlParsing
    {
        //当前页面的URL类
        public UrlBase _ParentUrlBase;
        //网页内容
        public string _Html;
        /// <summary>
        /// File type given to every URL this parser adds; it later selects the analyzer for that
        /// URL.
        /// </summary>
        public string _FileType;

        /// <summary>
        /// Supplies ParentDomain and the filter rules, so it must be set before GetNewUrl runs.
        /// </summary>
        public DomainConfigBase _DomainConfig;

        public UrlParsing()
        {
        }

        public UrlParsing(UrlBase ParentUrlBase, string FileType, string Html)
        {
            this._Html = Html;
            this._ParentUrlBase = ParentUrlBase;
            this._FileType = FileType;
        }

        /// <summary>
        /// 执行URL分析
        /// </summary>
        /// <returns></returns>
        public bool ParsingUrl()
        {
            GetNewUrl();
            // Always reports true; errors are logged inside GetNewUrl.
            return true;
        }

        /// <summary>
        /// 获取新的url加载到临时池
        /// </summary>
        public virtual void GetNewUrl()
        {
            try
            {
                MatchCollection MC = this.GetUrlMatches();
                if (MC.Count < 1) return;
                string  NewURL = string.Empty;
                string  LinkTitle = string.Empty;
                string Domain = string.Empty;
                UrlBase ub ;
                foreach (Match mTemp in MC)
                {
                    // Reset for each match, because GetPath sets Domain only when resolution
                    // succeeds.
                    Domain = string.Empty;
                    // A pattern with no "URL" group yields an empty string here.
                    NewURL = mTemp.Groups["URL"].Value.Trim();
                    GetPath(_ParentUrlBase.Url, ref NewURL, ref Domain);
                    // A case-insensitive substring test on the whole URL. For example,
                    // ParentDomain "news" accepts any URL containing "news", even in its path.
                    if (string.IsNullOrEmpty(_DomainConfig.ParentDomain) || NewURL.IndexOf(_DomainConfig.ParentDomain, StringComparison.CurrentCultureIgnoreCase) >= 0)
                    {
                        // A non-empty Domain shows that GetPath resolved the URL.
                        if (DomainFilter(NewURL) && NewURL.Length >= 1 && Domain.Length >= 1)
                        {
                            // Duplicates are detected by the exact absolute URL string among the
                            // keys of the domain's pool.
                            if (!UrlPoolCaching.UrlPool(_ParentUrlBase.Domain).ContainsKey(NewURL))
                            {  
                                LinkTitle = mTemp.Groups["LinkTitle"].Value;
                                LinkTitle = Regex.Replace(LinkTitle, "<[^>]*>", "").Trim();
                                ub = new UrlBase();
                                ub.Depth = _ParentUrlBase.Depth + 1;
                                // The record is filed under the crawled domain, even when the link
                                // points to another host.
                                Domain = _ParentUrlBase.Domain;
                                ub.Title = GetTitle();
                                ub.LinkTitle = LinkTitle;
                                ub.ParentUrl = _ParentUrlBase.Url;
                                ub.ParentTitle = _ParentUrlBase.Title;
                                ub.ParentID = _ParentUrlBase.UrlID;
                                ub.Url = NewURL;
                                ub.Domain = Domain;
                                ub.Guid = System.Guid.NewGuid().ToString();
                                ub.SavePath = GetSavePath(new Uri(ub.Url), ub.Guid);
                                ub.FileType = _FileType;
                                UrlPoolCaching.UrlAdd(_ParentUrlBase.Domain, ub);
                            }
                        }
                    }
                }
            }
            catch (Exception ex)
            {
                MessageLog.WriteLog(ex, MethodBase.GetCurrentMethod().DeclaringType.ToString() + ":" + MethodBase.GetCurrentMethod().Name);
                return;
            }
        }

        /// <summary>
        /// 根据传入的url获取完整url
        /// </summary>
        /// <param name="strParentUrl"></param>
        /// <param name="strNewURL"></param>
        public static void GetPath(string strParentUrl, ref string strNewURL,ref string strDomain)
        {
            // A "#", "@" or "mailto:" anywhere in the URL, including in its query, drops the whole
            // URL.
            if (Regex.Match(strNewURL, "#|@|mailto:", RegexOptions.Compiled | RegexOptions.IgnoreCase).Success)
            {
                strNewURL = string.Empty;
                return;
            }
            try
            {
                System.Uri UrlBase = new Uri(strParentUrl);
                System.Uri NewUri = new Uri(UrlBase, strNewURL);
                strNewURL = NewUri.ToString();
                strDomain = NewUri.Host;
                return;
            }
            catch
            {
                // On an invalid URI the URL is emptied and strDomain keeps the caller's value.
                strNewURL = "";
                return;
            }
        }

        /// <summary>
        /// 根据Uri创建目录路径
        /// </summary>
        /// <param name="uri">Uri</param>
        /// <param name="Guid">id</param>
        /// <returns>目录路径</returns>
        public static string GetSavePath(System.Uri uri, string Guid)
        {
            string FilePath = string.Empty;
            try
            {
                // A path with no extension is saved with ".Html".
                FilePath = System.IO.Path.GetExtension(uri.LocalPath);
                if (string.IsNullOrEmpty(FilePath))
                {
                    FilePath = ".Html";
                }
                string Path = System.IO.Path.GetDirectoryName(uri.AbsolutePath);
                if (!string.IsNullOrEmpty(Path))
                {
                    Path += "\\";
                }
                Path += Guid + FilePath;
                // For a root URL such as "/p.htm" with GUID g, the directory "\" plus the added
                // "\" gives "\\g.htm", which this trims to "\g.htm".
                if (Path.StartsWith("\\\\"))
                {
                    Path = Path.Substring(1, Path.Length - 1);
                }
                return Path;
            }
            catch (Exception ex)
            {
                MessageLog.WriteLog(ex, MethodBase.GetCurrentMethod().DeclaringType.ToString() + ":" + MethodBase.GetCurrentMethod().Name);
                // The fallback keeps the GUID and any extension already found, with no directory.
                return "\\" + Guid + FilePath;
            }
        }

        /// <summary>
        /// 过滤规则过滤
        /// </summary>
        /// <param name="Url"></param>
        /// <returns></returns>
        private bool DomainFilter(string Url)
        {
            // A null or empty filter list accepts every URL.
            if (_DomainConfig.DomainFilters == null) return true;
            if (_DomainConfig.DomainFilters.Length == 0) return true;
            // When IsFilter is true the rules reject matching URLs; when it is false only matching
            // URLs are accepted.
            if (_DomainConfig.IsFilter)
            {
                foreach (string Parameter in _DomainConfig.DomainFilters)
                {
                    if (System.Text.RegularExpressions.Regex.Match(Url, Parameter, RegexOptions.Singleline | RegexOptions.IgnoreCase).Success)
                    {
                        return false;
                    }
                }
                return true;
            }
            else
            {
                foreach (string Parameter in _DomainConfig.DomainFilters)
                {
                    if (System.Text.RegularExpressions.Regex.Match(Url, Parameter, RegexOptions.Singleline | RegexOptions.IgnoreCase).Success)
                    {
                        return true;
                    }
                }
                return false;
            }
        
        }

        public abstract MatchCollection GetUrlMatches();

        public abstract string GetTitle();

    }
}
