/*
 * URL parser for Flash embeds. GetUrlMatches finds the src value of each EMBED tag
 * case-insensitively, with or without quotes, using numbered captures, and GetTitle gives every
 * link an empty title. The parameterless constructor lets HtmlAnalyzer create the parser by class
 * name and fill its fields afterwards.
 */
using System.Text.RegularExpressions;
using Entity;

namespace AnalysisManage
{
    public class FlashUrlParsing : UrlParsing
    {
        public FlashUrlParsing(UrlBase UrlBase, string FileType, string Html)
            : base(UrlBase, FileType, Html)
        {
        }

        public FlashUrlParsing()
        {
        }
        /// <summary>
        /// 获取Url数据分析
        /// </summary>
        /// <returns></returns>
        public override MatchCollection GetUrlMatches()
        {
            return Regex.Matches(_Html, "<EMBED\\s*src\\s*=\\s*[\\\"|\\']?([^>]*?)([\\s|\\\"|\\'|>])", RegexOptions.IgnoreCase | RegexOptions.Compiled | RegexOptions.Singleline);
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
