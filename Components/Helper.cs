/*
 * Collects reflection metadata, writes image thumbnails, cleans HTML-like text and round-trips a
 * string dictionary through binary files. Reflector walks every module and type of an assembly
 * into flat arrays. Photo scales a picture with GDI+, may crop it to an exact size, and saves it
 * with a quality-90 encoder parameter; any exception is passed to MessageLog and turned into a
 * false return. MessageLog sends all of its overloads into CommonLib.CShared.ErrorLog.
 * StringUtility chains regex and Replace passes, and SerializerHelper pairs a writer with a reader
 * whose binder limits which types may be rebuilt.
 */
using System;
using System.Collections.Generic;
using System.Reflection;
using System.Drawing;
using System.Drawing.Imaging;
using System.IO;
using System.Collections;
using System.Xml.Serialization;

namespace Components
{
    /// <summary>
    /// 反射了程序集中所有类型，用于统计成员数
    /// </summary>
    public class Reflector
    {
        /// <summary>
        /// 获取程序集中所有方法
        /// </summary>
        /// <param name="a">程序集</param>
        public static MethodInfo[] GetMethods(Assembly a)
        {
            // Results are gathered across all modules before converting, because the total count
            // is not known up front; type.GetMethods() with no binding flags yields public
            // instance and static methods, inherited ones included, so inherited members such as
            // ToString appear again under each type that exposes them.
            ArrayList list = new ArrayList();
            foreach (Module module in a.GetModules())
            {
                foreach (Type type in module.GetTypes())
                {
                    foreach (MethodInfo method in type.GetMethods())
                    {
                        list.Add(method);
                    }
                }
            }
            // ToArray(typeof(MethodInfo)) builds a typed array so the cast succeeds; an assembly
            // with no public methods yields an empty array, not null.
            return (MethodInfo[])list.ToArray(typeof(MethodInfo));
        }

        /// <summary>
        /// 获取程序集中所有属性
        /// </summary>
        /// <param name="a">程序集</param>
        public static PropertyInfo[] GetProperties(Assembly a)
        {
            // Same walk as GetMethods, with type.GetProperties() returning public properties,
            // inherited ones included.
            ArrayList list = new ArrayList();
            foreach (Module module in a.GetModules())
            {
                foreach (Type type in module.GetTypes())
                {
                    foreach (PropertyInfo property in type.GetProperties())
                    {
                        list.Add(property);
                    }
                }
            }
            return (PropertyInfo[])list.ToArray(typeof(PropertyInfo));
        }
    }

    /// <summary>
    /// 图片生产器
    /// </summary>
    public class Photo
    {
        #region 方法定义

        /// <summary>
        /// 生成缩略图
        /// </summary>
        /// <param name="SourcePath">原图路径（物理路径）</param>
        /// <param name="SavePath">缩略图存放路径（物理路径）</param>
        /// <param name="ThumbnailWidth">需要保存的缩略图宽度（单位：像素）</param>
        /// <param name="ThumbnailHeight">需要保存的缩略图高度（单位：像素）</param>
        /// <param name="CutType">
        /// 裁切方式：
        /// 高度超出时，0-3居顶裁切，4-6居中裁切，其余居下裁切；
        /// 宽度超出时，1、4、7居左裁切，2、5、8居中裁切，其余居右裁切
        ///</param>
        ///<returns>返回true表示截图成功，返回false表示截图失败</returns>
        public static bool CreateThumbnailImage(string SourcePath, string SavePath, int ThumbnailWidth, int ThumbnailHeight, short CutType)
        {
            string extension;
            Image srcImage = null;
            Image desImage = null;
            ImageCodecInfo imageFormat;
            int rectx = 0;
            int recty = 0;

            #region 添加品质控制
            Encoder qualityEncoder = Encoder.Quality;
            EncoderParameters jpgParams = new EncoderParameters(1);
            // The quality value must be a long; this single EncoderParameters slot is passed to
            // every Save below, whether the chosen codec is JPEG, GIF or BMP.
            EncoderParameter jpgParam = new EncoderParameter(qualityEncoder, 90L);
            jpgParams.Param[0] = jpgParam;
            #endregion
            int tempWidth = ThumbnailWidth;
            int tempHeight = ThumbnailHeight;
            Image.GetThumbnailImageAbort imgcallback;
            try
            {
                #region 获取文件类型
                // A path with no extension gives an empty string and falls to the false return; a
                // null path makes ToLower throw, which the catch logs and turns into false.
                // ToLower lets '.JPG' match.
                extension = Path.GetExtension(SourcePath);
                extension = extension.ToLower();
                // '.jpg', '.jpeg' and '.pic' all take the default JPEG encoder.
                if (extension == ".gif" || extension == ".jpg" || extension == ".jpeg" || extension == ".bmp" || extension == ".pic")
                {
                    switch (extension)
                    {
                        case ".gif":
                            imageFormat = GetEncoderInfo("image/gif");
                            break;
                        case ".bmp":
                            imageFormat = GetEncoderInfo("image/bmp");
                            break;
                        default:
                            imageFormat = GetEncoderInfo("image/jpeg");
                            break;
                    }
                }
                else
                    return false;
                #endregion

                #region 计算图像高度和宽度
                srcImage = System.Drawing.Image.FromFile(SourcePath);
                // Decimal division compares aspect ratios without integer truncation. The scaled
                // size covers the target box: the side that fits is kept and the other grows, so
                // at most one side overshoots and is cropped below. A zero width throws
                // DivideByZeroException, which the catch turns into false.
                if ((decimal)srcImage.Height / srcImage.Width > (decimal)tempHeight / tempWidth)
                {
                    // Taller source, target 100x100, source 200x400: tempHeight = 400*100/200 =
                    // 200 while width stays 100, so a vertical crop follows.
                    tempHeight = srcImage.Height * tempWidth / srcImage.Width;
                }
                else if ((decimal)srcImage.Height / srcImage.Width < (decimal)tempHeight / tempWidth)
                {
                    // Wider source, target 100x100, source 400x200: tempWidth = 400*100/200 = 200
                    // while height stays 100, so a horizontal crop follows. Equal ratios skip both
                    // branches and nothing is cropped.
                    tempWidth = srcImage.Width * tempHeight / srcImage.Height;
                }

                // ThumbnailCallback returns false, so scaling is never aborted.
                imgcallback = new System.Drawing.Image.GetThumbnailImageAbort(ThumbnailCallback);
                desImage = srcImage.GetThumbnailImage(tempWidth, tempHeight,
                    imgcallback, System.IntPtr.Zero);
                // 切图处理
                if (tempHeight > ThumbnailHeight)
                {
                    // Only the height overshoots here, since tempWidth still equals
                    // ThumbnailWidth, so x stays at 0.
                    rectx = 0;
                    // Any CutType of 3 or less, negatives included, crops from the top; 4 to 6
                    // from the centre; every other value from the bottom. With tempHeight 200 and
                    // target 100, centre gives recty = 50 and bottom gives 100.
                    if (CutType <= 3) //居顶处理
                    {
                        recty = 0;
                    }
                    else if (CutType == 4 || CutType == 5 || CutType == 6) //居中处理
                    {
                        recty = (tempHeight - ThumbnailHeight) / 2;
                    }
                    else //居下处理
                    {
                        recty = tempHeight - ThumbnailHeight;
                    }
                }
                else if (tempWidth > ThumbnailWidth)
                {
                    recty = 0;
                    // 1, 4 and 7 crop from the left; 2, 5 and 8 from the centre; anything else,
                    // including 0, 3, 6 and 9, from the right. With tempWidth 200 and target 100,
                    // centre gives rectx = 50 and right gives 100.
                    switch (CutType)
                    {
                        case 1:
                        case 4:
                        case 7:
                            rectx = 0;
                            break;
                        case 2:
                        case 5:
                        case 8:
                            rectx = (tempWidth - ThumbnailWidth) / 2;
                            break;
                        default:
                            rectx = tempWidth - ThumbnailWidth;
                            break;
                    }
                }

                // The crop rectangle lies inside the scaled image, since the largest offset plus
                // the target size equals tempWidth or tempHeight.
                if (tempWidth > ThumbnailWidth || tempHeight > ThumbnailHeight)
                {
                    Rectangle rectImage = new Rectangle(rectx, recty, ThumbnailWidth, ThumbnailHeight);
                    System.Drawing.Imaging.PixelFormat format = desImage.PixelFormat;
                    //从源图像中拷贝出指定大小的图片
                    Bitmap Copyimg = new Bitmap(desImage);
                    // Clone with a rectangle is a Bitmap method, hence the Bitmap copy of the
                    // scaled image; the clone takes the scaled image's pixel format, and the copy
                    // is released once the crop exists.
                    Bitmap Cutimg = Copyimg.Clone(rectImage, format);
                    Copyimg.Dispose();
                    //保存图片
                    Cutimg.Save(SavePath, imageFormat, jpgParams);
                    Cutimg.Dispose(); Cutimg = null;
                }
                else
                {
                    // With no overshoot the scaled image already has the target size and is saved
                    // as it is.
                    desImage.Save(SavePath, imageFormat, jpgParams);
                    desImage.Dispose();
                    desImage = null;
                    imgcallback = null;
                }
                return true;
                #endregion

            }
            catch (Exception Err)
            {
                // Any failure, from an unreadable file to a division by zero, is logged with the
                // declaring type and method name and reported as false instead of being thrown.
                MessageLog.WriteLog(Err, MethodInfo.GetCurrentMethod().DeclaringType.ToString() + ":" + MethodInfo.GetCurrentMethod().Name);
                return false;
            }
            finally
            {
                // This runs on every exit, including the early return for an unsupported
                // extension; the images are released so the source file is not held open.
                jpgParams.Dispose();
                jpgParams = null;
                if (desImage != null) desImage.Dispose();
                if (srcImage != null) srcImage.Dispose();
            }
        }

        /// <summary>
        /// 缩略图的回调函数
        /// </summary>
        public static bool ThumbnailCallback()
        {
            // Serves as the delegate GetThumbnailImage requires; returning false means do not
            // abort.
            return false;
        }

        /// <summary>
        /// 按MIME类型获取图片编码器
        /// </summary>
        /// <param name="mimeType">MIME类型</param>
        private static ImageCodecInfo GetEncoderInfo(String mimeType)
        {
            short j;
            // Linear scan over the installed encoders with an exact, case-sensitive MIME match;
            // returns null when none matches.
            ImageCodecInfo[] encoders = ImageCodecInfo.GetImageEncoders();
            for (j = 0; j < encoders.Length; j++)
            {
                if (encoders[j].MimeType.Equals(mimeType))
                {
                    return encoders[j];
                }
            }
            return null;
        }

        /// <summary>
        /// 生成等比例缩放图
        /// </summary>
        /// <param name="SourcePath">原图路径物理路径</param>
        /// <param name="SavePath">缩略图存放路径物理路径</param>
        /// <param name="ThumbnailSize">需要保存的缩略图尺寸</param>
        /// <returns>返回true表示截图成功，返回false表示截图失败</returns>
        public static bool CreateScaleThumbnailImage(string SourcePath, string SavePath, int ThumbnailSize)
        {
            String extension;
            Image srcImage = null;
            Image desImage = null;
            ImageCodecInfo imageFormat;

            #region 添加品质控制
            Encoder qualityEncoder = Encoder.Quality;
            EncoderParameters jpgParams = new EncoderParameters(1);
            EncoderParameter jpgParam = new EncoderParameter(qualityEncoder, 90L);
            jpgParams.Param[0] = jpgParam;
            #endregion

            // Both bounds start at ThumbnailSize, so the result fits inside a square of that side
            // while keeping the aspect ratio.
            int tempWidth = ThumbnailSize;
            int tempHeight = ThumbnailSize;
            Image.GetThumbnailImageAbort imgcallback;
            try
            {
                #region 获取文件类型
                extension = Path.GetExtension(SourcePath);
                extension = extension.ToLower();
                if (extension == ".gif" || extension == ".jpg" || extension == ".jpeg" || extension == ".bmp" || extension == ".pic")
                {
                    switch (extension)
                    {
                        case ".gif":
                            imageFormat = GetEncoderInfo("image/gif");
                            break;
                        case ".bmp":
                            imageFormat = GetEncoderInfo("image/bmp");
                            break;
                        default:
                            imageFormat = GetEncoderInfo("image/jpeg");
                            break;
                    }
                }
                else
                    return false;
                #endregion

                #region 计算图像高度和宽度
                // Backslashes in both paths are rewritten to the platform separator, which changes
                // nothing where that separator is already a backslash.
                srcImage = System.Drawing.Image.FromFile(SourcePath.Replace('\\', System.IO.Path.DirectorySeparatorChar));
                // Unlike CreateThumbnailImage, the overshooting side is shrunk rather than the
                // short side grown, so no crop is ever needed.
                if ((decimal)srcImage.Height / srcImage.Width > (decimal)tempHeight / tempWidth)
                {
                    tempWidth = srcImage.Width * tempHeight / srcImage.Height;
                }
                else if ((decimal)srcImage.Height / srcImage.Width < (decimal)tempHeight / tempWidth)
                {
                    // Source 400x200 with size 100 has ratio 0.5 < 1, so tempHeight = 200*100/400
                    // = 50 and the output is 100x50; a 200x400 source gives 50x100 through the
                    // branch above.
                    tempHeight = srcImage.Height * tempWidth / srcImage.Width;
                }
                imgcallback = new System.Drawing.Image.GetThumbnailImageAbort(ThumbnailCallback);
                desImage = srcImage.GetThumbnailImage(tempWidth, tempHeight,
                     imgcallback, System.IntPtr.Zero);
                //保存图片
                desImage.Save(SavePath.Replace('\\', System.IO.Path.DirectorySeparatorChar), imageFormat, jpgParams);
                // Disposing and nulling here stops the finally block from disposing it again;
                // srcImage is still released there.
                desImage.Dispose();
                desImage = null;
                imgcallback = null;
                return true;
                #endregion
            }
            catch (Exception Err)
            {
                MessageLog.WriteLog(Err, MethodInfo.GetCurrentMethod().DeclaringType.ToString() + ":" + MethodInfo.GetCurrentMethod().Name);
                return false;
            }
            finally
            {
                jpgParams.Dispose();
                jpgParams = null;
                if (desImage != null) desImage.Dispose();
                if (srcImage != null) srcImage.Dispose();
            }
        }
        #endregion
    }

    /// <summary>
    /// 日志处理类
    /// </summary>
    public class MessageLog
    {
        /// <summary>
        /// 记录程序出错日志
        /// </summary>
        /// <param name="Message">失败说明</param>
        /// <param name="MessageSource">出错来源</param>
        public static void WriteLog(string Message,string MessageSource)
        { 
            // Every overload ends here, and the shared error log receives the text and source
            // unchanged.
            CommonLib.CShared.ErrorLog(Message, MessageSource);
        }
        /// <summary>
        /// 记录程序出错日志
        /// </summary>
        /// <param name="ex">错误信息</param>
        /// <param name="MessageSource">出错来源</param>
        public static void WriteLog(Exception ex, string MessageSource)
        {
            // Message and stack trace are joined with no separator between them.
            Components.MessageLog.WriteLog(ex.Message + ex.StackTrace, MessageSource);
        }
        /// <summary>
        /// 记录程序出错日志
        /// </summary>
        /// <param name="ex">错误信息</param>
        /// <param name="MessageSource">出错来源</param>
        /// <param name="Level">错误级别</param>
        public static void WriteLog(Exception ex, string MessageSource, ErrorLevel Level)
        {
            // Level is not used; the entry is the same as the two-argument exception overload
            // writes.
            WriteLog(ex, MessageSource);
        }

        /// <summary>
        /// 记录程序出错日志
        /// </summary>
        /// <param name="Message">失败说明</param>
        /// <param name="MessageSource">出错来源</param>
        /// <param name="Level">错误级别</param>
        public static void WriteLog(string Message, string MessageSource, ErrorLevel Level)
        {
            // Level's string form is appended straight after the message text, with no separator.
            Components.MessageLog.WriteLog(Message + Level, MessageSource);
        }
    }

    /// <summary>
    /// 字符串处理
    /// </summary>
    public class StringUtility
    {
        public static string HtmlPreparation(string text)
        {
            // Script and style blocks are removed whole, contents included, before any other
            // change, and '&nbsp;' becomes a plain space.
            text = StripScript(text);
            text = StripStyle(text);
            text = text.Replace("&nbsp;", " ");
            return text;
        }
        public static string ResultFormat(string text)
        {
            text = StripScript(text);
            text = StripStyle(text);
            // Closing block tags, '<ol>' and any '<br>' form become CRLF so block layout survives
            // as line breaks once the tags are gone.
            text = System.Text.RegularExpressions.Regex.Replace(text, "</div>|</tr>|<ol>|</h>|</p>|</ul>|<br[^>]*?>", "\r\n", ((System.Text.RegularExpressions.RegexOptions.IgnoreCase | System.Text.RegularExpressions.RegexOptions.Compiled) | System.Text.RegularExpressions.RegexOptions.Singleline));
            // Removes remaining tags matched by either alternative; the lazy '.*?' ends each match
            // at the first '>', and Singleline lets a tag span lines.
            text = System.Text.RegularExpressions.Regex.Replace(text, "(<[^a].*?>)|(<[^i][^m].*?>)", "", ((System.Text.RegularExpressions.RegexOptions.IgnoreCase | System.Text.RegularExpressions.RegexOptions.Compiled) | System.Text.RegularExpressions.RegexOptions.Singleline));
            // $1 holds only the last repetition of the group, so a run collapses to its final
            // token: '\r\n\r\n' becomes '\r\n' and '\r\n\t\t' becomes '\t'.
            text = System.Text.RegularExpressions.Regex.Replace(text, "((\r\n)|\t)+", "$1");
            // Collapses blank lines, including lines holding only tabs, into one CRLF.
            text = System.Text.RegularExpressions.Regex.Replace(text, @"(\r\n\t*(\r\n))+", "\r\n");
            // The character class also contains '|', so runs of tabs, spaces and pipe characters
            // all become one tab before the edges are trimmed.
            text = System.Text.RegularExpressions.Regex.Replace(text, @"[\t| ]+", "\t", System.Text.RegularExpressions.RegexOptions.Compiled).Trim();
            // With Multiline, ^ and $ match at each line, so a tag fragment at a line start up to
            // its first '>', or an unclosed '<' at a line end, is dropped.
            text = System.Text.RegularExpressions.Regex.Replace(text, @"^[^>]*>", "", ((System.Text.RegularExpressions.RegexOptions.IgnoreCase | System.Text.RegularExpressions.RegexOptions.Multiline)));
            text = System.Text.RegularExpressions.Regex.Replace(text, @"<[^>]*$", "", ((System.Text.RegularExpressions.RegexOptions.IgnoreCase | System.Text.RegularExpressions.RegexOptions.Multiline)));
            return text.Trim();
        }
        public static string StripScript(string text)
        {
            // Singleline already lets '.' match newlines; the lazy quantifier ends each match at
            // the first closing tag, so two script blocks are removed separately and the text
            // between them is kept.
            System.Text.RegularExpressions.Regex regex = new System.Text.RegularExpressions.Regex(@"<script[^>]*>((.|\n)*?)</script>", ((System.Text.RegularExpressions.RegexOptions.IgnoreCase | System.Text.RegularExpressions.RegexOptions.Singleline)));
            return regex.Replace(text, "");
        }
        public static string StripStyle(string text)
        {
            // Without Singleline, '.' excludes only '\n', which the (.|\n) alternative covers, so
            // blocks spanning lines are still removed.
            System.Text.RegularExpressions.Regex regStyle = new System.Text.RegularExpressions.Regex("<style[^>]*>((.|\n)*?)</style>", ((System.Text.RegularExpressions.RegexOptions.IgnoreCase)));
            return regStyle.Replace(text, "");
        }
        public static string FilterCode(string text)
        {
            // Each entry is removed with a plain, case-sensitive Replace in array order; repeated
            // entries find nothing left on their second pass, and a null text throws.
            string[] codeArray = { "!", "}", "{", "]", "[", "(", ")", "|", "\\", "/", "?", ".", ",", "+", "-", "=", "'", "*", "&", "^", "%", "$", "#", "@", "~", "“", "”", "_", "）", "（", "*", "—", "…", "￥", "#", "·", "！", "？", "》", "《", "＊", "～", "·", "＃", "￥", "％", "…", "—", "＊", "（", "）", "｛", "｝", "｜", "、", "］", "［", "‘", "；", "／", "。", "，", "《", "》", "？", "：", "“", "&nbsp;" };
            foreach (string code in codeArray)
            {
                text = text.Replace(code, "");
            }
            return text;
        }
        public static string StopWord(string inString, string[] StopWords)
        {
            try
            {
                // A null string or a null stop-word array throws inside the try, so the failure is
                // logged and an empty string returned.
                inString = FilterCode(inString);
                foreach (string stopWord in StopWords)
                {
                    // Empty entries are skipped because String.Replace throws on an empty search
                    // string; removal is sequential, so a later stop word can match text joined by
                    // an earlier removal.
                    if (!String.IsNullOrEmpty(stopWord))
                        inString = inString.Replace(stopWord, "");
                }
                return inString;
            }
            catch (Exception Err)
            {
                MessageLog.WriteLog(Err, MethodInfo.GetCurrentMethod().DeclaringType.ToString() + ":" + MethodInfo.GetCurrentMethod().Name);
                return "";
            }
        }
    }

    /// <summary>
    /// Writes any serializable object with BinaryFormatter and reads back only a
    /// Dictionary&lt;string, string&gt;, with the binder rejecting every other type named in the
    /// stream.
    /// </summary>
    public class SerializerHelper
    {
        /// <summary>
        /// 从二进制文件反序列化数据
        /// </summary>
        public static void ReadFileLogFromByte(string ByteFileLogName, ref Dictionary<string,string> objType)
        {
            // The binder is set before Deserialize because it is consulted for each type name the
            // stream contains.
            System.Runtime.Serialization.IFormatter formatter = new System.Runtime.Serialization.Formatters.Binary.BinaryFormatter();
            formatter.Binder = new DictionaryBinder();
            // Opened read-only with FileShare.Read; a missing file raises FileNotFoundException to
            // the caller, as this method has no catch.
            using (System.IO.Stream STRead = new System.IO.FileStream(ByteFileLogName,
            System.IO.FileMode.Open, System.IO.FileAccess.Read, System.IO.FileShare.Read))
            {
                // The deserialized dictionary replaces the caller's reference through ref; nothing
                // is merged into the old instance.
                objType = (Dictionary<string, string>)formatter.Deserialize(STRead);
            }
        }

        /// <summary>
        /// 将数据序列化为二进制文件
        /// </summary>
        public static void SaveFileLogToByte(string ByteFileLogName, object objType)
        {
            // FileMode.Create overwrites an existing file; writing uses no binder, so any
            // serializable object is accepted, but ReadFileLogFromByte loads back only string
            // dictionaries.
            using (FileStream fs = new FileStream(ByteFileLogName, FileMode.Create))
            {
                System.Runtime.Serialization.Formatters.Binary.BinaryFormatter bf = new System.Runtime.Serialization.Formatters.Binary.BinaryFormatter();
                bf.Serialize(fs, objType);
            }
        }

        /// <summary>
        /// 仅允许反序列化字符串字典所需的类型
        /// </summary>
        private sealed class DictionaryBinder : System.Runtime.Serialization.SerializationBinder
        {
            /// <summary>
            /// Besides the dictionary, its entry types and string, the list holds the runtime type
            /// of the default string comparer, which a dictionary serializes along with its
            /// entries.
            /// </summary>
            private static readonly Type[] AllowedTypes =
            {
                typeof(Dictionary<string, string>),
                typeof(KeyValuePair<string, string>),
                typeof(KeyValuePair<string, string>[]),
                typeof(string),
                EqualityComparer<string>.Default.GetType()
            };

            public override Type BindToType(string assemblyName, string typeName)
            {
                // throwOnError false makes an unknown name yield null instead of throwing, so
                // unresolved and disallowed names both reach the SerializationException below;
                // membership is an exact Type match, so derived types are rejected.
                Type type = Type.GetType(typeName + ", " + assemblyName, false);
                if (type != null && Array.IndexOf(AllowedTypes, type) >= 0)
                {
                    return type;
                }
                throw new System.Runtime.Serialization.SerializationException("不允许反序列化类型：" + typeName);
            }
        }
    }
}
