/*
 * Writes a list of catalog-assembly entries through one static data-access object from
 * DALFactory.DataAccess. The list is passed as is, so the data layer decides what happens with a
 * null or empty list.
 */
using System.Web;
using System.Collections.Generic;
using Entity.AutoMatch;

namespace BLL.AutoMatch
{
    /// <summary>
    /// 目录匹配节点库操作
    /// </summary>
    public class CatalogAssembly
    {
        private static readonly IDAL.AutoMatch.ICatalogAssembly catalogAssembly = DALFactory.DataAccess.CreateCatalogAssembly();

        /// <summary>
        /// 写入目录匹配节点库
        /// </summary>
        /// <param name="CatalogAssemblys"></param>
        /// <returns></returns>
        public bool Write(List<Entity.AutoMatch.CatalogAssemblyBase> CatalogAssemblys)
        {
            return catalogAssembly.Write(CatalogAssemblys);
        }
    }
}
