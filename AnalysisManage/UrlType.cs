using System.Collections.Generic;

namespace AnalysisManage
{
    /// <summary>
    /// Each member has an explicit number, so adding members does not shift existing values.
    /// </summary>
    public enum UrlType // 地址类型
    {
        Default = 0, // 默认地址
        List = 1, // 列表地址
        Detail = 2, // 详细地址
        Fail = 3, // 分析失败地址
        NoFile = 4, // 没有需要该组件处理的文件
        LackFile = 5, // 缺少的文件
        InvalidationFile = 6, // 无效地址的文件
        PhotoSizeLack = 7, // 图片尺寸不够
        PhotoSuccess = 8, // 成功处理后的图片地址
    }
}
