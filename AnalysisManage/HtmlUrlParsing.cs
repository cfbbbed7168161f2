/*
 * URL parser for hyperlinks. GetUrlMatches captures each anchor's href as the group URL and its
 * inner markup as LinkTitle, using Singleline so that anchors spanning several lines still match.
 * GetTitle returns an empty string, so new links carry only their link text. The parameterless
 * constructor serves creation by reflection.
 */
using System.Text.RegularExpressions;
using Entity;

namespace AnalysisManage
{
    public class HtmlUrlParsing : UrlParsing
    {

        public HtmlUrlParsing(UrlBase UrlBase, string FileType, string Html)
            : base(UrlBase, FileType, Html)
        {
        }

        public HtmlUrlParsing()
        {
        }

        /// <summary>
        /// 获取Url数据分析
        /// </summary>
        /// <returns></returns>
        public override MatchCollection GetUrlMatches()
        {
            return  Regex.Matches(_Html, "<a [^>]*?href\\s*=\\s*[\\\"|\\']?(?<URL>[^>]*?)(([\\s|\\\"|\\'][^>]*?>)|>)(?<LinkTitle>.*?)</a>", RegexOptions.IgnoreCase | RegexOptions.Compiled| RegexOptions.Singleline);
        }

        /// <summary>
        /// 获取网页标题
        /// </summary>
        /// <returns></returns>
        public override string GetTitle()
        {
            return "";
        }
    }
}
