/*
 * Stores and reads XML file records through stored procedures called via DBUtility.SqlHelper with
 * its ConnectionStringProfile, not the inherited connection string, so the ConnectionString setter
 * and ISDebug have no effect here. Insert, Delete and Update turn the helper's integer result into
 * a bool. GetList maps reader rows into XMLFileBase objects. No exceptions are caught here, and
 * these methods never set strLastError.
 */
using System;
using System.Data.SqlClient;
using IDAL;
using Entity;
using System.Data;
using System.Collections.Generic;

namespace SQLDAL
{
    /// <summary>
    /// 与XML文件相关的操作
    /// </summary>
    public class XMLFile : CBase, IXMLFile
    {

        #region IXMLFile 成员


        /// <summary>
        /// 向数据库表[XMLFiles]添加新的XML文件
        /// </summary>
        /// <param name="xmlFileBase">XMLFile对象</param>
        /// <returns>bool值</returns>
        public bool Insert(XMLFileBase xmlFileBase)
        {
            SqlParameter[] parameters ={
                new SqlParameter("@RETURN_VALUE", SqlDbType.Int, 4),
                new SqlParameter("@SavePath", SqlDbType.VarChar, 50),
                new SqlParameter("@Type", SqlDbType.VarChar, 10)
            };
            parameters[0].Direction = ParameterDirection.ReturnValue;
            parameters[1].Value = xmlFileBase.SavePath;
            parameters[2].Value = xmlFileBase.Type;
            // Whatever SqlHelper.ExecuteNonQuery returns decides the outcome; no exception is
            // caught here.
            int result = DBUtility.SqlHelper.ExecuteNonQuery(DBUtility.SqlHelper.ConnectionStringProfile, CommandType.StoredProcedure, "p_my_xmlFilesAdd", parameters);
            // Only a positive result counts as success: 1 gives true, while 0 or -1 gives false.
            if (result <= 0)
            {
                return false;
            }
            else
            {
                return true;
            }
        }




        /// <summary>
        /// 删除某个XML文件
        /// </summary>
        /// <param name="xmlFileBase">XMLFile对象</param>
        /// <returns>bool值</returns>
        public bool Delete(XMLFileBase xmlFileBase)
        {
            SqlParameter[] parameters ={
				new SqlParameter("@RETURN_VALUE", SqlDbType.Int,4),
                new SqlParameter("@FileID", SqlDbType.Int)
			};
            parameters[0].Direction = ParameterDirection.ReturnValue;
            // Only FileID identifies the row; the other fields of xmlFileBase are not sent.
            parameters[1].Value = xmlFileBase.FileID;
            int result = DBUtility.SqlHelper.ExecuteNonQuery(DBUtility.SqlHelper.ConnectionStringProfile, CommandType.StoredProcedure, "p_my_xmlFilesDelete", parameters);
            if (result <= 0)
            {
                return false;
            }
            else
            {
                return true;
            }
        }

        /// <summary>
        /// 更新XML文件状态
        /// </summary>
        /// <param name="xmlFileBase">XMLFile对象</param>
        /// <returns>bool值</returns>
        public bool Update(XMLFileBase xmlFileBase)
        {
            SqlParameter[] parameters ={
				new SqlParameter("@RETURN_VALUE", SqlDbType.Int,4),
                new SqlParameter("@FileID", SqlDbType.Int),
                new SqlParameter("@Status", SqlDbType.TinyInt)
			};
            parameters[0].Direction = ParameterDirection.ReturnValue;
            parameters[1].Value = xmlFileBase.FileID;
            // Only FileID and Status are sent; Status goes as TinyInt.
            parameters[2].Value = xmlFileBase.Status;
            int result = DBUtility.SqlHelper.ExecuteNonQuery(DBUtility.SqlHelper.ConnectionStringProfile, CommandType.StoredProcedure, "p_my_xmlFilesUpdate", parameters);
            if (result <= 0)
            {
                return false;
            }
            else
            {
                return true;
            }
        }



        /// <summary>
        /// 通过状态获取XML文件列表
        /// </summary>
        /// <param name="status">状态</param>
        /// <returns>XMLFiles</returns>
        public List<XMLFileBase> GetList(int status)
        {
            // The int status is sent as TinyInt, so it must lie in 0–255.
            SqlParameter[] parameters ={
                new SqlParameter("@Status",SqlDbType.TinyInt)
            };

            parameters[0].Value = status;

            // No matching rows yields an empty list, never null.
            List<XMLFileBase> list = new List<XMLFileBase>();
            XMLFileBase xb;

            // The using block disposes the reader even if a cast below throws.
            using (SqlDataReader reader = DBUtility.SqlHelper.ExecuteReader(DBUtility.SqlHelper.ConnectionStringProfile, CommandType.StoredProcedure, "p_my_xmlFilesListStatus", parameters))
            {
                while (reader.Read())
                {
                    // A new object is made for each row, so list entries do not share state.
                    xb = new XMLFileBase();
                    // Direct casts require non-null columns with matching types: Status must be
                    // tinyint to unbox to byte, and a DBNull in any column throws
                    // InvalidCastException.
                    xb.Status = (byte)reader["Status"];
                    xb.Type = (string)reader["Type"];
                    xb.SavePath = (string)reader["SavePath"];
                    xb.FileID = (int)reader["FileID"];
                    list.Add(xb);
                }
            }

            return list;
        }

        #endregion
    }
}
