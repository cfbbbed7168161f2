/*
 * Analyzer for downloaded images. It rejects missing files, marks small files and undersized
 * images that lack a parent GUID, and stops there for any rejected image. An accepted image gets a
 * row in the Photo result table, is copied into the Original tree, gets a thumbnail in the Small
 * tree and is marked Success; its download is then optionally deleted.
 */
using System;
using Entity;
using SECaching.ConfigCaching;
using Components;
using System.Drawing;
using SECaching.Pool;
using System.Data;
using Entity.Config;
using System.IO;
using Entity.Enum;

namespace AnalysisManage
{
    class PhotoAnalyzer:IAnalyzer
    {

        /// <summary>
        /// Reused on every call; after a call it holds the row of the last accepted image.
        /// </summary>
        private DataRow row;

        #region IAnalyzer 成员

        /// <summary>
        /// 图片分析
        /// </summary>
        /// <param name="urlBase"></param>
        /// <param name="DomainConfig"></param>
        /// <returns></returns>
        public bool Analyzing(UrlBase urlBase, DomainConfigBase DomainConfig)
        {
            try
            {
                bool Result = true;
                // Unlike AnalysisThread, this adds a separator after DownLoadSavePath and
                // normalises SavePath. For example, "/a/b.jpg" becomes "a\b.jpg".
                string sourcePath = ComponentCaching.DownLoadSavePath + "\\" + DomainConfig.Domain + "\\" + urlBase.FileType + "\\" + urlBase.SavePath.Replace('/', '\\').TrimStart('\\');
                if (!File.Exists(sourcePath))
                {
                    urlBase.Type = (byte)URLStatus.Worth;
                    return false;
                }
                FileInfo sourceInfo = new FileInfo(sourcePath);
                // Files under 10000 bytes are marked TooSmall only when they have no parent GUID.
                if (sourceInfo.Length < 10000 && string.IsNullOrEmpty(urlBase.ParentGuid))
                {
                    urlBase.Type = (byte)URLStatus.TooSmall;
                    Result = false;
                }
                // The image is still loaded after a TooSmall mark. A file that is not a readable
                // image throws here, and the catch returns false without changing Type.
                Image sourceImage = System.Drawing.Image.FromFile(sourcePath.Replace('\\', System.IO.Path.DirectorySeparatorChar));
                // Either dimension below PhotoMinSize fails the check. For example, with a minimum
                // of 100, a 120x80 image fails. An image whose ParentGuid is non-empty and not the
                // literal "null" passes whatever its size.
                if (sourceImage.Width < ComponentCaching.PhotoMinSize || sourceImage.Height < ComponentCaching.PhotoMinSize)
                {
                    if (string.IsNullOrEmpty(urlBase.ParentGuid)||urlBase.ParentGuid=="null")
                    {
                        urlBase.Type = (byte)URLStatus.Fail;
                        Result = false; 
                    }

                }
                // Image.FromFile keeps the file open until it is disposed, so disposing here comes
                // before the copy and the delete.
                sourceImage.Dispose();
                // An image rejected above keeps its TooSmall or Fail status and is not stored.
                if (!Result)
                {
                    return Result;
                }
                row = ParsingResultCache.GetRow("Photo");
                row["SourceUrl"] = urlBase.ParentUrl;
                row["Guid"] = urlBase.Guid;
                row["ParentGuid"] = urlBase.ParentGuid;
                // A link title longer than 3 characters wins; otherwise the page title is used,
                // which PhotoUrlParsing sets to the parent page's title.
                if (urlBase.LinkTitle.Length > 3)
                {
                    row["Title"] = urlBase.LinkTitle;
                }
                else
                {
                    row["Title"] = urlBase.Title;
                }
                Disk.CreateDirectory(ComponentCaching.PhotoTargetPath +"Original\\" + urlBase.SavePath);
                // Copies with overwrite on, reading the source path without the SavePath
                // normalisation applied above.
                System.IO.File.Copy(ComponentCaching.DownLoadSavePath + "\\" + DomainConfig.Domain + "\\" + urlBase.FileType + "\\" + urlBase.SavePath, ComponentCaching.PhotoTargetPath + "Original\\" + urlBase.SavePath, true);
                row["SavePath"] = urlBase.SavePath;
                Disk.CreateDirectory(ComponentCaching.PhotoTargetPath + "Small\\" + urlBase.SavePath);
                // The thumbnail is made from the Original copy, not from the download, and is
                // sized by ThumbnailSize.
                Photo.CreateScaleThumbnailImage(ComponentCaching.PhotoTargetPath + "Original\\" + urlBase.SavePath, ComponentCaching.PhotoTargetPath + "Small\\" + urlBase.SavePath, ComponentCaching.ThumbnailSize);
                row["Status"] = 0;
                ParsingResultCache.ResultAdd(row, "Photo");
                // Success is set only after the row has been queued, so an exception before this
                // point leaves the earlier status.
                urlBase.Type = (byte)URLStatus.Success;
                // Deletes the normalised source path; AnalysisThread may later attempt the same
                // delete.
                if (ComponentCaching.IsDeleteFile)
                {
                    System.IO.File.Delete(sourcePath);
                }
                return Result;
            }
            catch (Exception ex)
            {
                MessageLog.WriteLog(ex, System.Reflection.MethodBase.GetCurrentMethod().DeclaringType.ToString() + ":" + System.Reflection.MethodBase.GetCurrentMethod().Name);
                return false;
            }
        }

        /// <summary>
        /// 获取像素值
        /// </summary>
        /// <param name="bmp">图象</param>
        /// <param name="x"></param>
        /// <param name="y"></param>
        /// <returns></returns>
        int GetPixValue(Image bmp, double x, double y)
        {
            // Returns the sum of the red, green and blue values, from 0 to 765. The coordinates
            // are truncated to integers, and the cast requires a Bitmap.
            System.Drawing.Color pix = ((Bitmap)bmp).GetPixel((int)x, (int)y);
            return Convert.ToInt32(pix.R) + Convert.ToInt32(pix.G) + Convert.ToInt32(pix.B);
        }
        #endregion
    }
}
