/*
 * Declares the data-access contracts used for admins, domains, URLs, XML files, parse results,
 * index data, configuration and catalogs. In the shown code ResultSqlDAL.Result implements IResult
 * over Result_<type> tables: Status 0 rows are dequeued and set to 1, and Status 2 rows are read
 * for matching. ResultSqlDAL.ParsingTypeStore implements IParsingTypeStore to build those tables.
 */
using System.Collections.Generic;
using System.Data;
using Entity;
using Entity.Config;
using Entity.AssemblyConfig;
using Entity.AutoMatch;

namespace IDAL
{
    /// <summary>
    /// 数据访问层接口: 每个接口只有实现类与调用者共同使用的成员
    /// </summary>
    public interface IAdmin
    {
        AdminBase Load(string AdminID);
        bool Delete(string AdminID);
        bool Add(AdminBase Admin);
        bool Update(AdminBase Admin);
        bool PasswordUpdate(AdminBase Admin);
        DataSet GetDataSet(string ParentID);
    }

    public interface IDomain
    {
        bool Insert(DomainBase domainBase);
        bool Delete(string domainName);
        DomainBase Load(string domainName);
        bool Update(DomainBase domainBase);
        List<DomainBase> GetDownloadList(int AnalysStatus);
        List<DomainBase> GetAnalysisList();
        DomainBase AnalysisLoad();
        DomainBase DownloadLoad();
        bool AnalysisStatusReset();
        bool DownloadStatusReset();
        bool DownloadStatusChange(DomainBase domainBase);
        bool DownloadEnd(string strDomain);
        bool DownloadBegin(string strDomain);
        bool AnalysisBegin(string strDomain);
        bool AnalysisEnd(string strDomain);
        bool ConfigUpdate(string strDomain, string strTagName);
        bool XmlFileAdd(string strSavePath, string type);
        DataSet GetDomain(int Status);
    }

    public interface IShieldDomain
    {
        bool Add(ShieldDomainBase ShieldDomain);
        DataSet GetDataSet(string keyword);
        bool Delete(string Domain);
    }

    public interface IUrl
    {
        List<UrlBase> GetAnalysisList(DomainBase domainBase);
        List<UrlBase> GetDownloadList(DomainBase domainBase);
        bool URLDownloaded(UrlBase urlBase);
        bool URLAnalysed(UrlBase urlBase);
        bool Insert(UrlBase urlBase);
        bool NewUrlInsert(List<UrlBase> Urls);
    }

    public interface IXMLFile
    {
        bool Insert(XMLFileBase xmlFileBase);
        bool Delete(XMLFileBase xmlFileBase);
        bool Update(XMLFileBase xmlFileBase);
        List<XMLFileBase> GetList(int status);
    }

    public interface IResult
    {
        /// <summary>
        /// The SQL implementation inserts each row with an empty ParentGuid and merges every other
        /// row into its parent by Guid, returning an empty string whether or not it succeeds.
        /// </summary>
        string ResultAdd(DataTable Table, string ParsingType);
        /// <summary>
        /// The SQL implementation ignores both arguments and returns null.
        /// </summary>
        DataTable ReadResult(string FilePath, string ParsingType);
        /// <summary>
        /// In the SQL implementation this returns up to IndexRowNum Status 0 rows in ID order and
        /// marks them 1, or null when the table is missing or no rows wait.
        /// </summary>
        DataTable ReadResult(string ParsingType);
        void ReturnStatus(string ParsingType, Dictionary<string, int> StatusList);
        /// <summary>
        /// Returns at most 200 Status 2 rows with Guid, Status and the dictionary's keys as
        /// columns; the values are not used.
        /// </summary>
        DataTable ReadMatch(string ParsingType, Dictionary<string, string> MatchColumns);
        void WriteMatch(string ParsingType, DataTable Table);
    }

    /// <summary>
    /// 索引数据来源
    /// </summary>
    public interface IIndexData
    {
        DataTable ReadResult(string ParsingType);
        void ReturnStatus(string ParsingType, Dictionary<string, int> StatusList);
    }

    public interface IParsingTypeStore
    {
        /// <summary>
        /// The SQL implementation alters Result_&lt;name&gt; when it exists, creates it otherwise,
        /// and returns false in both cases.
        /// </summary>
        bool CreateStore(string ParsingTypeName);
    }

    public interface IDomainConfig
    {
        bool Write(DomainConfigBase Config, string DomainName);
    }

    public interface IParsingType
    {
        bool Write(ParsingTypeBase ParsingType, string TypeName);
    }

    public interface IUrlAssembly
    {
        bool Write(UrlAssemblyBase UrlAssembly);
    }

    public interface ITextParsingAssembly
    {
        bool Write(TextParsingAssemblyBase TextAssembly);
    }

    public interface IMatchCatalog
    {
        List<CatalogAssemblyBase> Read();
        bool Write(List<CatalogAssemblyBase> MatchCatalogs);
    }

    /// <summary>
    /// 搜索配置 (无调用者)
    /// </summary>
    public interface ISearchConfig
    {
    }

    /// <summary>
    /// 分类读写, SECaching的分类缓冲使用
    /// </summary>
    public interface ICatalog
    {
        List<CatalogBase> Reader(string CatalogName);
        bool Write(List<CatalogBase> Catalogs, string CatalogName);
    }
}

namespace IDAL.AutoMatch
{
    /// <summary>
    /// Shares its name with IDAL.ICatalog; inside IDAL.AutoMatch, ICatalog resolves to this
    /// write-only one first.
    /// </summary>
    public interface ICatalog
    {
        bool Write(List<CatalogBase> Catalogs, string Name);
    }

    public interface ICatalogAssembly
    {
        bool Write(List<CatalogAssemblyBase> CatalogAssemblys);
    }
}
