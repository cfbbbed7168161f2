/*
 * Adds, lists and deletes shielded domains by calling stored procedures over a connection built
 * from the inherited connection string. Each method first checks that string for emptiness, opens
 * its own connection and closes it in a finally block. Failures follow the inherited ISDebug
 * switch. At 0 the message goes to strLastError and the method returns false or null. Any other
 * value throws a new exception carrying the message and stack trace. Callers should test the
 * return value and then read LastError.
 */
using System.Data;
using System.Data.SqlClient;
using IDAL;
using Entity;

namespace SQLDAL
{
    public class ShieldDomain : CBase, IShieldDomain
    {

        /// <summary>
        /// 添加新的屏蔽域名
        /// </summary>
        /// <param name="ShieldDomain">ShieldDomain对象</param>
        /// <returns>bool值</returns>
        public bool Add(ShieldDomainBase ShieldDomain)
        {
            // An empty connection string skips the database and reports through strLastError, so
            // Add returns false without throwing, even in debug mode.
            if (strConnectString != "")
            {
                SqlConnection conn = new SqlConnection(strConnectString);
                // Opening inside try means a failed Open is handled like a failed procedure call.
                try
                {
                    conn.Open();
                    SqlCommand com = new SqlCommand("p_web_ShieldDomainAdd", conn);
                    com.CommandType = CommandType.StoredProcedure;

                    SqlParameter parameter = com.Parameters.Add("@RETURN_VALUE", SqlDbType.Int, 4);
                    parameter.Direction = ParameterDirection.ReturnValue;

                    SqlParameter parameter1 = com.Parameters.Add("@Domain", SqlDbType.VarChar, 100);
                    parameter1.Value = ShieldDomain.Domain;

                    com.ExecuteNonQuery();

                    com.Dispose();
                    // True means the procedure ran without an exception; the finally block closes
                    // the connection before the caller sees the result.
                    return true;
                }
                catch (SqlException ex)
                {
                    // With ISDebug at 0 the error is kept for LastError and control falls through
                    // to return false; any other value rethrows.
                    if (ISDebug == 0)
                    {
                        strLastError = ex.Message;
                        ErrorLog(ex.Message, "CShieldDomain/Add");
                    }
                    else
                    {
                        // The rethrown exception is a plain System.Exception, so callers cannot
                        // catch SqlException here; the finally block still closes the connection.
                        throw new System.Exception(ex.Message + ex.StackTrace);
                    }
                }
                catch (System.Exception ex)
                {
                    if (ISDebug == 0)
                    {
                        strLastError = ex.Message;
                        ErrorLog(ex.Message, "CShieldDomain/Add");
                    }
                    else
                    {
                        throw new System.Exception(ex.Message + ex.StackTrace);
                    }
                }
                finally
                {
                    conn.Close();
                }
            }
            else
            {
                strLastError = "数据库连接字符串为空";
            }
            // Reached after a failure handled with ISDebug at 0, or after an empty connection
            // string.
            return false;

        }

        /// <summary>
        /// 获取某个域的信息
        /// </summary>
        ///<param name="keyword">域名关键字</param>
        /// <returns>DataSet对象</returns>
        public DataSet GetDataSet(string keyword)
        {
            // Same guard and error handling as Add, but the failure value is null rather than
            // false.
            if (strConnectString != "")
            {
                SqlConnection conn = new SqlConnection(strConnectString);
                try
                {
                    conn.Open();
                    SqlCommand com = new SqlCommand("p_web_ShieldDomainList", conn);
                    com.CommandType = CommandType.StoredProcedure;

                    SqlParameter parameter = com.Parameters.Add("@RETURN_VALUE", SqlDbType.Int, 4);
                    parameter.Direction = ParameterDirection.ReturnValue;

                    SqlParameter parameter1 = com.Parameters.Add("@Keyword", SqlDbType.VarChar, 100);
                    parameter1.Value = keyword;

                    // Fill runs the procedure on the already open connection and puts the result
                    // rows in a DataTable named table, so callers read ds.Tables["table"].
                    SqlDataAdapter da = new SqlDataAdapter();
                    da.SelectCommand = com;
                    DataSet ds = new DataSet();
                    da.Fill(ds, "table");

                    //关闭记录集
                    da.Dispose();
                    com.Dispose();
                    return ds;
                }
                catch (SqlException ex)
                {
                    if (ISDebug == 0)
                    {
                        strLastError = ex.Message;
                        ErrorLog(ex.Message, "CDomain/GetDataSet");
                    }
                    else
                    {
                        throw new System.Exception(ex.Message + ex.StackTrace);
                    }
                }
                catch (System.Exception ex)
                {
                    if (ISDebug == 0)
                    {
                        strLastError = ex.Message;
                        ErrorLog(ex.Message, "CDomain/GetDataSet");
                    }
                    else
                    {
                        throw new System.Exception(ex.Message + ex.StackTrace);
                    }
                }
                finally
                {
                    conn.Close();
                }
            }
            else
            {
                strLastError = "数据库连接字符串为空";
            }
            // Null signals an empty connection string or an exception handled with ISDebug at 0;
            // callers must check it before use.
            return null;
        }


        /// <summary>
        /// 删除某个域名的信息
        /// </summary>
        /// <param name="Domain">域名关键字</param>
        /// <returns>bool值</returns>
        public bool Delete(string Domain)
        {
            // Mirrors Add: same guard, procedure call with @Domain as VarChar(100), true on
            // completion and false after a handled failure.
            if (strConnectString != "")
            {
                SqlConnection conn = new SqlConnection(strConnectString);
                try
                {
                    conn.Open();
                    SqlCommand com = new SqlCommand("p_web_ShieldDomainDelete", conn);
                    com.CommandType = CommandType.StoredProcedure;

                    SqlParameter parameter = com.Parameters.Add("@RETURN_VALUE", SqlDbType.Int, 4);
                    parameter.Direction = ParameterDirection.ReturnValue;

                    SqlParameter parameter1 = com.Parameters.Add("@Domain", SqlDbType.VarChar, 100);
                    parameter1.Value = Domain;

                    // True does not depend on whether a row matched; any run without an exception
                    // counts as success.
                    com.ExecuteNonQuery();

                    com.Dispose();
                    return true;
                }
                catch (SqlException ex)
                {
                    if (ISDebug == 0)
                    {
                        strLastError = ex.Message;
                        ErrorLog(ex.Message, "CShieldDomain/Delete");
                    }
                    else
                    {
                        throw new System.Exception(ex.Message + ex.StackTrace);
                    }
                }
                catch (System.Exception ex)
                {
                    if (ISDebug == 0)
                    {
                        strLastError = ex.Message;
                        ErrorLog(ex.Message, "CShieldDomain/Delete");
                    }
                    else
                    {
                        throw new System.Exception(ex.Message + ex.StackTrace);
                    }
                }
                finally
                {
                    conn.Close();
                }
            }
            else
            {
                strLastError = "数据库连接字符串为空";
            }
            return false;
        }
    }
}
