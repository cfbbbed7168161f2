/*
 * Passes administrator records to one data-access object that DALFactory.DataAccess creates for
 * the class and that all instances share. Each method forwards its arguments unchanged and returns
 * the data layer's result, so no input is checked here.
 */
using System.Data;
using Entity;
namespace BLL
{
    /// <summary>
    /// 用户管理
    /// </summary>
    public class Admin
    {
        //数据访问层实例化
        private  static readonly IDAL.IAdmin admin = DALFactory.DataAccess.CreateAdmin(); 

        public Entity.AdminBase Load(string AdminID)
        {
            return admin.Load(AdminID);
        }

        /// <summary>
        /// 删除
        /// </summary>
        /// <param name="AdminID"></param>
        /// <returns></returns>
        public bool Delete(string AdminID)
        {
            return admin.Delete(AdminID);
        }

        /// <summary>
        /// 添加
        /// </summary>
        /// <param name="Admin"></param>
        /// <returns></returns>
        public bool Add(Entity.AdminBase Admin)
        {
            return admin.Add(Admin);
        }

        /// <summary>
        /// 修改
        /// </summary>
        /// <param name="Admin"></param>
        /// <returns></returns>
        public bool Update(Entity.AdminBase Admin)
        {
            return admin.Update(Admin);
        }

        //起用于修改用户备后密码
        public bool PasswordUpdate(AdminBase Admin)
        {
            return admin.PasswordUpdate(Admin);
        }

        /// <summary>
        /// ParentID goes straight to the data layer, which decides how rows are filtered by it and
        /// how null or empty values are treated.
        /// </summary>
        public DataSet GetDataSet(string ParentID)
        {
            return admin.GetDataSet(ParentID);
        }

    }
}
