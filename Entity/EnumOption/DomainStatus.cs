namespace Entity.EnumOption
{
    /// <summary>
    /// Values are explicit, so stored numbers keep their meaning if members are reordered.
    /// </summary>
    public enum DomainStatus
    {
        Default = 0,
        /// <summary>
        /// 正在下载
        /// </summary>
        Downloading = 1,
        /// <summary>
        /// 停止
        /// </summary>
        Stop = 2,
        /// <summary>
        /// 删除
        /// </summary>
        Deleted = 3,
        /// <summary>
        /// 下载错误
        /// </summary>
        DownloadBad = 4
    }
}
