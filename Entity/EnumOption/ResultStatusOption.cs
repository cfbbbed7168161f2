namespace Entity.EnumOption
{
    /// <summary>
    /// 结果数据状态, 0：初始状态，1：已建索引，2：无匹配，3：匹配失败，4：建索引失败 ，5：格式不正确
    /// </summary>
    public enum ResultStatusOption
    {
        /// <summary>
        /// 初始状态
        /// </summary>
        Default = 0,
        /// <summary>
        /// 已建索
        /// </summary>
        Indexed,
        /// <summary>
        /// 无匹配
        /// </summary>
        NoMatch,
        /// <summary>
        /// 匹配失败
        /// </summary>
        MatchFail,
        /// <summary>
        /// 建索引失败
        /// </summary>
        IndexFail,
        /// <summary>
        /// 格式不正确
        /// </summary>
        Deformity
    }
}
