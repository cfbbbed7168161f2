using System.Text.RegularExpressions;
using Entity;

namespace AnalysisManage
{
    class PhotoUrlParsing : UrlParsing
    {
        public PhotoUrlParsing(UrlBase UrlBase, string FileType, string Html)
            : base(UrlBase, FileType, Html)
        {
        }

        public PhotoUrlParsing()
        {
        }

        /// <summary>
        /// 获取Url数据分析
        /// </summary>
        /// <returns></returns>
        public override MatchCollection GetUrlMatches()
        {
            // Captures the img src as URL. There is no LinkTitle group, so link titles come out
            // empty.
            return Regex.Matches(_Html, "<img [^>]*?src\\s*=\\s*[\\\"|\\']?(?<URL>[^>]*?)(([\\s|\\\"|\\'][^>]*?>)|>)", RegexOptions.IgnoreCase | RegexOptions.Compiled | RegexOptions.Singleline);
        }

        /// <summary>
        /// 获取网页标题
        /// </summary>
        /// <returns></returns>
        public override string GetTitle()
        {
            // Queued images inherit the page title.
            return _ParentUrlBase.Title;
        }
    }
}
