/*
 * Base for data-access classes: holds the connection string, the ISDebug switch and the last error
 * text, which derived classes set when a database call fails and callers read back.
 */
using System.Data.SqlClient;
using IDAL;
using Entity;





namespace SQLDAL
{
    public class CBase
    {
        /// <summary>
        /// Set by derived classes on failure and read through LastError.
        /// </summary>
        protected string strLastError;                   //获取最后错误

        /// <summary>
        /// 0为当作正式程序，1为调试状态
        /// </summary>
        public short ISDebug = SECaching.ConfigCaching.ComponentCaching.IsDebug;

        protected string strConnectString = SECaching.ConfigCaching.ComponentCaching.SQLProfileConnString;

        /// <summary>
        ///设置数据层连接字符串
        /// </summary>
        public string ConnectionString
        {
            set
            {
                // An empty string is ignored, so the configured connection string stays in place.
                if (value != "")
                {
                    strConnectString = value;
                }
            }
        }

        /// <summary>
        /// 返回数据库方式的最后一个错误
        /// </summary>
        public string LastError
        {
            get
            {
                return strLastError;
            }
        }

        public void ErrorLog(string ErrorContent, string FunctionName)
        {
        }

        
    }
}
