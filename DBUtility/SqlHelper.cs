/*
 * Runs SQL Server commands through one helper that builds each command on a newly opened
 * connection, and reads one connection string from the component XML file when the type is first
 * used. The non-reader calls close their connection before returning, while ExecuteReader leaves
 * it open for the reader to close.
 */
using System.Configuration;
using System.Data;
using System.Data.SqlClient;
using System.Xml;

namespace DBUtility
{
    /// <summary>
    /// SQL Server 数据访问帮助类
    /// </summary>
    public abstract class SqlHelper
    {
        /// <summary>
        /// 组件配置文件中的 SQLProfileConnString (与 SQLDAL 相同的键; 直接读文件, 不经 SECaching)
        /// </summary>
        public static readonly string ConnectionStringProfile = ReadComponentKey("SQLProfileConnString");

        /// <summary>
        /// Loads the file named by joining the ConfigPath and ComponentConfigFile app settings and
        /// returns the value attribute of the first add element with this key, or null when none
        /// matches; a load error surfaces from the static field initializer as a
        /// TypeInitializationException.
        /// </summary>
        private static string ReadComponentKey(string key)
        {
            XmlDocument doc = new XmlDocument();
            doc.Load(ConfigurationManager.AppSettings["ConfigPath"] + ConfigurationManager.AppSettings["ComponentConfigFile"]);
            XmlElement add = (XmlElement)doc.SelectSingleNode("//add[@key='" + key + "']");
            return add == null ? null : add.GetAttribute("value");
        }

        public static int ExecuteNonQuery(string connectionString, CommandType cmdType, string cmdText, params SqlParameter[] commandParameters)
        {
            using (SqlConnection conn = new SqlConnection(connectionString))
            {
                SqlCommand cmd = PrepareCommand(conn, cmdType, cmdText, commandParameters);
                int val = cmd.ExecuteNonQuery();
                // Clearing detaches the caller's SqlParameter objects, since a parameter can
                // belong to only one command's collection, so the same array can be passed to a
                // later call.
                cmd.Parameters.Clear();
                return val;
            }
        }

        public static object ExecuteScalar(string connectionString, CommandType cmdType, string cmdText, params SqlParameter[] commandParameters)
        {
            using (SqlConnection conn = new SqlConnection(connectionString))
            {
                SqlCommand cmd = PrepareCommand(conn, cmdType, cmdText, commandParameters);
                // Null when the query returns no rows, DBNull when the first cell is NULL.
                object val = cmd.ExecuteScalar();
                cmd.Parameters.Clear();
                return val;
            }
        }

        public static DataSet ExecuteDataSet(string connectionString, CommandType cmdType, string cmdText, params SqlParameter[] commandParameters)
        {
            using (SqlConnection conn = new SqlConnection(connectionString))
            {
                SqlCommand cmd = PrepareCommand(conn, cmdType, cmdText, commandParameters);
                DataSet ds = new DataSet();
                new SqlDataAdapter(cmd).Fill(ds);
                cmd.Parameters.Clear();
                return ds;
            }
        }

        /// <summary>
        /// 连接由读取器关闭 (CommandBehavior.CloseConnection)
        /// </summary>
        public static SqlDataReader ExecuteReader(string connectionString, CommandType cmdType, string cmdText, params SqlParameter[] commandParameters)
        {
            // Not in a using block: on success the reader owns the connection, so only the failure
            // path closes it here.
            SqlConnection conn = new SqlConnection(connectionString);
            try
            {
                return PrepareCommand(conn, cmdType, cmdText, commandParameters).ExecuteReader(CommandBehavior.CloseConnection);
            }
            catch
            {
                conn.Close();
                throw;
            }
        }

        /// <summary>
        /// Opens the connection before returning, so each caller is responsible for closing it; a
        /// null parameter array adds nothing.
        /// </summary>
        private static SqlCommand PrepareCommand(SqlConnection conn, CommandType cmdType, string cmdText, SqlParameter[] cmdParms)
        {
            SqlCommand cmd = new SqlCommand(cmdText, conn);
            cmd.CommandType = cmdType;
            if (cmdParms != null)
                cmd.Parameters.AddRange(cmdParms);
            conn.Open();
            return cmd;
        }
    }
}
