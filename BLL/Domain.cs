using System;
using System.Collections.Generic;
using System.Data;
using Entity;
using IDAL;

namespace BLL
{
    /// <summary>
    /// 业务逻辑层 域名
    /// </summary>
    public class Domain : IDomain
    {
        /// <summary>
        /// One data-access instance shared by every Domain object and by the static DomainLog.
        /// </summary>
        private static readonly IDomain domain = DALFactory.DataAccess.CreateDomain();

        /// <summary>
        /// 插入新的域名
        /// </summary>
        /// <param name="domainBase"></param>
        /// <returns></returns>
        public bool Insert(DomainBase domainBase)
        {
            if (domainBase == null)
            {
                return false;
            }
            return domain.Insert(domainBase);
        }

        /// <summary>
        /// 删除域名
        /// </summary>
        /// <param name="domainName">网站域名</param>
        /// <returns></returns>
        public bool Delete(string domainName)
        {
            // A null name throws here; only an empty name returns false.
            if (domainName.ToString() == "")
            {
                return false;
            }
            return domain.Delete(domainName);
        }

        /// <summary>
        /// 加载域名对象
        /// </summary>
        /// <param name="domainName">网站域名</param>
        /// <returns></returns>
        public DomainBase Load(string domainName)
        {
            // A null name is not treated as empty and is still passed to the data layer; only ""
            // returns null.
            if (domainName != "")
            {
                return domain.Load(domainName);
            }
            return null;
        }

        /// <summary>
        /// 修改域名实体
        /// </summary>
        /// <param name="domainBase"></param>
        /// <returns></returns>
        public bool Update(DomainBase domainBase)
        {
            if (domainBase == null)
            {
                return false;
            }
            return domain.Update(domainBase);
        }

        /// <summary>
        /// 获取未下载分析的所有域名列表
        /// </summary>
        public List<DomainBase> GetDownloadList(int AnalysStatus)
        {
            return domain.GetDownloadList(AnalysStatus);
        }

        /// <summary>
        /// 获取未解析的所有的域名列表
        /// </summary>
        public List<DomainBase> GetAnalysisList()
        {
            return domain.GetAnalysisList();
        }

        /// <summary>
        /// 加载未解析的域名
        /// </summary>
        public DomainBase AnalysisLoad()
        {
            return domain.AnalysisLoad();//加载未解析的域名
        }

        /// <summary>
        /// 加载没有下载的域名
        /// </summary>
        public DomainBase DownloadLoad()
        {
            return domain.DownloadLoad();
        }

        /// <summary>
        /// 获取未下载的域名字符串
        /// </summary>
        /// <returns>Return string</returns>
        public string DownloadLoadString()
        {
            DomainBase domainBase = domain.DownloadLoad();//加载没有下载的域名
            // Turns "no domain waiting" into an empty string instead of null.
            if (domainBase == null) { return ""; }
            return domainBase.DomainName;
        }

        /// <summary>
        /// 所有域名的解析状态复位
        /// </summary>
        public bool AnalysisStatusReset()
        {
            return domain.AnalysisStatusReset();
        }

        /// <summary>
        /// 重置所有域名的下载状态
        /// </summary>
        public bool DownloadStatusReset()
        {
            return domain.DownloadStatusReset();
        }

        /// <summary>
        /// 网站状态修改
        /// </summary>
        /// <param name="domainBase"></param>
        /// <returns></returns>
        public bool DownloadStatusChange(DomainBase domainBase)
        {
            return domain.DownloadStatusChange(domainBase);
        }

        /// <summary>
        /// 下载错误时候网站状态更新
        /// </summary>
        /// <param name="strDomain"></param>
        /// <returns></returns>
        public bool DomainError(string strDomain)
        {
            DomainBase domainBase = new DomainBase();
            domainBase.DomainName = strDomain;
            // Sends the name, the DownloadBad status and the time of the failure.
            domainBase.Status = (byte)Entity.EnumOption.DomainStatus.DownloadBad;
            domainBase.Lasttime = DateTime.Now;
            return DownloadStatusChange(domainBase);
        }

        /// <summary>
        /// 一个网站下载完毕 更新表 
        /// </summary>
        /// <param name="strDomain">域名</param>
        /// <returns></returns>
        public bool DownloadEnd(string strDomain)
        {
            return domain.DownloadEnd(strDomain);
        }

        /// <summary>
        /// 网站下载开始
        /// </summary>
        /// <param name="strDomain"></param>
        /// <returns></returns>
        public bool DownloadBegin(string strDomain)
        {
            return domain.DownloadBegin(strDomain);
        }

        /// <summary>
        /// 一个网站解析开始的
        /// </summary>
        /// <param name="strDomain">域名</param>
        /// <returns></returns>
        public bool AnalysisBegin(string strDomain)
        {
            return domain.AnalysisBegin(strDomain);
        }

        /// <summary>
        /// 一个网站解析结束
        /// </summary>
        /// <param name="strDomain">域名</param>
        /// <returns></returns>
        public bool AnalysisEnd(string strDomain)
        {
            return domain.AnalysisEnd(strDomain);
        }

        /// <summary>
        /// 网站配置动态修改
        /// </summary>
        /// <param name="strDomain"></param>
        /// <param name="strTagName"></param>
        /// <returns></returns>
        public bool ConfigUpdate(string strDomain, string strTagName)
        {
            return domain.ConfigUpdate(strDomain, strTagName);
        }

        /// <summary>
        /// 插入XML
        /// </summary>
        /// <param name="strSavePath"></param>
        /// <param name="type"></param>
        /// <returns></returns>
        public bool XmlFileAdd(string strSavePath, string type)
        {
            return domain.XmlFileAdd(strSavePath, type);
        }

        /// <summary>
        /// 记录域名下载
        /// </summary>
        /// <param name="Domain">域名</param>
        /// <param name="TimeType">begin or end</param>
        public static void DomainLog(string Domain, string LogType, string TimeType)
        {
            // Null or empty domains are ignored. A null LogType or TimeType throws.
            if (string.IsNullOrEmpty(Domain)) { return; }
            Domain Domain_Service = new Domain();
            // Comparison ignores case; any log type other than "spider" is treated as analysis.
            if (LogType.ToLower() == "spider")
            {
                // Any time type other than "begin" is treated as end.
                if (TimeType.ToLower() == "begin")
                {
                    Domain_Service.DownloadBegin(Domain);
                }
                else
                {
                    Domain_Service.DownloadEnd(Domain);
                }
            }
            else
            {
                if (TimeType.ToLower() == "begin")
                {
                    Domain_Service.AnalysisBegin(Domain);
                }
                else
                {
                    Domain_Service.AnalysisEnd(Domain);
                }
            }
        }

        public DataSet GetDomain(int Status)
        {
            return domain.GetDomain(Status);
        }

    }
}
