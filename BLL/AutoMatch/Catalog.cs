/*
 * Writes a list of catalog match entries under a given name through one shared data-access object
 * from DALFactory.DataAccess. Neither argument is checked, and the result is the data layer's own
 * flag.
 */
using System.Collections.Generic;
using Entity.AutoMatch;
using Components;

namespace BLL.AutoMatch
{
    /// <summary>
    /// 目录匹配库操作
    /// </summary>
    public class Catalog
    {
        private static readonly IDAL.AutoMatch.ICatalog catalog = DALFactory.DataAccess.CreateCatalog();

        /// <summary>
        /// 写目录匹配库
        /// </summary>
        /// <param name="Catalogs"></param>
        /// <param name="Name"></param>
        /// <returns></returns>
        public bool Write(List<CatalogBase> Catalogs, string Name)
        {
            return catalog.Write(Catalogs, Name);
        }
    }
}
