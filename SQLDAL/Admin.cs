/*
 * Data access for administrator records in SQL Server. Each data method opens its own
 * SqlConnection from the inherited connection string, calls one stored procedure, and closes the
 * connection in a finally block. Add, Update, PasswordUpdate and Delete send fields of an
 * Entity.AdminBase, or an ID, as parameters and report success as a bool. Load reads one row into
 * a new AdminBase, and GetDataSet fills a DataSet with the admins under a given parent. All of
 * them rely on the inherited strConnectString, ISDebug, strLastError and ErrorLog: with ISDebug at
 * 0, failures are logged, stored and turned into false or null; otherwise they are rethrown.
 */
using System;
using Entity;
namespace SQLDAL
{
	/// <summary>
	/// Implements IDAL.IAdmin on top of CBase and adds no fields. The only state its methods write
	/// is strLastError, which holds the message of the latest failure and is not cleared when a
	/// later call succeeds.
	/// </summary>
	public class Admin : CBase , IDAL.IAdmin
	{
		/// <summary>
		/// 构造函数
		/// </summary>
		public Admin()
		{
		}
		/// <summary>
		/// 增加记录
		/// </summary>
		/// <param name="Admin">Entity.AdminBase类实例化的对象</param>
		/// <returns>bool,是否成功</returns>
		public bool Add(Entity.AdminBase Admin)
		{
			// Only the empty string is rejected up front. In that case no connection is built,
			// strLastError gets the empty-connection-string message, ErrorLog is not called and
			// the method returns false.
			if(strConnectString != "")
			{
				System.Data.SqlClient.SqlConnection myConnection = new System.Data.SqlClient.SqlConnection(strConnectString);
				try
				{
					myConnection.Open();
					System.Data.SqlClient.SqlCommand myCommand = new System.Data.SqlClient.SqlCommand("p_my_AdminAdd",myConnection);
					myCommand.CommandType = System.Data.CommandType.StoredProcedure;
			
					System.Data.SqlClient.SqlParameter parameterReturnValue = myCommand.Parameters.Add("@RETURN_VALUE", System.Data.SqlDbType.Int, 4);
					parameterReturnValue.Direction = System.Data.ParameterDirection.ReturnValue;
					//定义参数
					System.Data.SqlClient.SqlParameter parameterPassword = myCommand.Parameters.Add("@Password", System.Data.SqlDbType.Char, 32);
					// Add sends only Password, Name, ParentID and AdminID; the entity's StartID
					// and Status are not passed to the procedure.
					parameterPassword.Value = Admin.Password;

					System.Data.SqlClient.SqlParameter parameterName = myCommand.Parameters.Add("@Name", System.Data.SqlDbType.VarChar, 20);
					parameterName.Value = Admin.Name;

					// ParentID is declared VarChar(50) here and in Update, but VarChar(20) in
					// GetDataSet.
					System.Data.SqlClient.SqlParameter parameterParentID = myCommand.Parameters.Add("@ParentID", System.Data.SqlDbType.VarChar, 50);
					parameterParentID.Value = Admin.ParentID;

					System.Data.SqlClient.SqlParameter parameterAdminID = myCommand.Parameters.Add("@AdminID", System.Data.SqlDbType.VarChar, 20);
					parameterAdminID.Value = Admin.AdminID;

					// The affected-row count is discarded, so true means only that no exception
					// was raised, not that a row was inserted.
					myCommand.ExecuteNonQuery();
					// The command is disposed only on the success path. On an exception it is left
					// undisposed, while the finally block still closes the connection.
					myCommand.Dispose();
					return true;
				}
				catch(System.Data.SqlClient.SqlException ex)
				{
					// ISDebug equal to 0 is the quiet mode: the message goes to strLastError and
					// to ErrorLog under the tag CAdmin/Add, and the caller gets false. Any other
					// value rethrows.
					if(ISDebug == 0)
					{
						this.strLastError = ex.Message;
						this.ErrorLog(ex.Message , "CAdmin/Add");
						return false;
					}
					else
					{
						// Rethrows as a plain Exception whose message is the original message
						// followed by its stack trace. Callers therefore cannot catch SqlException
						// by type, and the original exception is not attached as InnerException.
						throw(new Exception(ex.Message+ex.StackTrace));
					}
				}
				catch(Exception ex)
				{
					// Covers non-SQL failures the same way as the SQL branch; for example, a null
					// Admin argument fails at Admin.Password with a NullReferenceException and
					// ends here.
					if(ISDebug == 0)
					{
						this.strLastError = ex.Message;
						this.ErrorLog(ex.Message , "CAdmin/Add");
						return false;
					}	
					else
					{
						throw(new Exception(ex.Message+ex.StackTrace));
					}
				}
				finally
				{
					// Runs after return true, after a quiet false, and before a rethrow leaves the
					// method, so the connection is closed on every path once Open has been
					// attempted.
					myConnection.Close();
				}
		
			}
			else
			{
				this.strLastError = "数据库连接字符串为空！";
				return false;
			}
		}

		/// <summary>
		/// 修改记录
		/// </summary>
		/// <param name="Admin">Entity.AdminBase类实例化的对象</param>
		/// <returns>bool,是否成功</returns>
		public bool Update(Entity.AdminBase Admin)
		{
			if(strConnectString != "")
			{
				System.Data.SqlClient.SqlConnection myConnection = new System.Data.SqlClient.SqlConnection(strConnectString);
				try
				{
					myConnection.Open();
					System.Data.SqlClient.SqlCommand myCommand = new System.Data.SqlClient.SqlCommand("p_my_AdminUpdate",myConnection);
					myCommand.CommandType = System.Data.CommandType.StoredProcedure;
					System.Data.SqlClient.SqlParameter parameterReturnValue = myCommand.Parameters.Add("@RETURN_VALUE", System.Data.SqlDbType.Int, 4);
					parameterReturnValue.Direction = System.Data.ParameterDirection.ReturnValue;
					//定义参数
					System.Data.SqlClient.SqlParameter parameterPassword = myCommand.Parameters.Add("@Password", System.Data.SqlDbType.Char, 32);
					parameterPassword.Value = Admin.Password;

					// Unlike Add, Update also sends StartID as an Int; Status is still not sent.
					System.Data.SqlClient.SqlParameter parameterStartID = myCommand.Parameters.Add("@StartID", System.Data.SqlDbType.Int);
					parameterStartID.Value = Admin.StartID;

					System.Data.SqlClient.SqlParameter parameterName = myCommand.Parameters.Add("@Name", System.Data.SqlDbType.VarChar, 20);
					parameterName.Value = Admin.Name;

					System.Data.SqlClient.SqlParameter parameterParentID = myCommand.Parameters.Add("@ParentID", System.Data.SqlDbType.VarChar, 50);
					parameterParentID.Value = Admin.ParentID;

					System.Data.SqlClient.SqlParameter parameterAdminID = myCommand.Parameters.Add("@AdminID", System.Data.SqlDbType.VarChar, 20);
					parameterAdminID.Value = Admin.AdminID;

					// As in Add, an AdminID that matches no row still yields true unless the
					// procedure itself raises an error.
					myCommand.ExecuteNonQuery();
					myCommand.Dispose();
					return true;
				}
				catch(System.Data.SqlClient.SqlException ex)
				{
					if(ISDebug == 0)
					{
						this.strLastError = ex.Message;
						this.ErrorLog(ex.Message , "CAdmin/Update");
						return false;
					}					
					else
					{
						throw(new Exception(ex.Message+ex.StackTrace));
					}
				}
				catch(Exception ex)
				{
					if(ISDebug == 0)
					{
						this.strLastError = ex.Message;
						this.ErrorLog(ex.Message , "CAdmin/Update");
						return false;
					}	
					else
					{
						throw(new Exception(ex.Message+ex.StackTrace));
					}
				}
				finally
				{
					myConnection.Close();
				}
		
			}
			else
			{
				this.strLastError = "数据库连接字符串为空！";
				return false;
			}
		}
		/// <summary>
		/// 修改登陆密码
		/// </summary>
		/// <param name="Admin">Entity.AdminBase类实例化的对象</param>
		/// <returns>bool,是否成功</returns>
		public bool PasswordUpdate(Entity.AdminBase Admin)
		{
			if(strConnectString != "")
			{
				System.Data.SqlClient.SqlConnection myConnection = new System.Data.SqlClient.SqlConnection(strConnectString);
				try
				{
					myConnection.Open();
					// Only Password and AdminID are sent, so the other fields of the entity are
					// ignored here.
					System.Data.SqlClient.SqlCommand myCommand = new System.Data.SqlClient.SqlCommand("p_my_AdminPasswordUpdate",myConnection);
					myCommand.CommandType = System.Data.CommandType.StoredProcedure;
					System.Data.SqlClient.SqlParameter parameterReturnValue = myCommand.Parameters.Add("@RETURN_VALUE", System.Data.SqlDbType.Int, 4);
					parameterReturnValue.Direction = System.Data.ParameterDirection.ReturnValue;
					//定义参数
					System.Data.SqlClient.SqlParameter parameterPassword = myCommand.Parameters.Add("@Password", System.Data.SqlDbType.Char, 32);
					parameterPassword.Value = Admin.Password;

					System.Data.SqlClient.SqlParameter parameterAdminID = myCommand.Parameters.Add("@AdminID", System.Data.SqlDbType.VarChar, 20);
					parameterAdminID.Value = Admin.AdminID;

					myCommand.ExecuteNonQuery();
					myCommand.Dispose();
					return true;
				}
				catch(System.Data.SqlClient.SqlException ex)
				{
					if(ISDebug == 0)
					{
						this.strLastError = ex.Message;
						// Failures are logged under the same CAdmin/Update tag that Update uses,
						// so log entries from the two methods look alike.
						this.ErrorLog(ex.Message , "CAdmin/Update");
						return false;
					}					
					else
					{
						throw(new Exception(ex.Message+ex.StackTrace));
					}
				}
				catch(Exception ex)
				{
					if(ISDebug == 0)
					{
						this.strLastError = ex.Message;
						this.ErrorLog(ex.Message , "CAdmin/Update");
						return false;
					}	
					else
					{
						throw(new Exception(ex.Message+ex.StackTrace));
					}
				}
				finally
				{
					myConnection.Close();
				}
		
			}
			else
			{
				this.strLastError = "数据库连接字符串为空！";
				return false;
			}
		}

		/// <summary>
		/// 删除管理员
		/// </summary>
		/// <param name="AdminID">管理员ID</param>
		/// <returns>bool,是否成功</returns>
		public bool Delete(string AdminID)
		{
			if(strConnectString != "")
			{
				System.Data.SqlClient.SqlConnection myConnection = new System.Data.SqlClient.SqlConnection(strConnectString);
				try
				{
					myConnection.Open();
					System.Data.SqlClient.SqlCommand myCommand = new System.Data.SqlClient.SqlCommand("p_my_AdminDelete",myConnection);
					myCommand.CommandType = System.Data.CommandType.StoredProcedure;
					System.Data.SqlClient.SqlParameter parameterReturnValue = myCommand.Parameters.Add("@RETURN_VALUE", System.Data.SqlDbType.Int, 4);
					parameterReturnValue.Direction = System.Data.ParameterDirection.ReturnValue;
					//定义参数
					System.Data.SqlClient.SqlParameter parameterAdminID = myCommand.Parameters.Add("@AdminID", System.Data.SqlDbType.VarChar, 20);
					parameterAdminID.Value = AdminID;
					// Delete returns true whether or not a row with this AdminID existed, unless
					// the procedure raises an error.
					myCommand.ExecuteNonQuery();
					myCommand.Dispose();
					return true;
				}
				catch(System.Data.SqlClient.SqlException ex)
				{
					if(ISDebug == 0)
					{
						this.strLastError = ex.Message;
						this.ErrorLog(ex.Message , "CAdmin/Delete");
						return false;
					}
					else
					{
						throw(new Exception(ex.Message+ex.StackTrace));
					}
				}
				catch(Exception ex)
				{
					if(ISDebug == 0)
					{
						this.strLastError = ex.Message;
						this.ErrorLog(ex.Message , "CAdmin/Delete");
						return false;
					}	
					else
					{
						throw(new Exception(ex.Message+ex.StackTrace));
					}
				}
				finally
				{
					myConnection.Close();
				}
		
			}
			else
			{
				this.strLastError = "数据库连接字符串为空！";
				return false;
			}
		}

		/// <summary>
		/// 获取管理员
		/// </summary>
		/// <param name="AdminID">管理员ID</param>
		/// <returns>Entity.AdminBase实体类</returns>
		public Entity.AdminBase Load(string AdminID)
		{
			if(strConnectString != "")
			{
				System.Data.SqlClient.SqlConnection myConnection = new System.Data.SqlClient.SqlConnection(strConnectString);
				try
				{
					myConnection.Open();
					System.Data.SqlClient.SqlCommand myCommand = new System.Data.SqlClient.SqlCommand("p_my_AdminLoad",myConnection);
					myCommand.CommandType = System.Data.CommandType.StoredProcedure;
					System.Data.SqlClient.SqlParameter parameterReturnValue = myCommand.Parameters.Add("@RETURN_VALUE", System.Data.SqlDbType.Int, 4);
					parameterReturnValue.Direction = System.Data.ParameterDirection.ReturnValue;
					//定义参数
					System.Data.SqlClient.SqlParameter parameterAdminID = myCommand.Parameters.Add("@AdminID", System.Data.SqlDbType.VarChar, 20);
					parameterAdminID.Value = AdminID;
					// The reader is not closed on its own. Closing the connection in finally ends
					// it, and that happens after the entity has been built and the return value
					// fixed.
					System.Data.SqlClient.SqlDataReader myReader = myCommand.ExecuteReader();
					// Only the first row is used; any further rows are ignored.
					if(myReader.Read())
					{
						Entity.AdminBase _Admin = new Entity.AdminBase();
						// The direct casts need each column to be non-null and of the matching
						// type: strings for the text columns, int for StartID and tinyint (byte)
						// for Status. A DBNull or a different type throws InvalidCastException,
						// which the generic catch turns into null in quiet mode.
						_Admin.AdminID  = (string) myReader["AdminID"];
						_Admin.Password  = (string) myReader["Password"];
						_Admin.Name  = (string) myReader["Name"];
						_Admin.ParentID  = (string) myReader["ParentID"];
						_Admin.StartID  = (int) myReader["StartID"];
						_Admin.Status  = (byte) myReader["Status"];
						return _Admin;
					}
					else
					{
						// A missing record returns null just like an error but is not logged.
						// Callers can tell the two apart only by the text left in strLastError.
						this.strLastError = "数据没有找到";
						return null;
					}
				}
				catch(System.Data.SqlClient.SqlException ex)
				{
					if(ISDebug == 0)
					{
						this.strLastError = ex.Message;
						this.ErrorLog(ex.Message , "CAdmin/Load");
						return null;
					}
					else
					{
						throw(new Exception(ex.Message+ex.StackTrace));
					}
				}
				catch(Exception ex)
				{
					if(ISDebug == 0)
					{
						this.strLastError = ex.Message;
						this.ErrorLog(ex.Message , "CAdmin/Load");
						return null;
					}	
					else
					{
						throw(new Exception(ex.Message+ex.StackTrace));
					}
				}
				finally
				{
					myConnection.Close();
				}
			}
			else
			{
				this.strLastError = "数据库连接字符串为空！";
				return null;
			}
		}

  		/// <summary>
		/// 查询管理员
		/// </summary>
		/// <param name="ParentID">上级管理员ID</param>
		/// <returns>DataSet</returns>
        public System.Data.DataSet GetDataSet(string ParentID)
        {
            // Same guard as the other methods, except that it returns null instead of false.
            if (this.strConnectString != "")
            {
                System.Data.SqlClient.SqlConnection myConnection = 
                    new System.Data.SqlClient.SqlConnection(this.strConnectString);
                try
                {
                    myConnection.Open();
                    System.Data.SqlClient.SqlCommand myCommand = 
                        new System.Data.SqlClient.SqlCommand("p_my_AdminList", myConnection);
                    myCommand.CommandType = System.Data.CommandType.StoredProcedure;
                    System.Data.SqlClient.SqlParameter parameterReturnValue = 
                        myCommand.Parameters.Add("@RETURN_VALUE", 
                        System.Data.SqlDbType.Int, 4);
                    parameterReturnValue.Direction = 
                        System.Data.ParameterDirection.ReturnValue;
                    // ParentID is declared here with size 20, narrower than the 50 used by Add and
                    // Update.
                    System.Data.SqlClient.SqlParameter parameterParentID = 
                        myCommand.Parameters.Add("@ParentID", 
                        System.Data.SqlDbType.VarChar, 20);
                    parameterParentID.Value = ParentID;
                    System.Data.SqlClient.SqlDataAdapter myAdapter = 
                        new System.Data.SqlClient.SqlDataAdapter();
                    // Because the connection is already open, Fill uses it and leaves it open; the
                    // finally block closes it.
                    myAdapter.SelectCommand = myCommand;
                    System.Data.DataSet _DataSet = new System.Data.DataSet();
                    // The result table is named "table". When the procedure returns a result set
                    // with no rows, the DataSet still holds that table with zero rows rather than
                    // being null.
                    myAdapter.Fill(_DataSet, "table");
                    myAdapter.Dispose();
                    myCommand.Dispose();
                    // The returned DataSet is disconnected, so the caller can use it after the
                    // connection has been closed by the finally block.
                    return _DataSet;
                }
                catch (System.Data.SqlClient.SqlException ex)
                {
                    if (this.ISDebug == 0)
                    {
                        this.strLastError = ex.Message;
                        this.ErrorLog(ex.Message, "CAdmin/GetDataSet");
                        return null;
                    }
                    else
                    {
                        throw (new Exception(ex.Message + ex.StackTrace));
                    }

                }
                catch (Exception ex)
                {
                    if (this.ISDebug == 0)
                    {
                        this.strLastError = ex.Message;
                        this.ErrorLog(ex.Message, "CAdmin/GetDataSet");
                        return null;
                    }
                    else
                    {
                        throw (new Exception(ex.Message + ex.StackTrace));
                    }

                }
                finally
                {
                    myConnection.Close();
                }
            }
            else
            {
                this.strLastError = "数据库连接字符串为空！";
                return null;
            }
        }
    }
}
