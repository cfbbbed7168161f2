/*
 * Reads and writes crawler URL rows in SQL Server. Two loaders run stored procedures that return a
 * batch of URLs for a domain, one for parsing and one for downloading, and map each row into a
 * UrlBase. Four writers record a finished download, store the parse result, and add one URL or a
 * list of URLs. Each call opens its own SqlConnection from strConnectString, runs its command and
 * closes the connection in finally, so the calls share only the connection string, the ISDebug
 * switch and strLastError. Objects from GetDownloadList carry no Domain, so a caller must set it
 * before passing them to URLDownloaded.
 */
using System;
using System.Data;
using System.Data.SqlClient;
using IDAL;
using Entity;
using System.Collections.Generic;
using System.Reflection;


namespace SQLDAL
{
    /// <summary>
    /// Each method returns null or false on failure when ISDebug is 0 and leaves the message in
    /// LastError; any other ISDebug value rethrows as a plain Exception carrying the message and
    /// stack trace.
    /// </summary>
    public class Url : CBase, IUrl
    {
        #region URL解析


        /// <summary>
        /// 加载用于解析的URL
        /// </summary>
        /// <param name="domainBase">domain</param>
        /// <returns></returns>
        public List<UrlBase> GetAnalysisList(DomainBase domainBase)
        {
            // listUrl starts as null and is replaced only once the procedure has run, so any path
            // that never reaches the reading loop returns null.
            List<UrlBase> listUrl = null;
            // Only the empty string is treated as unset; a null connection string reaches the
            // SqlConnection constructor.
            if (strConnectString != "")
            {
                // The constructor sits outside the try, so an exception it raises for a badly
                // formed connection string goes to the caller whatever ISDebug holds.
                SqlConnection conn = new SqlConnection(strConnectString);
                // read stays null until ExecuteReader returns, so a failure before that point
                // leaves no reader open.
                SqlDataReader read = null;
                try
                {
                    // Opening inside the try sends connection failures, such as an unreachable
                    // server or a refused login, to the catch blocks, where they follow the
                    // ISDebug rule.
                    conn.Open();

                    // The stored procedure chooses which rows of the domain to return and how
                    // many; this method only maps the columns it gets back.
                    SqlCommand com = new SqlCommand("p_my_URLAnalysisList", conn);
                    com.CommandType = CommandType.StoredProcedure;

                    // The domain may be up to 100 characters here, while Insert and NewUrlInsert
                    // declare @Domain with 50.
                    SqlParameter parameter1 = com.Parameters.Add("@Domain", SqlDbType.VarChar, 100);
                    parameter1.Value = domainBase.DomainName;

                    SqlParameter parameter2 = com.Parameters.Add("@AnalysisNum", SqlDbType.Int, 4);
                    // The batch size comes from configuration, so the number of rows loaded per
                    // call is set outside this class.
                    parameter2.Value = SECaching.ConfigCaching.ComponentCaching.AnalysePerLoadNum;

                    SqlParameter parameter3 = com.Parameters.Add("@RETURN_VALUE", SqlDbType.Int, 4);
                    parameter3.Direction = ParameterDirection.ReturnValue;

                    // The reader streams rows over the open connection, so the connection has to
                    // stay open until the loop below ends.
                    read = com.ExecuteReader();

                    // The list is created only after the procedure has run, so an empty list means
                    // the call worked and matched no rows.
                    listUrl = new List<UrlBase>();
                    while (read.Read())
                    {
                        UrlBase o = new UrlBase();


                        ///因为下载器取出列表后不再保存Domain，解析时需要用到。
                        o.Domain = domainBase.DomainName;

                        // ToString turns a DBNull into an empty string, so these five text columns
                        // may be null without breaking the row, unlike the casts that follow.
                        o.LinkTitle = read["LinkTitle"].ToString();
                        o.Title = read["Title"].ToString();
                        o.SavePath = read["SavePath"].ToString();
                        o.FileType = read["FileType"].ToString();
                        o.Url = read["URL"].ToString();
                        // A cast that fails on any single row, for example Depth stored as
                        // smallint (boxed as short), throws InvalidCastException and the general
                        // catch below drops the whole batch to null.
                        o.Depth = (int)read["Depth"];
                        o.Type = (byte)read["Type"];
                        // The casts require urlid as bigint, Depth as int, Type as tinyint and
                        // Guid non-null; the three Parent columns below may be null and become
                        // empty strings.
                        o.UrlID = (long)read["urlid"];
                        o.Guid = (string)read["Guid"];

                        // The DBNull test has to come before the cast, because casting
                        // DBNull.Value to string throws.
                        o.ParentGuid = (read["ParentGuid"] == System.DBNull.Value) ? string.Empty : (string)read["ParentGuid"];
                        o.ParentUrl = (read["ParentUrl"] == System.DBNull.Value) ? string.Empty : (string)read["ParentUrl"];
                        o.ParentParsingType = (read["ParentParsingType"] == System.DBNull.Value) ? string.Empty : (string)read["ParentParsingType"];

                        listUrl.Add(o);
                    }
                    //关闭记录集
                    com.Dispose();
                    // Reader and command are disposed only on success; after an exception only the
                    // connection is closed in finally, which also ends the reader.
                    read.Dispose();
                }
                catch (SqlException ex)
                {
                    // Null, not an empty list, signals failure, so callers must tell null apart
                    // from a list with no rows.
                    listUrl = null;
                    // With ISDebug at 0 the error is logged under a location such as
                    // SQLDAL.Url:GetAnalysisList, built from the declaring type's full name and
                    // the method name.
                    if (ISDebug == 0)
                    {
                        strLastError = ex.Message;
                        ErrorLog(ex.Message + ex.StackTrace, MethodBase.GetCurrentMethod().DeclaringType.ToString() + ":" + MethodBase.GetCurrentMethod().Name);
                    }
                    else
                    {
                        // Only the text survives the rethrow, so callers cannot catch SqlException
                        // or read its error number.
                        throw new Exception(ex.Message + ex.StackTrace);
                    }
                }
                catch (Exception ex)
                {
                    // Failures other than SQL errors land here, such as the casts in the loop or a
                    // null domainBase when the parameter is filled.
                    listUrl = null;
                    if (ISDebug == 0)
                    {
                        strLastError = ex.Message;
                        ErrorLog(ex.Message + ex.StackTrace, MethodBase.GetCurrentMethod().DeclaringType.ToString() + ":" + MethodBase.GetCurrentMethod().Name);
                    }
                    else
                    {
                        throw new Exception(ex.Message + ex.StackTrace);
                    }
                }
                finally
                {
                    // Close in finally runs after success, after a handled error, and while a
                    // rethrown exception leaves the method, so the connection is closed on every
                    // path through the try.
                    conn.Close();
                }
            }
            else
            {
                // With an empty connection string the database is never touched and nothing is
                // logged. ISDebug is not checked on this path, so it never throws.
                strLastError = "错误信息: 数据库连接字符串尚未赋值！";
                listUrl = null;
            }

            return listUrl;
        }
        #endregion


        #region URL下载

        /// <summary>
        /// 加载用于下载的网url
        /// </summary>
        /// <param name="domainBase">domain值</param>
        /// <returns>定义URL列表用来下载操作</returns>
        public List<UrlBase> GetDownloadList(DomainBase domainBase)
        {
            // Follows the same pattern as GetAnalysisList, with a different procedure, batch size
            // and column mapping.
            List<UrlBase> listUrl = null;
            if (strConnectString != "")
            {
                SqlConnection conn = new SqlConnection(strConnectString);
                SqlDataReader read = null;
                try
                {
                    conn.Open();

                    SqlCommand com = new SqlCommand("p_my_URLDownloadList", conn);
                    com.CommandType = CommandType.StoredProcedure;

                    SqlParameter parameter1 = com.Parameters.Add("@Domain", SqlDbType.VarChar, 100);
                    parameter1.Value = domainBase.DomainName;

                    SqlParameter parameter2 = com.Parameters.Add("@DownloadNum", SqlDbType.Int, 4);
                    // The batch size for downloads is SpiderPerLoadNum, separate from the
                    // AnalysePerLoadNum that the parse loader uses.
                    parameter2.Value = SECaching.ConfigCaching.ComponentCaching.SpiderPerLoadNum;

                    SqlParameter parameter3 = com.Parameters.Add("@RETURN_VALUE", SqlDbType.Int, 4);
                    parameter3.Direction = ParameterDirection.ReturnValue;

                    read = com.ExecuteReader();

                    listUrl = new List<UrlBase>();
                    while (read.Read())
                    {
                        // Domain, Title, LinkTitle, Depth and Type are not filled here, so these
                        // objects keep whatever defaults UrlBase gives them.
                        UrlBase o = new UrlBase();
                        // As in GetAnalysisList, a null ParentGuid or ParentParsingType (a root URL)
                        // reads as an empty string.
                        o.UrlID = (long)read["urlid"];
                        // These are direct string casts, not ToString as in GetAnalysisList. A
                        // null SavePath, FileType, URL or Guid throws InvalidCastException, which
                        // the general catch turns into a null result for the whole batch.
                        o.SavePath = (string)read["SavePath"];
                        o.FileType = (string)read["FileType"];
                        o.Url = (string)read["URL"];
                        o.Guid = (string)read["Guid"];
                        o.ParentGuid = (read["ParentGuid"] == System.DBNull.Value) ? string.Empty : (string)read["ParentGuid"];
                        o.ParentParsingType = (read["ParentParsingType"] == System.DBNull.Value) ? string.Empty : (string)read["ParentParsingType"];

                        listUrl.Add(o);
                    }
                    //关闭记录集
                    com.Dispose();
                    read.Dispose();
                }
                catch (SqlException ex)
                {
                    // Null again marks failure, as opposed to an empty list, which means the
                    // procedure returned no rows.
                    listUrl = null;
                    if (ISDebug == 0)
                    {
                        strLastError = ex.Message;
                        ErrorLog(ex.Message + ex.StackTrace, MethodBase.GetCurrentMethod().DeclaringType.ToString() + ":" + MethodBase.GetCurrentMethod().Name);
                    }
                    else
                    {
                        throw new Exception(ex.Message + ex.StackTrace);
                    }
                }
                catch (Exception ex)
                {
                    listUrl = null;
                    if (ISDebug == 0)
                    {
                        strLastError = ex.Message;
                        ErrorLog(ex.Message + ex.StackTrace, MethodBase.GetCurrentMethod().DeclaringType.ToString() + ":" + MethodBase.GetCurrentMethod().Name);
                    }
                    else
                    {
                        throw new Exception(ex.Message + ex.StackTrace);
                    }
                }
                finally
                {
                    // Reached on every path through the try, including a rethrow from the catch
                    // blocks.
                    conn.Close();
                }
            }
            else
            {
                strLastError = "错误信息: 数据库连接字符串尚未赋值！";
                // Same empty-connection-string path as in GetAnalysisList: no database access, no
                // log and no throw.
                listUrl = null;
            }

            return listUrl;
        }



        /// <summary>
        /// 下载后的URL状态更新。
        /// </summary>
        /// <param name="urlBase">URL对象</param>
        /// <returns>是否已经更新状态</returns>
        public bool URLDownloaded(UrlBase urlBase)
        {
            // The method returns true only from inside the try. Every other path falls through to
            // the false at the end.
            if (strConnectString != "")
            {
                SqlConnection conn = new SqlConnection(strConnectString);
                try
                {
                    conn.Open();
                    // Which columns the procedure updates with these four values is decided in the
                    // procedure itself.
                    SqlCommand com = new SqlCommand("p_my_URLDownloaded", conn);
                    com.CommandType = CommandType.StoredProcedure;
                    // The timeout is in seconds, so 1000000 lets a slow procedure run for about
                    // eleven and a half days before the client gives up.
                    com.CommandTimeout = 1000000;

                    // The size 4 has no effect on a BigInt parameter, whose size is fixed at 8
                    // bytes.
                    SqlParameter parameter1 = com.Parameters.Add("@UrlID", SqlDbType.BigInt, 4);
                    parameter1.Value = urlBase.UrlID;

                    SqlParameter parameter2 = com.Parameters.Add("@Domain", SqlDbType.VarChar, 100);
                    // A null Domain leaves the parameter without a value, so the call fails and
                    // the method returns false. Objects from GetDownloadList need Domain set
                    // first.
                    parameter2.Value = urlBase.Domain;

                    SqlParameter parameter3 = com.Parameters.Add("@ResponseTime", SqlDbType.Int, 4);
                    parameter3.Value = urlBase.ResponseTime;

                    SqlParameter parameter4 = com.Parameters.Add("@Status", SqlDbType.TinyInt, 4);
                    // Status is sent as a tinyint, so its value has to fit in 0 to 255 for the
                    // call to succeed.
                    parameter4.Value = urlBase.Status;

                    // The row count is ignored, so true means only that the call did not throw,
                    // even if no row matched UrlID.
                    com.ExecuteNonQuery();

                    com.Dispose();
                    // The finally block still closes the connection after this return.
                    return true;
                }
                catch (SqlException ex)
                {
                    if (ISDebug == 0)
                    {
                        strLastError = ex.Message;
                        ErrorLog(ex.Message + ex.StackTrace, MethodBase.GetCurrentMethod().DeclaringType.ToString() + ":" + MethodBase.GetCurrentMethod().Name);
                    }
                    else
                    {
                        throw new Exception(ex.Message + ex.StackTrace);
                    }
                }
                catch (Exception ex)
                {
                    if (ISDebug == 0)
                    {
                        strLastError = ex.Message;
                        ErrorLog(ex.Message + ex.StackTrace, MethodBase.GetCurrentMethod().DeclaringType.ToString() + ":" + MethodBase.GetCurrentMethod().Name);
                    }
                    else
                    {
                        throw new Exception(ex.Message + ex.StackTrace);
                    }
                }
                finally
                {
                    conn.Close();
                }
            }
            else
            {
                strLastError = "错误信息: 数据库连接字符串尚未赋值！";
            }
            // Reached after a failure handled with ISDebug at 0, or when the connection string is
            // empty.
            return false;
        }
        #endregion


        #region URL分析


        /// <summary>
        /// URL分析
        /// </summary>
        /// <param name="urlBase">URL对象</param>
        /// <returns>bool值</returns>
        public bool URLAnalysed(UrlBase urlBase)
        {
            if (strConnectString != "")
            {
                SqlConnection conn = new SqlConnection(strConnectString);
                try
                {
                    conn.Open();

                    // The table name cannot be a parameter, so it is built from the domain as U_
                    // plus the name; doubling any ] keeps the bracketed identifier closed, and a
                    // null domain gives the table name U_.
                    SqlCommand com = new SqlCommand("UPDATE [U_" + (urlBase.Domain ?? string.Empty).Replace("]", "]]") + "] SET Type=@Type ,Title=@Title,Analysed=1,AnalysStatus=0 WHERE UrlID=@UrlID", conn);
                    com.CommandType = CommandType.Text;
                    // The same very long timeout as the stored procedure calls, in seconds.
                    com.CommandTimeout = 1000000;


                    SqlParameter parameter1 = com.Parameters.Add("@UrlID", SqlDbType.BigInt, 4);
                    // UrlID picks the row inside the per-domain table. If no row matches, the
                    // update changes nothing and the method still returns true.
                    parameter1.Value = urlBase.UrlID;
                    // Parameter names are matched without case in SQL Server, so @title and @type
                    // bind to @Title and @Type in the statement.
                    SqlParameter parameter2 = com.Parameters.Add("@title", SqlDbType.VarChar, 400);
                    // Titles over 390 characters are cut to 390, which stays inside the 400
                    // declared for the parameter; a null Title throws here and is caught, so the
                    // method returns false.
                    if (urlBase.Title.Length > 390)
                        parameter2.Value = urlBase.Title.Substring(0, 390);
                    else
                        parameter2.Value = urlBase.Title;
                    SqlParameter parameter3 = com.Parameters.Add("@type", SqlDbType.TinyInt, 4);
                    // Type goes to the same column that GetAnalysisList later reads back as a
                    // byte, so it has to fit in a tinyint.
                    parameter3.Value = urlBase.Type;

                    // Besides Type and Title, the statement sets Analysed to 1 and AnalysStatus to
                    // 0 for the row, whatever they held before.
                    com.ExecuteNonQuery();

                    com.Dispose();
                    return true;
                }
                catch (SqlException ex)
                {
                    if (ISDebug == 0)
                    {
                        strLastError = ex.Message;
                        ErrorLog(ex.Message + ex.StackTrace, MethodBase.GetCurrentMethod().DeclaringType.ToString() + ":" + MethodBase.GetCurrentMethod().Name);
                    }
                    else
                    {
                        throw new Exception(ex.Message + ex.StackTrace);
                    }
                }
                catch (Exception ex)
                {
                    if (ISDebug == 0)
                    {
                        strLastError = ex.Message;
                        ErrorLog(ex.Message + ex.StackTrace, MethodBase.GetCurrentMethod().DeclaringType.ToString() + ":" + MethodBase.GetCurrentMethod().Name);
                    }
                    else
                    {
                        throw new Exception(ex.Message + ex.StackTrace);
                    }
                }
                finally
                {
                    conn.Close();
                }
            }
            else
            {
                strLastError = "错误信息: 数据库连接字符串尚未赋值！";
            }
            // Also reached when the connection string is empty, after the fixed message is stored.
            return false;
        }
        #endregion


        #region URL添加


        /// <summary>
        /// URL添加
        /// </summary>
        /// <param name="urlBase">URL对象</param>
        /// <returns>bool值</returns>
        public bool Insert(UrlBase urlBase)
        {
            if (strConnectString != "")
            {
                SqlConnection conn = new SqlConnection(strConnectString);
                try
                {
                    conn.Open();
                    // Adds a single URL through the same procedure that NewUrlInsert calls once
                    // for each item.
                    SqlCommand com = new SqlCommand("p_my_URLAdd", conn);
                    com.CommandType = CommandType.StoredProcedure;
                    com.CommandTimeout = 1000000;

                    // Domain is limited to 50 characters here, half of what the loaders declare,
                    // so a longer domain is cut before it reaches the procedure.
                    SqlParameter parameter1 = com.Parameters.Add("@Domain", SqlDbType.VarChar, 50);
                    parameter1.Value = urlBase.Domain;

                    // Title is declared as 100 characters here while URLAnalysed allows 400, so
                    // longer titles are cut to the declared size on insert.
                    SqlParameter parameter2 = com.Parameters.Add("@Title", SqlDbType.VarChar, 100);
                    // A null Title leaves the parameter without a value, so the call fails and the
                    // method returns false.
                    parameter2.Value = urlBase.Title;

                    SqlParameter parameter3 = com.Parameters.Add("@URL", SqlDbType.VarChar, 1000);
                    // The URL may be up to 1000 characters before it is cut to the declared size.
                    parameter3.Value = urlBase.Url;

                    SqlParameter parameter4 = com.Parameters.Add("@ParentID", SqlDbType.BigInt, 4);
                    // A value left out (a root URL has no parent) is sent as DBNull, as NewUrlInsert does.
                    parameter4.Value = (object)urlBase.ParentID ?? System.DBNull.Value;

                    SqlParameter parameter5 = com.Parameters.Add("@LinkTitle", SqlDbType.VarChar, 400);
                    // Unlike NewUrlInsert, an empty LinkTitle is sent as an empty string rather
                    // than DBNull, and a null one leaves the parameter without a value.
                    parameter5.Value = urlBase.LinkTitle;

                    SqlParameter parameter6 = com.Parameters.Add("@ParentTitle", SqlDbType.VarChar, 400);
                    // ParentTitle is treated the same way as LinkTitle: no DBNull substitution.
                    parameter6.Value = urlBase.ParentTitle;

                    SqlParameter parameter7 = com.Parameters.Add("@SavePath", SqlDbType.VarChar, 400);
                    // SavePath and FileType are sent as given, with no null handling.
                    parameter7.Value = urlBase.SavePath;

                    SqlParameter parameter8 = com.Parameters.Add("@FileType", SqlDbType.VarChar, 20);
                    parameter8.Value = urlBase.FileType;

                    SqlParameter parameter9 = com.Parameters.Add("@Depth", SqlDbType.Int, 4);
                    parameter9.Value = urlBase.Depth;

                    // These three names lack the @ prefix; SqlClient adds it when the command
                    // runs, so they bind the same way as the rest.
                    SqlParameter parameter10 = com.Parameters.Add("ParentGuid", SqlDbType.VarChar, 36);
                    parameter10.Value = (object)urlBase.ParentGuid ?? System.DBNull.Value;

                    SqlParameter parameter11 = com.Parameters.Add("ParentParsingType", SqlDbType.VarChar, 30);
                    parameter11.Value = (object)urlBase.ParentParsingType ?? System.DBNull.Value;

                    SqlParameter parameter12 = com.Parameters.Add("Guid", SqlDbType.VarChar, 36);
                    // 36 characters fits a GUID in its hyphenated text form. A null Guid is not
                    // replaced with DBNull, so the call fails.
                    parameter12.Value = urlBase.Guid;

                    com.ExecuteNonQuery();

                    com.Dispose();
                    // true means only that the procedure ran without throwing; its row count and
                    // return value are not checked.
                    return true;
                }
                catch (SqlException ex)
                {
                    if (ISDebug == 0)
                    {
                        strLastError = ex.Message;
                        ErrorLog(ex.Message + ex.StackTrace, MethodBase.GetCurrentMethod().DeclaringType.ToString() + ":" + MethodBase.GetCurrentMethod().Name);
                    }
                    else
                    {
                        throw new Exception(ex.Message + ex.StackTrace);
                    }
                }
                catch (Exception ex)
                {
                    if (ISDebug == 0)
                    {
                        strLastError = ex.Message;
                        ErrorLog(ex.Message + ex.StackTrace, MethodBase.GetCurrentMethod().DeclaringType.ToString() + ":" + MethodBase.GetCurrentMethod().Name);
                    }
                    else
                    {
                        throw new Exception(ex.Message + ex.StackTrace);
                    }
                }
                finally
                {
                    conn.Close();
                }
            }
            else
            {
                strLastError = "错误信息: 数据库连接字符串尚未赋值！";
            }
            // Reached after a handled failure or when the connection string is empty.
            return false;
        }


        /// <summary>
        /// 添加新的URL记录
        /// </summary>
        /// <param name="Urls">新的URL列表</param>
        /// <returns>bool值</returns>
        public bool NewUrlInsert(List<UrlBase> Urls)
        {
            if (strConnectString != "")
            {
                SqlConnection conn = new SqlConnection(strConnectString);
                try
                {
                    conn.Open();

                    // The command is built once, before the loop. An empty list runs nothing and
                    // returns true. A null list throws at foreach and is handled like any other
                    // failure.
                    SqlCommand com = new SqlCommand("p_my_URLAdd", conn);
                    com.CommandType = CommandType.StoredProcedure;
                    com.CommandTimeout = 1000000;

                    // All rows go through one command on one connection with no transaction, so a
                    // failure part way leaves the earlier rows inserted and returns false.
                    foreach (UrlBase item in Urls)
                    {
                        // The parameters are cleared and rebuilt for each row because the same
                        // command object is reused.
                        com.Parameters.Clear();

                        SqlParameter parameter1 = com.Parameters.Add("@Domain", SqlDbType.VarChar, 50);
                        parameter1.Value = item.Domain;

                        SqlParameter parameter2 = com.Parameters.Add("@Title", SqlDbType.VarChar, 100);
                        parameter2.Value = item.Title;

                        SqlParameter parameter3 = com.Parameters.Add("@URL", SqlDbType.VarChar, 1000);
                        parameter3.Value = item.Url;

                        // ParentID is a nullable value, so HasValue decides between the id and
                        // DBNull.
                        SqlParameter parameter4 = com.Parameters.Add("@ParentID", SqlDbType.BigInt, 4);

                        // Missing or empty optional values are sent as DBNull; a plain null would
                        // leave the parameter without a value and the call would fail.
                        if (item.ParentID.HasValue == false)
                        {
                            parameter4.Value = System.DBNull.Value;
                        }
                        else
                        {
                            parameter4.Value = item.ParentID;
                        }

                        SqlParameter parameter5 = com.Parameters.Add("@LinkTitle", SqlDbType.VarChar, 400);
                        // IsNullOrEmpty also maps an empty string to DBNull, so a row added here
                        // stores NULL where Insert would store an empty string.
                        if (string.IsNullOrEmpty(item.LinkTitle) == true)
                        {
                            parameter5.Value = System.DBNull.Value;
                        }
                        else
                        {
                            parameter5.Value = item.LinkTitle;
                        }

                        SqlParameter parameter6 = com.Parameters.Add("@ParentTitle", SqlDbType.VarChar, 400);
                        if (string.IsNullOrEmpty(item.ParentTitle) == true)
                        {
                            parameter6.Value = System.DBNull.Value;
                        }
                        else
                        {
                            parameter6.Value = item.ParentTitle;
                        }

                        SqlParameter parameter7 = com.Parameters.Add("@SavePath", SqlDbType.VarChar, 400);
                        // SavePath, FileType and Guid get no DBNull substitution, so a null in any
                        // of them fails that row and ends the loop.
                        parameter7.Value = item.SavePath;

                        SqlParameter parameter8 = com.Parameters.Add("@FileType", SqlDbType.VarChar, 20);
                        parameter8.Value = item.FileType;

                        SqlParameter parameter9 = com.Parameters.Add("@Depth", SqlDbType.Int, 4);
                        parameter9.Value = item.Depth;

                        SqlParameter parameter10 = com.Parameters.Add("ParentGuid", SqlDbType.VarChar, 36);

                        // ParentGuid and ParentParsingType are nulled the same way, so a root URL
                        // gets NULL parents.
                        if (string.IsNullOrEmpty(item.ParentGuid) == true)
                        {
                            parameter10.Value = System.DBNull.Value;
                        }
                        else
                        {
                            parameter10.Value = item.ParentGuid;
                        }

                        SqlParameter parameter11 = com.Parameters.Add("ParentParsingType", SqlDbType.VarChar, 30);

                        if (string.IsNullOrEmpty(item.ParentParsingType) == true)
                        {
                            parameter11.Value = System.DBNull.Value;
                        }
                        else
                        {
                            parameter11.Value = item.ParentParsingType;
                        }

                        SqlParameter parameter12 = com.Parameters.Add("Guid", SqlDbType.VarChar, 36);
                        parameter12.Value = item.Guid;

                        // Each item costs one round trip to the server. For a list of 3 where the
                        // second fails, the first stays inserted and the third is never sent.
                        com.ExecuteNonQuery();
                    }

                    com.Dispose();
                    // The connection is closed in finally after this return.
                    return true;
                }
                catch (SqlException ex)
                {
                    if (ISDebug == 0)
                    {
                        strLastError = ex.Message;
                        ErrorLog(ex.Message + ex.StackTrace, MethodBase.GetCurrentMethod().DeclaringType.ToString() + ":" + MethodBase.GetCurrentMethod().Name);
                    }
                    else
                    {
                        throw new Exception(ex.Message + ex.StackTrace);
                    }
                }
                catch (Exception ex)
                {
                    if (ISDebug == 0)
                    {
                        strLastError = ex.Message;
                        ErrorLog(ex.Message + ex.StackTrace, MethodBase.GetCurrentMethod().DeclaringType.ToString() + ":" + MethodBase.GetCurrentMethod().Name);
                    }
                    else
                    {
                        throw new Exception(ex.Message + ex.StackTrace);
                    }
                }
                finally
                {
                    conn.Close();
                }
            }
            else
            {
                strLastError = "错误信息: 数据库连接字符串尚未赋值！";
            }
            // Reached after a handled failure, including one part way through the list, or when
            // the connection string is empty.
            return false;
        }
        #endregion













        #region IUrl 成员

        /// <summary>
        /// This always returns true and touches no data.
        /// </summary>
        public bool UrlDownLoadEnd(List<UrlBase> uBase)
        {
            return true;
        }

        #endregion
    }
}
