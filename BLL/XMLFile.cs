/*
 * Keeps records of generated XML files through a shared data-access object. Insert, Delete and
 * Update return false for a null record without reaching the data layer, and GetList passes its
 * status filter straight through. Result.ResultAdd uses Insert to record each saved result path.
 */
using System.Collections.Generic;
using Entity;
using IDAL;

namespace BLL
{
    /// <summary>
    /// 业务逻辑层 XML文件
    /// </summary>
    public class XMLFile : IXMLFile
    {
        //数据访问层实例化
        private static readonly IXMLFile xmlFile = DALFactory.DataAccess.CreateXMLFile();

        /// <summary>
        /// 添加XML文件记录
        /// </summary>
        /// <param name="xmlFileBase"></param>
        /// <returns></returns>
        public bool Insert(XMLFileBase xmlFileBase)
        {
            // A null record returns false, the same as a failed insert, so callers cannot tell the
            // two apart.
            if (xmlFileBase == null)
            {
                return false;
            }
            return xmlFile.Insert(xmlFileBase);
        }

        /// <summary>
        /// 删除XML文件记录
        /// </summary>
        /// <param name="xmlFileBase"></param>
        /// <returns></returns>
        public bool Delete(XMLFileBase xmlFileBase)
        {
            if (xmlFileBase == null)
            {
                return false;
            }
            return xmlFile.Delete(xmlFileBase);
        }

        /// <summary>
        /// 修改XML文件记录
        /// </summary>
        /// <param name="xmlFileBase"></param>
        /// <returns></returns>
        public bool Update(XMLFileBase xmlFileBase)
        {
            if (xmlFileBase == null)
            {
                return false;
            }
            return xmlFile.Update(xmlFileBase);
        }

        /// <summary>
        /// 按状态得到XML文件列表
        /// </summary>
        /// <param name="status"></param>
        /// <returns></returns>
        public List<XMLFileBase> GetList(int status)
        {
            // The status value is not checked here; the data layer decides which records each
            // value selects.
            return xmlFile.GetList(status);
        }
    }
}
