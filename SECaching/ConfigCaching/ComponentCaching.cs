/*
 * Exposes each component setting as a typed static property or method, reading the string from
 * ComponentCache.GetKey on every access and converting it there, so reloaded settings take effect
 * on the next read. Some settings fall back to a default key when a type-specific one is absent.
 * The service-status members read and clear flags kept by ServiceStatus.Status instead of the
 * settings file. A missing key reaches each getter as null, and what happens then depends on the
 * conversion used.
 */
using System;
namespace SECaching.ConfigCaching
{
    /// <summary>
    /// 组件配置缓冲，通过此方式使程序使用缓冲变得简单统一，避免缓冲实现方式变动造成文件改动。
    /// </summary>
    public class ComponentCaching
    {
        /// <summary>
        /// 属性部分获取所需的组件配置
        /// </summary>
        public static string SQLProfileConnString
        {
            // Returns null, without throwing, when the key is absent.
            get { return ComponentCache.GetKey("SQLProfileConnString"); }
        }
        public static string DownLoadSavePath
        {
            // Trailing backslashes are removed and exactly one is added back, so "D:\data" and
            // "D:\data\\" both become "D:\data\"; a missing key throws NullReferenceException at
            // ToString.
            get { return ComponentCache.GetKey("DownLoadSavePath").ToString().TrimEnd("\\".ToCharArray()) + "\\"; }
        }
        public static string ServiceDAL
        {
            // ToString on the returned string throws NullReferenceException when the key is
            // missing; the same holds for every getter below that calls ToString.
            get { return ComponentCache.GetKey("ServiceDAL").ToString(); }
        }
        public static string DomainConfigDAL
        {
            get { return ComponentCache.GetKey("DomainConfigDAL").ToString(); }
        }
        public static string ParsingTypeDAL
        {
            get { return ComponentCache.GetKey("ParsingTypeDAL").ToString(); }
        }
        public static string LogPath
        {
            get { return ComponentCache.GetKey("LogPath").ToString(); }
        }
        public static int IndexTimer
        {
            // Convert.ToInt32 turns a missing key (null) into 0, while non-numeric text throws
            // FormatException.
            get { return Convert.ToInt32(ComponentCache.GetKey("IndexTimer")); }
        }
        public static string SpiderTimer
        {
            get { return ComponentCache.GetKey("SpiderTimer").ToString(); }
        }
        public static double AnalyseTimer
        {
            get { return Convert.ToDouble(ComponentCache.GetKey("AnalyseTimer").ToString()); }
        }
        public static int SpiderDomainNum
        {
            // Read with Convert.ToInt16 although the property is int, so the value must lie
            // between -32768 and 32767 or OverflowException is thrown; a missing key gives 0. The
            // same applies to every getter here that uses ToInt16.
            get { return Convert.ToInt16(ComponentCache.GetKey("SpiderDomainNum")); }
        }
        public static int SpiderPerDomainNum
        {
            get { return Convert.ToInt16(ComponentCache.GetKey("SpiderPerDomainNum")); }
        }
        public static int AnalyserDomainNum
        {
            get { return Convert.ToInt16(ComponentCache.GetKey("AnalyserDomainNum")); }
        }
        public static int AnalysePerDomainNum
        {
            get { return Convert.ToInt16(ComponentCache.GetKey("AnalysePerDomainNum")); }
        }


        public static string DownLoadClass(string TypeName)
        {
            // The type-specific key is TypeName plus "Download", e.g. "Html" looks up
            // "HtmlDownload"; if that is missing (and logged) or empty, the DefaultDownload value
            // is used, which may itself be null.
            string value = ComponentCache.GetKey(TypeName + "Download");
            if (string.IsNullOrEmpty(value))
                value=ComponentCache.GetKey("DefaultDownload");
            return value;
        }

        public static short IsDebug
        {
            get { return Convert.ToInt16(ComponentCache.GetKey("IsDebug")); }
        }
        public static string PhotoDownload
        {
            get { return ComponentCache.GetKey("DownloadImg").ToString(); }
        }
        public static string HtmlDownload
        {
            get { return ComponentCache.GetKey("DownloadHtml").ToString(); }
        }
        public static string DefaultDownload
        {
            // The same DefaultDownload key that DownLoadClass falls back to.
            get { return ComponentCache.GetKey("DefaultDownload").ToString(); }
        }
        public static int AnalysDepth
        {
            get { return Convert.ToInt16(ComponentCache.GetKey("AnalysDepth")); }
        }
        public static string AnalyseClass(string TypeName)
        {

            // TypeName is lower-cased before the suffix is added, e.g. "Html" looks up
            // "htmlAnalyse"; keys are case-sensitive, so settings must use that form, and the
            // fallback "defaultAnalyse" must exist or ToString throws.
            string value = ComponentCache.GetKey(TypeName.ToLower() + "Analyse");

            if (string.IsNullOrEmpty(value))
                value = ComponentCache.GetKey("defaultAnalyse").ToString();
            return value;

        }
        public static int NewUrlNum
        {
            get { return Convert.ToInt16(ComponentCache.GetKey("NewUrlNum")); }
        }
        public static string ResultSavePath
        {
            // Convert.ToString passes null through, so these string getters return null for a
            // missing key instead of throwing.
            get { return Convert.ToString(ComponentCache.GetKey("ResultSavePath")); }
        }
        public static short ResultSaveNum
        {
            get { return Convert.ToInt16(ComponentCache.GetKey("ResultSaveNum")); }
        }
       
        public static string ResultDAL
        {
            get { return Convert.ToString(ComponentCache.GetKey("ResultDAL")); }
        }
        public static string IndexAnalyseAssembly
        {
            get { return Convert.ToString(ComponentCache.GetKey("IndexAnalyseAssembly")); }
        }

        public static string IndexAnalyseClass
        {
            get { return Convert.ToString(ComponentCache.GetKey("IndexAnalyseClass")); }
        }
        public static string IndexSavePath
        {
            get { return Convert.ToString(ComponentCache.GetKey("IndexSavePath")); }
        }
        public static string IndexDataAssembly
        {
            get { return Convert.ToString(ComponentCache.GetKey("IndexDataAssembly")); }
        }
        public static string IndexDataClass
        {
            get { return Convert.ToString(ComponentCache.GetKey("IndexDataClass")); }
        }
        public static int IndexThreadNum { get { return Convert.ToInt16(ComponentCache.GetKey("IndexThreadNum")); } }
        public static int IndexRowNum { get { return Convert.ToInt16(ComponentCache.GetKey("IndexRowNum")); } }
        public static string AnalysePerLoadNum { get { return Convert.ToString(ComponentCache.GetKey("AnalysePerLoadNum")); } }
        public static string SpiderPerLoadNum { get { return Convert.ToString(ComponentCache.GetKey("SpiderPerLoadNum")); } }
        public static string ResultConnString { get { return Convert.ToString(ComponentCache.GetKey("ResultConnString")); } }
        /// <summary>
        /// Splits on commas without trimming or dropping empties, e.g. "a, b,,c" gives "a", " b",
        /// "" and "c".
        /// </summary>
        public static string[] StopWords { get { return ComponentCache.GetKey("StopWord").ToString().Split(",".ToCharArray()); } }
               public static string CatalogDALAssembly{get{return ComponentCache.GetKey("CatalogDALAssembly");}}
        public static string CatalogDALClass{get{return ComponentCache.GetKey("CatalogDALClass");}}
        /// <summary>
        /// Convert.ToBoolean accepts only "True" or "False" in any case; a missing key gives false
        /// and any other text throws FormatException.
        /// </summary>
        public static bool IsDeleteFile { get { return Convert.ToBoolean(ComponentCache.GetKey("IsDeleteFile")); } }
        /// <summary>
        /// Service flags live in the runtime cache, not the settings file; a service never stopped
        /// reads as true.
        /// </summary>
        public static bool SpiderServiceStatus { get { return SECaching.ServiceStatus.Status.GetStatus("SpiderService"); } }
        
        
        public static bool AnalysisServiceStatus { get { return SECaching.ServiceStatus.Status.GetStatus("AnalysisService"); } }
        public static bool IndexServiceStatus { get { return SECaching.ServiceStatus.Status.GetStatus("IndexService"); } }
        /// <summary>
        /// Clears the flag only if a status read has already created it; see Status.StopService.
        /// </summary>
        public static void StopSpideServicer() { SECaching.ServiceStatus.Status.StopService("SpiderService"); }
        public static void StopAnalysisService() { SECaching.ServiceStatus.Status.StopService("AnalysisService"); }
        public static void StopIndexService() { SECaching.ServiceStatus.Status.StopService("IndexService"); }
        /// <summary>
        /// 解析等待时间
        /// </summary>
        public static short AnalysisSleep { get { return Convert.ToInt16(ComponentCache.GetKey("AnalysisSleep")); } }
        /// <summary>
        /// 索引等待时间
        /// </summary>
        public static short IndexSleep { get { return Convert.ToInt16(ComponentCache.GetKey("IndexSleep")); } }
        public static bool Incessancy { get { return Convert.ToBoolean(ComponentCache.GetKey("Incessancy"));}}
        public static int SearchTextLength{ get {return Convert.ToInt16(ComponentCache.GetKey("SearchTextLength"));}}
        public static int DownloadErrorNum { get { return Convert.ToInt16(ComponentCache.GetKey("DownloadErrorNum")); } }
        public static int DownloadErrorSleep { get { return Convert.ToInt32(ComponentCache.GetKey("DownloadErrorSleep")); } }
        public static int SpiderSleep { get { return Convert.ToInt32(ComponentCache.GetKey("SpiderSleep")); } }
        public static string CatalogDAL { get { return Convert.ToString(ComponentCache.GetKey("CatalogDAL"));}}
        public static bool IsGetTopCatalog { get { return Convert.ToBoolean(ComponentCache.GetKey("IsGetTopCatalog")); } }
        public static int AutoMatchTimer { get { return Convert.ToInt32(ComponentCache.GetKey("AutoMatchTimer")); } }
        public static string PhotoTargetPath
        {
            get { return ComponentCache.GetKey("PhotoTargetPath"); }
        }

        public static short ThumbnailSize // 缩略图尺寸 比如 80 表示为 80X80
        {
            get { return Convert.ToInt16(ComponentCache.GetKey("ThumbnailSize")); }
        }
        public static short PhotoMinSize // 照片最小长度或宽度
        {
            get { return Convert.ToInt16(ComponentCache.GetKey("PhotoMinSize")); }
        }
    }
}
