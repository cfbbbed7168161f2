using System.Data;
using Entity;

namespace BLL
{
    /// <summary>
    /// 业务逻辑层 屏蔽网站
    /// </summary>
    public class ShieldDomain
    {
        //数据访问层实例化
        private static readonly IDAL.IShieldDomain shieldDomain = DALFactory.DataAccess.CreateShieldDomain();

        /// <summary>
        /// 删除屏蔽的网站
        /// </summary>
        /// <param name="Domain">网站名称</param>
        /// <returns></returns>
        public bool Delete(string Domain)
        {
            // Unlike the URL and domain classes, nothing here is checked for null or empty input;
            // the data layer receives the value unchanged.
            return shieldDomain.Delete(Domain);
        }

        /// <summary>
        /// 得到屏蔽的所有网址
        /// </summary>
        /// <param name="keyword">搜索条件(网址 支持模糊匹配)</param>
        /// <returns></returns>
        public DataSet GetDataSet(string keyword)
        {
            // The keyword is passed through unchanged; how a partial match is done is left to the
            // data layer.
            return shieldDomain.GetDataSet(keyword);
        }

        /// <summary>
        /// 添加屏蔽网站
        /// </summary>
        /// <param name="ShieldDomain"></param>
        /// <returns></returns>
        public bool Add(Entity.ShieldDomainBase ShieldDomain)
        {
            return shieldDomain.Add(ShieldDomain);
        }

    }
}
