/*
 * Analyzer for downloaded HTML pages. Analyzing reads the saved file, reinterprets pages that
 * declare Big5, prepares the markup and sets the page title. It then runs every URL parser and
 * then every text parser configured for the domain over the same prepared HTML, creating each one
 * by reflection and feeding it through public fields. _html and domainConfigBase are set per call
 * and read by GetPageTitle, so the title depends on Analyzing having set them first.
 */
using System;
using System.Text;
using System.Text.RegularExpressions;
using Entity;
using Entity.Config;
using SECaching.ConfigCaching;
using Components;
using System.Reflection;
using AnalysisManage.FieldMatch;
using System.Data;
using Entity.Enum;


namespace AnalysisManage
{
    class HtmlAnalyzer : IAnalyzer
    {
        string _html;
        DomainConfigBase domainConfigBase;

        #region IAnalyzer 成员

        public HtmlAnalyzer()
        {
        }

        public bool Analyzing(UrlBase urlBase, DomainConfigBase DomainConfig)
        {
            try
            {
                this.domainConfigBase = DomainConfig;
                // Uses the same path layout as AnalysisThread, so this reads the file whose
                // existence the thread has just checked.
                string sourcePath = ComponentCaching.DownLoadSavePath + urlBase.Domain + "\\" + urlBase.FileType + "\\" + urlBase.SavePath;
                _html = Components.Disk.ReadFile(sourcePath);
                // An empty or unreadable file reports failure without running any parser.
                if (string.IsNullOrEmpty(_html)) return false;
                // When a Big5 charset is declared, the text is encoded with the system default
                // code page and those bytes are decoded as Big5, which reinterprets text that was
                // read with the wrong code page.
                if (System.Text.RegularExpressions.Regex.Match(_html, "<META[^>]*?charset\\=big5[^>]*?>", RegexOptions.Compiled | RegexOptions.IgnoreCase).Success)
                {
                    System.Text.Encoding defaultEncoding = System.Text.Encoding.Default;
                    byte[] bytes = defaultEncoding.GetBytes(_html);
                    System.Text.Encoding big5 = System.Text.Encoding.GetEncoding("big5");
                    _html = big5.GetString(bytes);
                }
                _html = StringUtility.HtmlPreparation(_html);
                urlBase.Title = GetPageTitle();
                Assembly assembly;
                UrlParsing parse;
                foreach (UrlParsingBase up in domainConfigBase.UrlParsings)
                {
                    // If the class named in the configuration is not found, CreateInstance returns
                    // null; setting a field on it then throws, and the handler below deals with
                    // that error.
                    assembly = Assembly.Load(up.AssemblyName);
                    parse = (UrlParsing)assembly.CreateInstance(up.ClassName);
                    parse._Html = _html;
                    parse._ParentUrlBase = urlBase;
                    parse._DomainConfig = domainConfigBase;
                    // The parser configuration's Name becomes the file type of every URL it
                    // discovers, and AnalyseFactory later uses that file type to choose an
                    // analyzer.
                    parse._FileType = up.Name;
                    parse.ParsingUrl();
                }
                // Text parsing runs after link discovery and can add further child and file URLs
                // to the same pool.
                foreach (TextParsingBase tp in domainConfigBase.TextParsings)
                {
                    assembly = Assembly.Load(tp.AssemblyName);
                    TextParsing parsing = (TextParsing)assembly.CreateInstance(tp.ClassName);
                    parsing._Html = _html;
                    parsing._UrlBase = urlBase;
                    parsing.ParsingText(tp);
                }
                return true;
            }
            catch (Exception ex)
            {
                // Only an IsDebug value of 0 logs the error and returns false; any other value
                // rethrows. AnalysisMain, by contrast, rethrows only when the value is 1.
                if (ComponentCaching.IsDebug == 0)
                {
                    MessageLog.WriteLog(ex, MethodBase.GetCurrentMethod().DeclaringType.ToString() + ":" + MethodBase.GetCurrentMethod().Name);
                }
                else
                {
                    throw new Exception(ex.Message +  ex.StackTrace);
                }
                return false;
            }
        }

        public string GetPageTitle()
        {
            try
            {
                string result;
                // Takes the first title element. Without Singleline, "." does not match a newline
                // here.
                Match regMatch = Regex.Match(_html, "<title.*?</title>", RegexOptions.Compiled | RegexOptions.IgnoreCase);
                if (regMatch.Success)
                {
                    result = regMatch.Value;
                    result = Regex.Replace(result, "<.*?>", "", RegexOptions.Compiled | RegexOptions.IgnoreCase);
                    // For example, "<title>Foo - Site</title>" with Name "Site" becomes "Foo - ",
                    // then "Foo  ", and trims to "Foo". An empty Name makes string.Replace throw,
                    // and the catch turns that into an empty title.
                    result = result.Replace(domainConfigBase.Name, "").Replace("-", "").Trim();
                    // The domain is used as a regex, so its dots match any character.
                    result = Regex.Replace(result, domainConfigBase.Domain, "", RegexOptions.IgnoreCase);
                    result = StringUtility.StopWord(result, ComponentCaching.StopWords);
                }
                else
                {
                    result = "";
                }
                return result;
            }
            catch (Exception ex)
            {
                MessageLog.WriteLog(ex, MethodBase.GetCurrentMethod().DeclaringType.ToString() + ":" + MethodBase.GetCurrentMethod().Name);
                return "";
            }
        }
        #endregion
    }
}
