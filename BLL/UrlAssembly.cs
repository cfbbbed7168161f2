using Entity.AssemblyConfig;

namespace BLL
{
    /// <summary>
    /// Implements the data-layer interface it wraps, so it can stand in for it.
    /// </summary>
    public class UrlAssembly : IDAL.IUrlAssembly
    {
        //数据访问层实例化
        private static readonly IDAL.IUrlAssembly urlAssembly = DALFactory.DataAccess.CreateUrlAssembly(); 

        /// <summary>
        /// URL节点库
        /// </summary>
        /// <param name="UrlAssembly"></param>
        /// <returns></returns>
        public bool Write(UrlAssemblyBase UrlAssembly)
        {
            return urlAssembly.Write(UrlAssembly);
        }
    }
}
