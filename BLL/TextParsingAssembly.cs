/*
 * Writes the text-parsing assembly configuration through a shared data-access object made by
 * DALFactory.DataAccess. The object is passed unchecked, and the data layer's success flag is
 * returned.
 */
using Entity.AssemblyConfig;
using IDAL;

namespace BLL
{
    public class TextParsingAssembly : ITextParsingAssembly
    {
        //数据访问层实例化
        private static readonly ITextParsingAssembly textAssembly = DALFactory.DataAccess.CreateTextParsingAssembly();

        /// <summary>
        /// 写入文本节点库
        /// </summary>
        /// <param name="TextParsing"></param>
        /// <returns></returns>
        public bool Write(TextParsingAssemblyBase TextParsing)
        {
            return textAssembly.Write(TextParsing);
        }
    }
}
