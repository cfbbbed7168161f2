/*
 * Stores a domain's configuration through a shared data-access object. The write is refused with
 * false before any data access when the domain name is null or empty or the configuration is null.
 */
using Entity.Config;
using IDAL;

namespace BLL
{
    /// <summary>
    /// 配置操作
    /// </summary>
    public class DomainConfig : IDomainConfig
    {
        //数据访问层实例化
        private static readonly IDomainConfig domainConfig = DALFactory.DataAccess.CreateDomainConfig(); 

        /// <summary>
        /// 写入配置实体
        /// </summary>
        /// <param name="Config"></param>
        /// <param name="DomainName"></param>
        /// <returns></returns>
        public bool Write(DomainConfigBase Config,string DomainName)
        {
            if (string.IsNullOrEmpty(DomainName))
            {
                return false;
            }
            // Because both checks come first, the data layer never gets a blank name or a null
            // configuration from this method.
            if (Config == null)
            {
                return false;
            }
            return domainConfig.Write(Config, DomainName);
        }

    }
}
