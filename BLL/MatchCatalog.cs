/*
 * Reads and writes the whole list of catalog match nodes through one static data-access object.
 * Read returns the data layer's list and Write its success flag, both unchanged.
 */
using System.Collections.Generic;
using Entity.AutoMatch;
using Entity;

namespace BLL
{
    /// <summary>
    /// 目录匹配数据层
    /// </summary>
    public class MatchCatalog
    {
        private static readonly IDAL.IMatchCatalog catalog = DALFactory.DataAccess.CreateMatchCatalog(); 

        public List<Entity.AutoMatch.CatalogAssemblyBase> Read()
        {
            return catalog.Read();
        }

        public bool Write(List<Entity.AutoMatch.CatalogAssemblyBase> MatchCatalogs)
        {
            return catalog.Write(MatchCatalogs);
        }
    }
}
