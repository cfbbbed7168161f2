namespace Components
{
    /// <summary>
    /// 错误的严重等级 级数越高越严重
    /// </summary>
    public enum ErrorLevel
    {
        /// <summary>
        /// Higher values mean more severe errors, so levels can be compared by number.
        /// </summary>
        Low = 1,
        Middle = 2,
        Height = 3,
        Deadliness = 4,
    }
}
