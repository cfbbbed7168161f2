namespace Entity.Enum
{
    /// <summary>
    /// URL分析状态, 存入UrlBase.Type
    /// </summary>
    public enum URLStatus
    {
        Success = 1,
        /// <summary>
        /// 文件不存在
        /// </summary>
        Worth,
        TooSmall,
        Fail,
        Faile,
        Noworth
    }
}
