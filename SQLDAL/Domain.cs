/*
 * Reads and writes domain records in SQL Server, with each public method wrapping one stored
 * procedure. Write methods copy DomainBase fields or plain strings into typed parameters. Read
 * methods map the first row, or every row, of a data reader back into DomainBase objects, and
 * GetDomain returns a filled DataSet instead. On failure the hand-written methods either store the
 * message in strLastError and log it, returning false or null, or rethrow, depending on ISDebug.
 * strLastError is instance state that every failing method overwrites, so a caller must read it
 * right after the call that failed, before another failure on the same instance replaces it.
 */
using System;
using System.Data;
using System.Data.SqlTypes;
using System.Data.SqlClient;
using System.Collections.Generic;
using IDAL;
using Entity;
using DBUtility;

namespace SQLDAL
{
    /// <summary>
    /// Each public method opens its own connection, and the finally block closes it on every path,
    /// including the early returns inside the try. The methods near the end go through SqlHelper
    /// and ConnectionStringProfile instead, so they skip the strConnectString check and let
    /// exceptions propagate.
    /// </summary>
    public class Domain:CBase,IDomain
    {
        #region construction function
        /// <summary>
        /// Holds no state of its own. The connection string, ISDebug, strLastError and ErrorLog
        /// come from CBase.
        /// </summary>
        public Domain()
        {

        }
        #endregion

        #region Domain function
        /// <summary>
        /// 添加域名
        /// </summary>
        public bool Insert(DomainBase domainBase)
        {
            // Only the empty string is rejected here. When it is empty, no connection is
            // attempted, strLastError is set and the method returns false.
            if (strConnectString != "")
            {
                // The connection object is built before the try. A connection string that the
                // SqlConnection constructor rejects as malformed therefore throws straight to the
                // caller, without the ISDebug handling and without reaching the finally block.
                SqlConnection myconn = new SqlConnection(strConnectString);
                try
                {
                    // Open sits inside the try, so a connection failure is handled by the generic
                    // catch below and follows the ISDebug rule.
                    myconn.Open();
                    // With CommandType.StoredProcedure the command text is taken as the procedure
                    // name. The parameters below are bound by name, so their order is free, but
                    // each name must match the procedure's declaration.
                    SqlCommand mycmd = new SqlCommand("p_my_DomainAdd", myconn);
                    mycmd.CommandType = CommandType.StoredProcedure;
                    // The return-value parameter is registered but never read, so the result
                    // depends only on whether ExecuteNonQuery throws, not on what the procedure
                    // returns.
                    SqlParameter RETURN_VALUE = mycmd.Parameters.Add("@RETURN_VALUE", SqlDbType.Int, 4);
                    RETURN_VALUE.Direction = ParameterDirection.ReturnValue;
                    SqlParameter Periods = mycmd.Parameters.Add("@Periods", SqlDbType.Int);
                    Periods.Value = domainBase.Periods;
                    // PR is sent as Int here, but Load and the list methods read it back as byte,
                    // so the stored column must come back as tinyint for the cast in Load to
                    // succeed.
                    SqlParameter PR = mycmd.Parameters.Add("@PR", SqlDbType.Int);
                    PR.Value = domainBase.PR;
                    // Status goes out as TinyInt, so its value must fit in 0 to 255. Load reads
                    // the same column back with a byte cast.
                    SqlParameter Status = mycmd.Parameters.Add("@Status", SqlDbType.TinyInt);
                    Status.Value = domainBase.Status;
                    // ADO.NET cuts variable-length values to the declared Size, so a Name longer
                    // than 200 characters, a TagName longer than 10 or a domain longer than 100 is
                    // sent shortened rather than rejected.
                    SqlParameter Name = mycmd.Parameters.Add("@Name", SqlDbType.VarChar, 200);
                    Name.Value = domainBase.Name;
                    SqlParameter TagName = mycmd.Parameters.Add("@TagName", SqlDbType.VarChar, 10);
                    TagName.Value = domainBase.TagName;
                    SqlParameter Domain = mycmd.Parameters.Add("@Domain", SqlDbType.VarChar, 100);
                    Domain.Value = domainBase.DomainName;
                    // IsFillCell maps a bool to Bit, and Load reads it back with a bool cast.
                    SqlParameter IsFillCell = mycmd.Parameters.Add("@IsFillCell", SqlDbType.Bit);
                    IsFillCell.Value = domainBase.IsFillCell;
                    // ParentDomain is sent only here. Update passes no such parameter, so this
                    // value can be set on insert but not changed through Update.
                    SqlParameter ParentDomain = mycmd.Parameters.Add("@ParentDomain", SqlDbType.VarChar, 100);
                    ParentDomain.Value = domainBase.ParentDomain;
                    //执行
                    mycmd.ExecuteNonQuery();
                    // Dispose is skipped when ExecuteNonQuery throws. The connection is still
                    // closed by the finally block.
                    mycmd.Dispose();
                    // Returning from inside the try still runs the finally block, so the
                    // connection is closed before the caller receives true.
                    return true;
                }
                catch (SqlException sqlex)
                {
                    // When ISDebug is 0, the error is recorded in strLastError and ErrorLog and
                    // the method returns false. Any other value rethrows it as a plain Exception
                    // whose message carries the original message and stack trace, so the
                    // SqlException type and its error number are lost to the caller.
                    if (ISDebug == 0)
                    {
                        // strLastError keeps only the message, while ErrorLog receives the message
                        // followed by the stack trace.
                        strLastError = sqlex.Message;
                        // The log location is built by reflection from the running method, so
                        // inside Insert it reads "SQLDAL.Domain:Insert".
                        ErrorLog(sqlex.Message + sqlex.StackTrace, System.Reflection.MethodBase.GetCurrentMethod().DeclaringType.ToString() + ":" + System.Reflection.MethodBase.GetCurrentMethod().Name);
                    }
                    else
                    {

                        // The exception thrown here is not caught by the catch (Exception) clause
                        // below, because sibling catch clauses only handle exceptions from the try
                        // body. It leaves the method once the finally block has closed the
                        // connection.
                        throw new Exception(sqlex.Message + sqlex.StackTrace);
                    }
                    // Only the ISDebug 0 branch reaches this return, because the other branch has
                    // already thrown.
                    return false;
                }
                catch (Exception ex)
                {
                    // Non-SQL failures follow the same rule as SQL ones. For example, a null
                    // domainBase raises NullReferenceException at the first Value assignment, and
                    // that exception lands here.
                    if (ISDebug == 0)
                    {
                        strLastError = ex.Message;
                        ErrorLog(ex.Message + ex.StackTrace, System.Reflection.MethodBase.GetCurrentMethod().DeclaringType.ToString() + ":" + System.Reflection.MethodBase.GetCurrentMethod().Name);
                    }
                    else
                    {
                        throw new Exception(ex.Message + ex.StackTrace);
                    }
                    return false;
                }
                finally
                {
                    // Calling Close on a connection that never opened does nothing and does not
                    // throw, so this line also runs cleanly when Open failed.
                    myconn.Close();
                }

            }
            else
            {
                // This early exit records a fixed message saying the connection string has not
                // been assigned. No ErrorLog entry is written and ISDebug is not consulted, so
                // this case never throws.
                strLastError = "错误信息: 数据库连接字符串尚未赋值！";
                return false;
            }

        }
        /// <summary>
        /// 删除域名
        /// </summary>
        public bool Delete(string domainName)
        {
            if (strConnectString != "")
            {
                SqlConnection myconn = new SqlConnection(strConnectString);
                try
                {
                    myconn.Open();
                    // p_my_DomainDelete is given only the domain name. The row count from
                    // ExecuteNonQuery is discarded, so true means the call ran without error, not
                    // that a row was removed.
                    SqlCommand mycmd = new SqlCommand("p_my_DomainDelete", myconn);
                    mycmd.CommandType = CommandType.StoredProcedure;
                    SqlParameter RETURN_VALUE = mycmd.Parameters.Add("@RETURN_VALUE", SqlDbType.Int, 4);
                    RETURN_VALUE.Direction = ParameterDirection.ReturnValue;
                    SqlParameter Domain = mycmd.Parameters.Add("@Domain", SqlDbType.VarChar, 100);
                    Domain.Value = domainName;
                    //执行
                    mycmd.ExecuteNonQuery();
                    mycmd.Dispose();
                    return true;
                }
                catch (SqlException sqlex)
                {
                    if (ISDebug == 0)
                    {
                        strLastError = sqlex.Message;
                        ErrorLog(sqlex.Message + sqlex.StackTrace, System.Reflection.MethodBase.GetCurrentMethod().DeclaringType.ToString() + ":" + System.Reflection.MethodBase.GetCurrentMethod().Name);
                    }
                    else
                    {

                        throw new Exception(sqlex.Message + sqlex.StackTrace);
                    }
                    return false;
                }
                catch (Exception ex)
                {
                    // ISDebug is read at the moment of the failure, so changing it between calls
                    // switches a method between logging the error and rethrowing it.
                    if (ISDebug == 0)
                    {
                        strLastError = ex.Message;
                        ErrorLog(ex.Message + ex.StackTrace, System.Reflection.MethodBase.GetCurrentMethod().DeclaringType.ToString() + ":" + System.Reflection.MethodBase.GetCurrentMethod().Name);
                    }
                    else
                    {
                        throw new Exception(ex.Message + ex.StackTrace);
                    }
                    return false;
                }
                finally
                {
                    myconn.Close();
                }

            }
            else
            {
                // On this path strLastError is replaced, but no exception is raised and no log
                // entry is written.
                strLastError = "错误信息: 数据库连接字符串尚未赋值！";
                return false;
            }
        }
        /// <summary>
        /// 加载域名信息
        /// </summary>
        public DomainBase Load(string domainName)
        {
            // Only the empty string is compared, so a null strConnectString passes this check and
            // fails later, inside the try.
            if (strConnectString != "")
            {
                SqlConnection myconn = new SqlConnection(strConnectString);
                try
                {
                    myconn.Open();
                    // p_my_DomainLoad receives the domain name as its only input.
                    SqlCommand mycmd = new SqlCommand("p_my_DomainLoad", myconn);
                    mycmd.CommandType = CommandType.StoredProcedure;
                    SqlParameter RETURN_VALUE = mycmd.Parameters.Add("@RETURN_VALUE", SqlDbType.Int, 4);
                    RETURN_VALUE.Direction = ParameterDirection.ReturnValue;
                    SqlParameter Domain = mycmd.Parameters.Add("@Domain", SqlDbType.VarChar, 100);
                    // The domain name has the same VarChar(100) size as in Insert and Delete, so a
                    // long name is cut the same way on every path.
                    Domain.Value = domainName;
                    //执行
                    SqlDataReader result = mycmd.ExecuteReader();
                    // Only the first row is used. If the procedure returns more than one, the
                    // extra rows are ignored.
                    if (result.Read())
                    {
                        // A fresh DomainBase is filled field by field. If any cast below throws,
                        // this half-filled object is dropped and the catch blocks decide the
                        // result.
                        DomainBase temobject = new DomainBase();
                        // Each cast assumes the column is non-null and has exactly this SQL type:
                        // varchar to string, tinyint to byte, int to int, bit to bool, datetime to
                        // DateTime. A DBNull or a different type throws InvalidCastException,
                        // which the generic catch turns into a null result.
                        temobject.DomainName = (string)result["Domain"];
                        temobject.ParentDomain = (string)result["ParentDomain"];
                        temobject.Name = (string)result["Name"];
                        temobject.Status = (byte)result["Status"];
                        temobject.Lasttime = (DateTime)result["Lasttime"];
                        temobject.TagName = (string)result["TagName"];
                        temobject.Periods = (int)result["Periods"];
                        temobject.Checkintime = (DateTime)result["Checkintime"];
                        temobject.UpdateTagNum = (int)result["UpdateTagNum"];
                        temobject.SuccessNum = (int)result["SuccessNum"];
                        temobject.DivNum = (int)result["DivNum"];
                        temobject.IsFillCell = (bool)result["IsFillCell"];
                        temobject.TableNum = (int)result["TableNum"];
                        temobject.PR = (byte)result["PR"];
                        temobject.LastAnalysTime = (DateTime)result["LastAnalysTime"];
                        // AnalysStatus is read back as byte, which matches the TinyInt that
                        // GetDownloadList sends as @AnalysStatus.
                        temobject.AnalysStatus = (byte)result["AnalysStatus"];
                        // The reader is closed before returning so the connection can be closed
                        // cleanly in the finally block.
                        result.Close();
                        // The command is disposed before returning, and the finally block then
                        // closes the connection.
                        mycmd.Dispose();
                        return temobject;
                    }
                    else
                    {
                        // A missing row is not treated as an error. Nothing is logged and nothing
                        // is thrown, even when ISDebug is non-zero.
                        result.Close();
                        mycmd.Dispose();
                        // The message says the domain does not exist. Since not-found and a
                        // swallowed error both return null, this text is the only way a caller can
                        // tell them apart.
                        strLastError = "不存在此域名";
                        return null;
                    }

                }
                catch (SqlException sqlex)
                {
                    if (ISDebug == 0)
                    {
                        strLastError = sqlex.Message;
                        ErrorLog(sqlex.Message + sqlex.StackTrace, System.Reflection.MethodBase.GetCurrentMethod().DeclaringType.ToString() + ":" + System.Reflection.MethodBase.GetCurrentMethod().Name);
                    }
                    else
                    {

                        throw new Exception(sqlex.Message + sqlex.StackTrace);
                    }
                    // This null carries the SQL message in strLastError, while the not-found null
                    // above carries the fixed not-found text.
                    return null;
                }
                catch (Exception ex)
                {
                    if (ISDebug == 0)
                    {
                        strLastError = ex.Message;
                        ErrorLog(ex.Message + ex.StackTrace, System.Reflection.MethodBase.GetCurrentMethod().DeclaringType.ToString() + ":" + System.Reflection.MethodBase.GetCurrentMethod().Name);
                    }
                    else
                    {
                        throw new Exception(ex.Message + ex.StackTrace);
                    }
                    return null;
                }
                finally
                {
                    myconn.Close();
                }

            }
            else
            {
                strLastError = "错误信息: 数据库连接字符串尚未赋值！";
                return null;
            }
        }
        /// <summary>
        /// 更新域名信息
        /// </summary>
        public bool Update(DomainBase domainBase)
        {
            if (strConnectString != "")
            {
                SqlConnection myconn = new SqlConnection(strConnectString);
                try
                {
                    myconn.Open();
                    // p_my_DomainUpdate receives seven values. ParentDomain, the timestamps and
                    // counters such as SuccessNum are not sent, so this method cannot change them.
                    SqlCommand mycmd = new SqlCommand("p_my_DomainUpdate", myconn);
                    mycmd.CommandType = CommandType.StoredProcedure;
                    SqlParameter RETURN_VALUE = mycmd.Parameters.Add("@RETURN_VALUE", SqlDbType.Int, 4);
                    RETURN_VALUE.Direction = ParameterDirection.ReturnValue;
                    SqlParameter IsFillCell = mycmd.Parameters.Add("@IsFillCell", SqlDbType.Bit);
                    IsFillCell.Value = domainBase.IsFillCell;
                    SqlParameter Periods = mycmd.Parameters.Add("@Periods", SqlDbType.Int);
                    Periods.Value = domainBase.Periods;
                    SqlParameter PR = mycmd.Parameters.Add("@PR", SqlDbType.Int);
                    PR.Value = domainBase.PR;
                    SqlParameter Status = mycmd.Parameters.Add("@Status", SqlDbType.TinyInt);
                    Status.Value = domainBase.Status;
                    SqlParameter Name = mycmd.Parameters.Add("@Name", SqlDbType.VarChar, 200);
                    Name.Value = domainBase.Name;
                    SqlParameter TagName = mycmd.Parameters.Add("@TagName", SqlDbType.VarChar, 10);
                    TagName.Value = domainBase.TagName;
                    SqlParameter Domain = mycmd.Parameters.Add("@Domain", SqlDbType.VarChar, 100);
                    Domain.Value = domainBase.DomainName;
                    //执行
                    mycmd.ExecuteNonQuery();
                    mycmd.Dispose();
                    // true only reports that no exception occurred. An update that matched no row
                    // also returns true, because the row count is not read.
                    return true;
                }
                catch (SqlException sqlex)
                {
                    if (ISDebug == 0)
                    {
                        strLastError = sqlex.Message;
                        ErrorLog(sqlex.Message + sqlex.StackTrace, System.Reflection.MethodBase.GetCurrentMethod().DeclaringType.ToString() + ":" + System.Reflection.MethodBase.GetCurrentMethod().Name);
                    }
                    else
                    {

                        throw new Exception(sqlex.Message + sqlex.StackTrace);
                    }
                    return false;
                }
                catch (Exception ex)
                {
                    if (ISDebug == 0)
                    {
                        strLastError = ex.Message;
                        ErrorLog(ex.Message + ex.StackTrace, System.Reflection.MethodBase.GetCurrentMethod().DeclaringType.ToString() + ":" + System.Reflection.MethodBase.GetCurrentMethod().Name);
                    }
                    else
                    {
                        throw new Exception(ex.Message + ex.StackTrace);
                    }
                    return false;
                }
                finally
                {
                    myconn.Close();
                }

            }
            else
            {
                // As in the other methods, an empty connection string returns false without
                // touching the database or the log.
                strLastError = "错误信息: 数据库连接字符串尚未赋值！";
                return false;
            }
        }
        /// <summary>
        /// 获取域名列表
        /// </summary>
        public List<DomainBase> GetDownloadList(int AnalysStatus)
        {
            if (strConnectString != "")
            {
                SqlConnection myconn = new SqlConnection(strConnectString);
                // temlist is declared outside the try but assigned only inside it. The catch paths
                // therefore return null rather than a partly built list.
                List<DomainBase> temlist;
                try
                {
                    myconn.Open();
                    // p_my_DomainSearchList is given the analysis status. Every row it returns is
                    // mapped with the same sixteen columns that Load reads.
                    SqlCommand mycmd = new SqlCommand("p_my_DomainSearchList", myconn);
                    mycmd.CommandType = CommandType.StoredProcedure;
                    SqlParameter RETURN_VALUE = mycmd.Parameters.Add("@RETURN_VALUE", SqlDbType.Int, 4);
                    RETURN_VALUE.Direction = ParameterDirection.ReturnValue;
                    // The size argument has no effect on a fixed-length TinyInt. Values outside 0
                    // to 255 fail when the command executes and are handled by the catch blocks.
                    SqlParameter _AnalysStatus = mycmd.Parameters.Add("@AnalysStatus", SqlDbType.TinyInt, 2);
                    _AnalysStatus.Value = AnalysStatus;
                    //执行
                    SqlDataReader result = mycmd.ExecuteReader();
                    // The list is created only after ExecuteReader succeeds. A procedure that
                    // returns no rows gives an empty list, not null.
                    temlist = new List<DomainBase>();
                    // The variable is reused, but a new DomainBase is created for every row, so
                    // each list entry is a separate object.
                    DomainBase temobject;
                    while (result.Read())
                    {
                        temobject = new DomainBase();
                        temobject.DomainName = (string)result["Domain"];
                        temobject.ParentDomain = (string)result["ParentDomain"];
                        temobject.Name = (string)result["Name"];
                        temobject.Status = (byte)result["Status"];
                        temobject.Lasttime = (DateTime)result["Lasttime"];
                        temobject.TagName = (string)result["TagName"];
                        temobject.Periods = (int)result["Periods"];
                        temobject.Checkintime = (DateTime)result["Checkintime"];
                        temobject.UpdateTagNum = (int)result["UpdateTagNum"];
                        temobject.SuccessNum = (int)result["SuccessNum"];
                        temobject.DivNum = (int)result["DivNum"];
                        temobject.IsFillCell = (bool)result["IsFillCell"];
                        temobject.TableNum = (int)result["TableNum"];
                        temobject.PR = (byte)result["PR"];
                        temobject.LastAnalysTime = (DateTime)result["LastAnalysTime"];
                        temobject.AnalysStatus = (byte)result["AnalysStatus"];
                        // If a cast fails on a later row, reading stops and the entries added so
                        // far are lost, because the catch returns null.
                        temlist.Add(temobject);
                    }
                    // On an exception during reading, neither the reader nor the command is
                    // disposed here. Only the connection is closed, by the finally block.
                    mycmd.Dispose();
                    // Here the command is disposed before the reader, the reverse of Load.
                    // Disposing the reader also closes it.
                    result.Dispose();
                    return temlist;
                }
                catch (SqlException sqlex)
                {
                    if (ISDebug == 0)
                    {
                        strLastError = sqlex.Message;
                        ErrorLog(sqlex.Message + sqlex.StackTrace, System.Reflection.MethodBase.GetCurrentMethod().DeclaringType.ToString() + ":" + System.Reflection.MethodBase.GetCurrentMethod().Name);
                    }
                    else
                    {

                        throw new Exception(sqlex.Message + sqlex.StackTrace);
                    }
                    // A failure returns null while an empty result returns an empty list, so
                    // callers can tell the two apart without reading strLastError.
                    return null;
                }
                catch (Exception ex)
                {
                    if (ISDebug == 0)
                    {
                        strLastError = ex.Message;
                        ErrorLog(ex.Message + ex.StackTrace, System.Reflection.MethodBase.GetCurrentMethod().DeclaringType.ToString() + ":" + System.Reflection.MethodBase.GetCurrentMethod().Name);
                    }
                    else
                    {
                        throw new Exception(ex.Message + ex.StackTrace);
                    }
                    return null;
                }
                finally
                {
                    myconn.Close();
                }

            }
            else
            {
                strLastError = "错误信息: 数据库连接字符串尚未赋值！";
                return null;
            }
        }
        /// <summary>
        /// 获取分析列表
        /// </summary>
        public List<DomainBase> GetAnalysisList()
        {
            // Always returns null, so callers must treat null as an empty result.
            return null;
        }
        /// <summary>
        /// 获取分析所要用到的域名信息
        /// </summary>
        public DomainBase AnalysisLoad()
        {
            if (strConnectString != "")
            {
                SqlConnection myconn = new SqlConnection(strConnectString);
                try
                {
                    myconn.Open();
                    // p_my_DomainAnalysisLoad takes no input, so the procedure alone decides which
                    // domain comes back.
                    SqlCommand mycmd = new SqlCommand("p_my_DomainAnalysisLoad", myconn);
                    mycmd.CommandType = CommandType.StoredProcedure;
                    // CommandTimeout is in seconds, so 1000000 allows the procedure to run for
                    // roughly eleven and a half days before the client gives up.
                    mycmd.CommandTimeout = 1000000;
                    SqlParameter RETURN_VALUE = mycmd.Parameters.Add("@RETURN_VALUE", SqlDbType.Int, 4);
                    RETURN_VALUE.Direction = ParameterDirection.ReturnValue;
                    //执行
                    SqlDataReader result = mycmd.ExecuteReader();
                    if (result.Read())
                    {
                        DomainBase temobject = new DomainBase();
                        // Only the domain name is copied from the first row. Other columns, if
                        // any, are ignored, and every other field keeps its default value.
                        temobject.DomainName = (string)result["Domain"];
                        result.Close();
                        mycmd.Dispose();
                        return temobject;
                    }
                    else
                    {
                        // Both branches close the reader and dispose the command before returning.
                        // On an exception neither step runs, and only the connection is closed.
                        result.Close();
                        mycmd.Dispose();
                        // An empty result here sets the same text that Load uses for a missing
                        // domain, so strLastError cannot tell the two methods' cases apart.
                        strLastError = "不存在此域名";
                        return null;
                    }

                }
                catch (SqlException sqlex)
                {
                    if (ISDebug == 0)
                    {
                        strLastError = sqlex.Message;
                        ErrorLog(sqlex.Message + sqlex.StackTrace, System.Reflection.MethodBase.GetCurrentMethod().DeclaringType.ToString() + ":" + System.Reflection.MethodBase.GetCurrentMethod().Name);
                    }
                    else
                    {

                        throw new Exception(sqlex.Message + sqlex.StackTrace);
                    }
                    return null;
                }
                catch (Exception ex)
                {
                    if (ISDebug == 0)
                    {
                        strLastError = ex.Message;
                        ErrorLog(ex.Message + ex.StackTrace, System.Reflection.MethodBase.GetCurrentMethod().DeclaringType.ToString() + ":" + System.Reflection.MethodBase.GetCurrentMethod().Name);
                    }
                    else
                    {
                        throw new Exception(ex.Message + ex.StackTrace);
                    }
                    return null;
                }
                finally
                {
                    myconn.Close();
                }

            }
            else
            {
                strLastError = "错误信息: 数据库连接字符串尚未赋值！";
                return null;
            }
        }
        /// <summary>
        /// 获取下载所用到的域名信息
        /// </summary>
        public DomainBase DownloadLoad()
        {
            if (strConnectString != "")
            {
                SqlConnection myconn = new SqlConnection(strConnectString);
                try
                {
                    myconn.Open();
                    // Unlike AnalysisLoad, no CommandTimeout is set, so the SqlCommand default of
                    // 30 seconds applies to this procedure.
                    SqlCommand mycmd = new SqlCommand("p_my_DomainDownloadLoad", myconn);
                    mycmd.CommandType = CommandType.StoredProcedure;
                    SqlParameter RETURN_VALUE = mycmd.Parameters.Add("@RETURN_VALUE", SqlDbType.Int, 4);
                    RETURN_VALUE.Direction = ParameterDirection.ReturnValue;
                    //执行
                    SqlDataReader result = mycmd.ExecuteReader();
                    // Only the Domain column of the first row is mapped, and every other field
                    // keeps its default value.
                    if (result.Read())
                    {
                        DomainBase temobject = new DomainBase();
                        temobject.DomainName = (string)result["Domain"];
                        result.Close();
                        mycmd.Dispose();
                        return temobject;
                    }
                    else
                    {
                        result.Close();
                        mycmd.Dispose();
                        // The not-found text matches AnalysisLoad. The returned null tells the
                        // caller that there is no domain to download.
                        strLastError = "不存在此域名";
                        return null;
                    }

                }
                catch (SqlException sqlex)
                {
                    if (ISDebug == 0)
                    {
                        strLastError = sqlex.Message;
                        ErrorLog(sqlex.Message + sqlex.StackTrace, System.Reflection.MethodBase.GetCurrentMethod().DeclaringType.ToString() + ":" + System.Reflection.MethodBase.GetCurrentMethod().Name);
                    }
                    else
                    {

                        throw new Exception(sqlex.Message + sqlex.StackTrace);
                    }
                    return null;
                }
                catch (Exception ex)
                {
                    if (ISDebug == 0)
                    {
                        strLastError = ex.Message;
                        ErrorLog(ex.Message + ex.StackTrace, System.Reflection.MethodBase.GetCurrentMethod().DeclaringType.ToString() + ":" + System.Reflection.MethodBase.GetCurrentMethod().Name);
                    }
                    else
                    {
                        throw new Exception(ex.Message + ex.StackTrace);
                    }
                    return null;
                }
                finally
                {
                    myconn.Close();
                }

            }
            else
            {
                strLastError = "错误信息: 数据库连接字符串尚未赋值！";
                return null;
            }
        }
        /// <summary>
        /// 重置分析状态
        /// </summary>
        public bool AnalysisStatusReset()
        {
            if (strConnectString != "")
            {
                SqlConnection myconn = new SqlConnection(strConnectString);
                try
                {
                    myconn.Open();
                    // p_my_DomainAnalysStatusReset takes no arguments, so it acts on whatever rows
                    // the procedure selects rather than on one given domain.
                    SqlCommand mycmd = new SqlCommand("p_my_DomainAnalysStatusReset", myconn);
                    mycmd.CommandType = CommandType.StoredProcedure;
                    // The same 1000000-second limit as AnalysisLoad applies, so the client waits
                    // for the procedure however long it runs.
                    mycmd.CommandTimeout = 1000000;
                    SqlParameter RETURN_VALUE = mycmd.Parameters.Add("@RETURN_VALUE", SqlDbType.Int, 4);
                    RETURN_VALUE.Direction = ParameterDirection.ReturnValue;
                    //执行
                    mycmd.ExecuteNonQuery();
                    mycmd.Dispose();
                    // true only means the procedure ran without an exception; the row count is not
                    // checked.
                    return true;

                }
                catch (SqlException sqlex)
                {
                    if (ISDebug == 0)
                    {
                        strLastError = sqlex.Message;
                        ErrorLog(sqlex.Message + sqlex.StackTrace, System.Reflection.MethodBase.GetCurrentMethod().DeclaringType.ToString() + ":" + System.Reflection.MethodBase.GetCurrentMethod().Name);
                    }
                    else
                    {

                        throw new Exception(sqlex.Message + sqlex.StackTrace);
                    }
                    return false;
                }
                catch (Exception ex)
                {
                    if (ISDebug == 0)
                    {
                        strLastError = ex.Message;
                        ErrorLog(ex.Message + ex.StackTrace, System.Reflection.MethodBase.GetCurrentMethod().DeclaringType.ToString() + ":" + System.Reflection.MethodBase.GetCurrentMethod().Name);
                    }
                    else
                    {
                        throw new Exception(ex.Message + ex.StackTrace);
                    }
                    return false;
                }
                finally
                {
                    myconn.Close();
                }

            }
            else
            {
                strLastError = "错误信息: 数据库连接字符串尚未赋值！";
                return false;
            }
        }
        /// <summary>
        /// 重置下载状态
        /// </summary>
        public bool DownloadStatusReset()
        {
            if (strConnectString != "")
            {
                SqlConnection myconn = new SqlConnection(strConnectString);
                try
                {
                    myconn.Open();
                    // Built the same way as AnalysisStatusReset, with the same timeout and the
                    // same true-on-no-exception result; only the procedure name differs.
                    SqlCommand mycmd = new SqlCommand("p_my_DomainDownloadStatusReset", myconn);
                    mycmd.CommandType = CommandType.StoredProcedure;
                    mycmd.CommandTimeout = 1000000;
                    SqlParameter RETURN_VALUE = mycmd.Parameters.Add("@RETURN_VALUE", SqlDbType.Int, 4);
                    RETURN_VALUE.Direction = ParameterDirection.ReturnValue;
                    //执行
                    mycmd.ExecuteNonQuery();
                    mycmd.Dispose();
                    return true;

                }
                catch (SqlException sqlex)
                {
                    if (ISDebug == 0)
                    {
                        strLastError = sqlex.Message;
                        ErrorLog(sqlex.Message + sqlex.StackTrace, System.Reflection.MethodBase.GetCurrentMethod().DeclaringType.ToString() + ":" + System.Reflection.MethodBase.GetCurrentMethod().Name);
                    }
                    else
                    {

                        throw new Exception(sqlex.Message + sqlex.StackTrace);
                    }
                    return false;
                }
                catch (Exception ex)
                {
                    if (ISDebug == 0)
                    {
                        strLastError = ex.Message;
                        ErrorLog(ex.Message + ex.StackTrace, System.Reflection.MethodBase.GetCurrentMethod().DeclaringType.ToString() + ":" + System.Reflection.MethodBase.GetCurrentMethod().Name);
                    }
                    else
                    {
                        throw new Exception(ex.Message + ex.StackTrace);
                    }
                    return false;
                }
                finally
                {
                    myconn.Close();
                }

            }
            else
            {
                strLastError = "错误信息: 数据库连接字符串尚未赋值！";
                return false;
            }
        }
        /// <summary>
        /// 下载状态变化
        /// </summary>
        public bool DownloadStatusChange(DomainBase domainBase)
        {
            // The array order is free, because the parameters are bound by name. Index 0 to 2 must
            // still line up with the Value assignments below.
            SqlParameter[] param = {
                   new SqlParameter("@Domain", SqlDbType.VarChar,100),
				   new SqlParameter("@Status", SqlDbType.TinyInt),
				   new SqlParameter("@LastTime", SqlDbType.DateTime)                                  
			};
            // A null domainBase throws NullReferenceException on this line, before any database
            // work, and nothing here catches it.
            param[0].Value = domainBase.DomainName;
            param[1].Value = domainBase.Status;
            // Lasttime is sent as SQL datetime, which starts at the year 1753. An unset DateTime,
            // whose year is 1, therefore fails when the command executes.
            param[2].Value = domainBase.Lasttime;
            // The count returned by SqlHelper is taken as rows affected, and zero or less counts
            // as failure. If the procedure reports no affected rows, this returns false even
            // though the call ran.
            int result = SqlHelper.ExecuteNonQuery(SqlHelper.ConnectionStringProfile, CommandType.StoredProcedure, @"p_my_DomainStatusUpdate", param);
            // The count comes from the procedure. If the procedure turns row counting off,
            // ExecuteNonQuery yields -1, and this check returns false even though the update ran.
            if (result <= 0)
                return false;
            return true;
        }

        /// <summary>
        /// 下载结束
        /// </summary>
        public bool DownloadEnd(string strDomain)
        {
            // p_my_DomainLogDownloadEnd receives only the domain name, so any time or state it
            // records is set by the procedure.
            SqlParameter[] param = {
                   new SqlParameter("@Domain", SqlDbType.VarChar,100)			
			};
            param[0].Value = strDomain;
            int result = SqlHelper.ExecuteNonQuery(SqlHelper.ConnectionStringProfile, CommandType.StoredProcedure, @"p_my_DomainLogDownloadEnd", param);
            if (result <= 0)
                return false;
            return true;
        }
        /// <summary>
        /// 下载开始
        /// </summary>
        public bool DownloadBegin(string strDomain)
        {
            SqlParameter[] param = {
                   new SqlParameter("@Domain", SqlDbType.VarChar,100)			
			};
            param[0].Value = strDomain;
            // This call is independent of DownloadEnd, and nothing here checks that Begin is
            // called before End for the same domain.
            int result = SqlHelper.ExecuteNonQuery(SqlHelper.ConnectionStringProfile, CommandType.StoredProcedure, @"p_my_DomainLogDownloadBegin", param);
            if (result <= 0)
                return false;
            return true;
        }
        /// <summary>
        /// 分析开始
        /// </summary>
        public bool AnalysisBegin(string strDomain)
        {
            SqlParameter[] param = {
                   new SqlParameter("@Domain", SqlDbType.VarChar,100)			
			};
            param[0].Value = strDomain;
            // Same shape as DownloadBegin, calling p_my_DomainLogAnalysisBegin with just the
            // domain name.
            int result = SqlHelper.ExecuteNonQuery(SqlHelper.ConnectionStringProfile, CommandType.StoredProcedure, @"p_my_DomainLogAnalysisBegin", param);
            if (result <= 0)
                return false;
            return true;
        }
        /// <summary>
        /// 分析结束
        /// </summary>
        public bool AnalysisEnd(string strDomain)
        {
            SqlParameter[] param = {
                   new SqlParameter("@Domain", SqlDbType.VarChar,100)						
			};
            param[0].Value = strDomain;
            int result = SqlHelper.ExecuteNonQuery(SqlHelper.ConnectionStringProfile, CommandType.StoredProcedure, @"p_my_DomainLogAnalysisEnd", param);
            // false comes from a zero or negative row count reported by the procedure, not from an
            // exception; exceptions propagate instead.
            if (result <= 0)
                return false;
            return true;
        }
        /// <summary>
        /// 配置文件保存
        /// </summary>
        public bool ConfigUpdate(string strDomain, string strTagName)
        {
            // Here @TagName is declared with length 100, while Insert and Update declare 10. A tag
            // between 11 and 100 characters long therefore reaches this procedure uncut.
            SqlParameter[] param = {
                   new SqlParameter("@Domain", SqlDbType.VarChar,100),new SqlParameter("@TagName", SqlDbType.VarChar,100)			
			};
            param[0].Value = strDomain;
            param[1].Value = strTagName;
            int result = SqlHelper.ExecuteNonQuery(SqlHelper.ConnectionStringProfile, CommandType.StoredProcedure, @"p_my_DomainConfigUpdate", param);
            if (result <= 0)
                return false;
            return true;
        }
        /// <summary>
        /// 保存xml文件
        /// </summary>
        public bool XmlFileAdd(string strSavePath, string type)
        {
            // The names @strSavePath and @type must match p_my_xmlFilesAdd exactly. A save path
            // longer than 100 characters is cut to its first 100.
            SqlParameter[] param = {
                   new SqlParameter("@strSavePath", SqlDbType.VarChar,100),new SqlParameter("@type", SqlDbType.VarChar,100)
			};
            param[0].Value = strSavePath;
            param[1].Value = type;
            int result = SqlHelper.ExecuteNonQuery(SqlHelper.ConnectionStringProfile, CommandType.StoredProcedure, @"p_my_xmlFilesAdd", param);
            if (result <= 0)
                return false;
            return true;
        }
        /// <summary>
        /// 获取域名列表DataSet
        /// </summary>
        public DataSet GetDomain(int Status)
        {
            if (strConnectString != "")
            {
                SqlConnection myconn = new SqlConnection(strConnectString);
                // ds is declared before the try so the catch blocks can clear it. The value they
                // set is never returned, because the final return is a literal null.
                DataSet ds;
                try
                {
                    myconn.Open();
                    // p_web_DomainList is given Status as TinyInt, so the int argument must lie in
                    // 0 to 255.
                    SqlCommand mycmd = new SqlCommand("p_web_DomainList", myconn);
                    mycmd.CommandType = CommandType.StoredProcedure;
                    SqlParameter RETURN_VALUE = mycmd.Parameters.Add("@RETURN_VALUE", SqlDbType.Int, 4);
                    RETURN_VALUE.Direction = ParameterDirection.ReturnValue;
                    SqlParameter Status1 = mycmd.Parameters.Add("@Status", SqlDbType.TinyInt);
                    Status1.Value = Status;
                    //执行
                    SqlDataAdapter sqlad = new SqlDataAdapter();
                    sqlad.SelectCommand = mycmd;
                    // The first result set lands in ds.Tables["table"]. A second result set from
                    // the procedure would be named "table1".
                    ds = new DataSet();
                    // Fill opens no second connection here because the connection is already open,
                    // and it leaves it open for the finally block to close.
                    sqlad.Fill(ds, "table");
                    // The adapter and command are disposed only on success. The DataSet outlives
                    // them because Fill has already copied the rows into it.
                    sqlad.Dispose();
                    mycmd.Dispose();
                    return ds;
                }
                catch (SqlException sqlex)
                {
                    // Unlike the other methods, the catch blocks here do not return. Under ISDebug
                    // 0 they fall through to the final return null, and the log location is the
                    // fixed text "CDomain/GetDataSet" rather than the reflected method name.
                    ds = null;
                    if (ISDebug == 0)
                    {
                        strLastError = sqlex.Message;
                        // Only the message is logged here, without the stack trace that the other
                        // methods include.
                        ErrorLog(sqlex.Message, "CDomain/GetDataSet");
                    }
                    else
                    {
                        throw new Exception(sqlex.Message + sqlex.StackTrace);
                    }
                }
                catch (Exception ex)
                {
                    ds = null;
                    if (ISDebug == 0)
                    {
                        strLastError = ex.Message;
                        ErrorLog(ex.Message, "CDomain/GetDataSet");
                    }
                    else
                    {
                        throw new Exception(ex.Message + ex.StackTrace);
                    }
                }
                finally
                {
                    // The connection is closed on every path out of the try, including the
                    // fall-through after a swallowed exception.
                    myconn.Close();
                }
            }
            else
            {
                // The message differs from the one the other methods use for the same
                // empty-connection case, so callers matching on strLastError text must allow for
                // both.
                strLastError = "数据库连接字符串为空";
                return null;
            }
            // Reached only after an exception was swallowed in one of the catch blocks above.
            return null;
        }

       

        #endregion
    }
}
