/*
 * Saves a parsing-type description under its name and builds the storage for a parsing type, both
 * through objects made by DALFactory.DataAccess. Write returns false for a null description or an
 * empty name, while CreateStore does no checks.
 */
using Entity.Config;
using IDAL;

namespace BLL
{
    public class ParsingType : IParsingType
    {
        //数据访问层实例化
        private static readonly IDAL.IParsingType parsingType = DALFactory.DataAccess.CreateParsingType(); 
       

        /// <summary>
        /// 写入解析类型描述
        /// </summary>
        /// <param name="ParsingType"></param>
        /// <param name="TypeName"></param>
        /// <returns></returns>
        public bool Write(ParsingTypeBase ParsingType, string TypeName)
        {
            if (ParsingType == null)
            {
                return false;
            }
            if (string.IsNullOrEmpty(TypeName))
            {
                return false;
            }
            return parsingType.Write(ParsingType, TypeName);
        }

        /// <summary>
        /// 创建表结构
        /// </summary>
        public bool CreateStore(string ParsingType)
        {
            // A new store object is taken from the factory on every call instead of being kept in
            // a static field like the write object.
            IParsingTypeStore store = DALFactory.DataAccess.CreateParsingTypeStore();
            return store.CreateStore(ParsingType);
        }

    }
}
