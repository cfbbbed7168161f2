/*
 * Creates the catalog data-access object named by the CatalogDALAssembly and CatalogDALClass
 * settings, re-reading both on each call.
 */
using System.Reflection;
using IDAL;
using SECaching.ConfigCaching;
namespace SECaching
{
    internal class Factory
    {
        public static ICatalog CreateCatalog()
        {
            return (ICatalog)Assembly.Load(ComponentCaching.CatalogDALAssembly).CreateInstance(ComponentCaching.CatalogDALClass);
        }


    }
}
