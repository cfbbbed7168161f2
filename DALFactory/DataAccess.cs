/*
 * Builds data access objects at run time by reflection, so callers depend only on the IDAL
 * interfaces while configuration decides which concrete classes they get. Each Create method takes
 * an assembly name from ComponentCaching and appends a fixed class name to that same string to
 * form the full type name. It then loads the assembly, creates the type through its public
 * parameterless constructor and casts the result to the interface. The assembly name therefore
 * also serves as the root namespace of the classes inside it. Interfaces are spread over several
 * configured assemblies, and each call returns a new instance.
 */
using System.Reflection;
using SECaching.ConfigCaching;


namespace DALFactory
{
	/// <summary>
	/// Abstract Factory pattern to create data access objects.
    /// </summary>
    public sealed class DataAccess
    {
        /// <summary>
        /// The private constructor stops instances from being made, so the class is used only
        /// through its static methods.
        /// </summary>
        private DataAccess()
        {
        }

        /// <summary>
        /// These four names are read once, when the class is first used, so the methods that use
        /// these fields do not see values that ComponentCaching returns later.
        /// </summary>
        private static readonly string path = ComponentCaching.ServiceDAL;
        private static readonly string domainConfigPath = ComponentCaching.DomainConfigDAL;
        private static readonly string parsingTypePath = ComponentCaching.ParsingTypeDAL;
        private static readonly string resultPath = ComponentCaching.ResultDAL;

        /// <summary>
        /// 从DAL服务层，创建域节点接口对象
        /// </summary>
        /// <returns>接口对象</returns>
        public static IDAL.IDomain CreateDomain()
        {
            // For a configured name such as MyDal, the type looked up is MyDal.Domain inside the
            // assembly named MyDal.
            string ClassNamespace = path + ".Domain";
            // Assembly.Load throws if the named assembly cannot be found, but CreateInstance
            // returns null when the type is missing, so the cast then passes null to the caller
            // instead of failing here.
            object objType = Assembly.Load(path).CreateInstance(ClassNamespace);
            // The cast throws InvalidCastException if the created type does not implement the
            // interface.
            return (IDAL.IDomain)objType;
        }

        /// <summary>
        /// 从DAL服务层，创建管理员信息接口对象
        /// </summary>
        /// <returns></returns>
        public static IDAL.IAdmin CreateAdmin()
        {
            string ClassNamespace = path + ".Admin";
            object objType = Assembly.Load(path).CreateInstance(ClassNamespace);
            return (IDAL.IAdmin)objType;
        }
        /// <summary>
        /// 从DAL服务层，创建域安全字接口对象
        /// </summary>
        /// <returns></returns>
        public static IDAL.IShieldDomain CreateShieldDomain()
        {
            string ClassNamespace = path + ".ShieldDomain";
            object objType = Assembly.Load(path).CreateInstance(ClassNamespace);
            return (IDAL.IShieldDomain)objType;
        }
        /// <summary>
        /// 从DAL服务层，创建网址域接口对象
        /// </summary>
        /// <returns></returns>
        public static IDAL.IUrl CreateUrl()
        {
            string ClassNamespace = path + ".Url";
            object objType = Assembly.Load(path).CreateInstance(ClassNamespace);
            return (IDAL.IUrl)objType;
        }
        /// <summary>
        /// 从DAL服务层，创建搜索结果接口对象
        /// </summary>
        /// <returns></returns>
        public static IDAL.IResult CreateResult()
        {
            // Results come from the assembly named by resultPath, not from path like the domain,
            // admin, shield, url and XML file objects.
            string ClassNamespace = resultPath + ".Result";
            object objType = Assembly.Load(resultPath).CreateInstance(ClassNamespace);
            return (IDAL.IResult)objType;
        }
        /// <summary>
        /// 从DAL服务层，创建XML文件接口对象
        /// </summary>
        /// <returns></returns>
        public static IDAL.IXMLFile CreateXMLFile()
        {
            string ClassNamespace = path + ".XMLFile";
            object objType = Assembly.Load(path).CreateInstance(ClassNamespace);
            return (IDAL.IXMLFile)objType;
        }
        /// <summary>
        /// 从DAL服务层，创建域节点配置接口对象
        /// </summary>
        /// <returns></returns>
        public static IDAL.IDomainConfig CreateDomainConfig()
        {
            // Domain configuration, url assembly and text parsing assembly objects all come from
            // the assembly named by domainConfigPath.
            string ClassNamespace = domainConfigPath + ".DomainConfig";
            object objType = Assembly.Load(domainConfigPath).CreateInstance(ClassNamespace);
            return (IDAL.IDomainConfig)objType;
        }
        /// <summary>
        /// 从DAL服务层，创建解析类型接口对象
        /// </summary>
        /// <returns></returns>
        public static IDAL.IParsingType CreateParsingType()
        {
            // Parsing types and match catalogs share the assembly named by parsingTypePath.
            string ClassNamespace = parsingTypePath + ".ParsingType";
            object objType = Assembly.Load(parsingTypePath).CreateInstance(ClassNamespace);
            return (IDAL.IParsingType)objType;
        }
        /// <summary>
        /// 从DAL服务层，创建网址组件集合接口对象
        /// </summary>
        /// <returns></returns>
        public static IDAL.IUrlAssembly CreateUrlAssembly()
        {
            string ClassNamespace = domainConfigPath + ".UrlAssembly";
            object objType = Assembly.Load(domainConfigPath).CreateInstance(ClassNamespace);
            return (IDAL.IUrlAssembly)objType;
        }
        /// <summary>
        /// 从DAL服务层，创建词库接口对象
        /// </summary>
        /// <returns></returns>
        public static IDAL.AutoMatch.ICatalog CreateCatalog()
        {
            // The class sits in an AutoMatch sub-namespace, so a name MyDal gives
            // MyDal.AutoMatch.Catalog; CatalogDAL is read from ComponentCaching on each call
            // instead of being cached in a field.
            string ClassNamespace = ComponentCaching.CatalogDAL + ".AutoMatch.Catalog";
            object objType = Assembly.Load(ComponentCaching.CatalogDAL).CreateInstance(ClassNamespace);

            return (IDAL.AutoMatch.ICatalog)objType;
        }
        /// <summary>
        /// 从DAL服务层，创建词库组件集合接口对象
        /// </summary>
        /// <returns></returns>
        public static IDAL.AutoMatch.ICatalogAssembly CreateCatalogAssembly()
        {
            string ClassNamespace = ComponentCaching.CatalogDAL + ".AutoMatch.CatalogAssembly";
            object objType = Assembly.Load(ComponentCaching.CatalogDAL).CreateInstance(ClassNamespace);

            return (IDAL.AutoMatch.ICatalogAssembly)objType;
        }
        /// <summary>
        /// 从DAL服务层，创建文本解析组件集合接口对象
        /// </summary>
        /// <returns></returns>
        public static IDAL.ITextParsingAssembly CreateTextParsingAssembly()
        {
            string ClassNamespace = domainConfigPath + ".TextParsingAssembly";
            object objType = Assembly.Load(domainConfigPath).CreateInstance(ClassNamespace);
            return (IDAL.ITextParsingAssembly)objType;
        }
        /// <summary>
        /// 从DAL服务层，创建词性存储对象
        /// </summary>
        /// <returns></returns>
        public static IDAL.IParsingTypeStore CreateParsingTypeStore()
        {
            // ResultDAL is read on each call here rather than through resultPath, so this method
            // uses whatever value ComponentCaching returns at call time.
            string ClassNamespace = ComponentCaching.ResultDAL + ".ParsingTypeStore";
            object objType = Assembly.Load(ComponentCaching.ResultDAL).CreateInstance(ClassNamespace);
            return (IDAL.IParsingTypeStore)objType;

        }
        /// <summary>
        /// 从DAL服务层，创建词库项接口对象
        /// </summary>
        /// <returns></returns>
        public static IDAL.IMatchCatalog CreateMatchCatalog()
        {
            string ClassNamespace = parsingTypePath + ".MatchCatalog";
            object objType = Assembly.Load(parsingTypePath).CreateInstance(ClassNamespace);
            return (IDAL.IMatchCatalog)objType;
        }

    }
}
