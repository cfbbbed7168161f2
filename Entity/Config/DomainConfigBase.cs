/*
 * Gathers what is configured for downloading one domain: login details, a list of URL parsing
 * entries, a list of text parsing definitions, and an optional domain filter. The parameterless
 * constructor gives ready-to-fill empty objects, whereas the three-argument one adopts the
 * caller's objects as they are. Domain, Name, ParentDomain and DomainFilters are set only through
 * their properties.
 */
using System;
using System.Collections.Generic;

namespace Entity.Config
{
    [Serializable]
    /// <summary>
    /// 域名下载配置
    /// </summary>
    public class DomainConfigBase
    {
        private string FDomain;

        /// <summary>
        /// 域名
        /// </summary>
        public string Domain
        {
            get { return FDomain; }
            set
            {
                FDomain = value;
            }
        }

        private string FName;

        /// <summary>
        /// 站点名称
        /// </summary>
        public string Name
        {
            get
            {
                return FName;
            }
            set
            {
                FName = value;
            }
        }

        private LoginInfoBase FLoginInfo;

        /// <summary>
        /// 登录信息
        /// </summary>
        public LoginInfoBase LoginInfo
        {
            get
            {
                return FLoginInfo;
            }
            set
            {
                FLoginInfo = value;
            }
        }

        private List<UrlParsingBase> FUrlParsings;

        /// <summary>
        /// url解析类型
        /// </summary>
        public List<UrlParsingBase> UrlParsings
        {
            get
            {
                return FUrlParsings;
            }
            set
            {
                FUrlParsings = value;
            }
        }

        private List<TextParsingBase> FTextParsings;

        /// <summary>
        /// 分析类型
        /// </summary>
        public List<TextParsingBase> TextParsings
        {
            get
            {
                return FTextParsings;
            }
            set
            {
                FTextParsings = value;
            }
        }

        /// <summary>
        /// Allocating the login object and both lists here lets callers add entries straight away
        /// without null checks. The strings and DomainFilters stay null, and IsFilter stays false.
        /// </summary>
        public DomainConfigBase()
        {
            FLoginInfo = new LoginInfoBase();
            FUrlParsings = new List<UrlParsingBase>();
            FTextParsings = new List<TextParsingBase>();
        }

        /// <summary>
        /// Stores the three references themselves, not copies. A null argument therefore yields a
        /// null property, and changes the caller later makes to a list appear here too.
        /// </summary>
        public DomainConfigBase(LoginInfoBase LoginInfo, List<UrlParsingBase> UrlParsings, List<TextParsingBase> TextParsings)
        {
            FLoginInfo = LoginInfo;
            FUrlParsings = UrlParsings;
            FTextParsings = TextParsings;
        }

        #region 过滤器

        /// <summary>
        /// Only stored here. Nothing in this class reads it or checks it against IsFilter, so a
        /// null array with IsFilter true is accepted.
        /// </summary>
        private string[] FDomainFilters;

        /// <summary>
        /// 域名过滤范围
        /// </summary>
        public string[] DomainFilters
        {
            get
            {
                return FDomainFilters;
            }
            set
            {
                FDomainFilters = value;
            }
        }

        private bool FIsFilter;

        /// <summary>
        /// 是否进行域名过滤
        /// </summary>
        public bool IsFilter
        {
            get
            {
                return FIsFilter;
            }
            set
            {
                FIsFilter = value;
            }
        }

        #endregion

        private string FParentDomain;

        /// <summary>
        /// 父级域名
        /// </summary>
        public string ParentDomain
        {
            get
            {
                return FParentDomain;
            }
            set
            {
                FParentDomain = value;
            }
        }
    }
}
