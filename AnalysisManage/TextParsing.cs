/*
 * Extracts structured records from a page according to a TextParsingBase made of field groups.
 * ParsingText walks the groups in order. In a configuration with more than one group, a primary
 * group first turns its associate fields into child page URLs; then each group can fill one row in
 * the result table named after the parsing type. Child pages carry this page's GUID and the
 * parsing type name, so when they are analysed their non-primary groups run and their rows link
 * back through ParentGuid. Fields can also queue file downloads. The caller sets _UrlBase and
 * _Html before ParsingText.
 */
using System;
using Components;
using System.Text.RegularExpressions;
using System.Data;
using SECaching.Pool;
using Entity.Config;
using System.Reflection;
using Entity;
using Entity.Enum;

namespace AnalysisManage
{
    public abstract class TextParsing
    {
        public UrlBase _UrlBase;
        public string _Html;
        /// <summary>
        /// Scratch row for the group being analysed, replaced for each group.
        /// </summary>
        private DataRow row ;

        public TextParsing()
        {
        }

        public bool ParsingText(TextParsingBase textParsingBase)
        {
            try
            {
                // With a single group, even a primary group spawns no children and its row does
                // not get status 5.
                int GroupNumber = textParsingBase.FieldGroups.Count;
                foreach (FieldGroupBase fieldGroupBase in textParsingBase.FieldGroups)
                {
                    if (fieldGroupBase.IsPrimary && GroupNumber >1)
                    {
                        AssociateFieldAnalyse(fieldGroupBase, textParsingBase.Name);
                    }
                    // Every group is analysed, the primary one after its associate fields.
                    GroupFieldAnalyse(fieldGroupBase, textParsingBase);
                }
                // Returns true even when groups fail; group failures show only in _UrlBase.Type
                // and the log.
                return true;
            }
            catch (Exception ex)
            {
                MessageLog.WriteLog(ex, MethodBase.GetCurrentMethod().DeclaringType.ToString() + ":" + MethodBase.GetCurrentMethod().Name);
                return false;
            }
           
        }

        /// <summary>
        /// 关联字段匹配
        /// </summary>
        /// <param name="DefaultGroup">默认组</param>
        private void AssociateFieldAnalyse(FieldGroupBase DefaultGroup,string ParsingTypeName)
        {
            try
            {
                AnalysisManage.FieldMatch.FieldMatch fieldMatch;
                UrlBase childUrl;
                object objColumn;
                string Url;
                string Domain;
                string guid;
                foreach (TextFieldBase textField in DefaultGroup.AssociateFields)
                {
                    fieldMatch = Factory.CreateFieldMatch(textField.MatchMode, textField);
                    objColumn = null;
                    // The matched value of each associate field is treated as a URL to a child
                    // page.
                    if (fieldMatch.Match(ref _Html, ref objColumn))
                    {
                        Url = Convert.ToString(objColumn);
                        if (!string.IsNullOrEmpty(Url))
                        {
                            Domain = string.Empty;
                            // Resolves the value against the page URL. Values containing "#", "@"
                            // or "mailto:" come back empty and are skipped.
                            UrlParsing.GetPath(_UrlBase.Url, ref Url, ref Domain);
                            if (!string.IsNullOrEmpty(Url) && !string.IsNullOrEmpty(Domain))
                            {
                                guid = System.Guid.NewGuid().ToString();
                                // The child is an "html" URL in the same domain, records this page
                                // as its parent, and carries this page's GUID and the parsing type
                                // name for its own text parsing.
                                childUrl = new UrlBase(_UrlBase.Domain, Url, guid, "html", 1, "", _UrlBase.Url, _UrlBase.Title, _UrlBase.UrlID, UrlParsing.GetSavePath(new System.Uri(Url), guid), "", _UrlBase.Guid,ParsingTypeName);
                                UrlPoolCaching.UrlAdd(_UrlBase.Domain, childUrl);
                            }                            
                        }
                    }
                }

            }
            catch (Exception ex)
            {
                MessageLog.WriteLog(ex, MethodBase.GetCurrentMethod().DeclaringType.ToString() + ":" + MethodBase.GetCurrentMethod().Name);
                return;
            }
        }

        /// <summary>
        /// 字段匹配
        /// </summary>
        /// <param name="fieldGroupBase">组字段</param>
        /// <param name="textParsingBase">页面类型</param>
        private void GroupFieldAnalyse(FieldGroupBase fieldGroupBase, TextParsingBase textParsingBase)
        {
            try
            {

                AnalysisManage.FieldMatch.FieldMatch fieldMatch;
                // A URL rejected by the group's filter produces no row and leaves Type unchanged.
                if (UrlFilterCheck(fieldGroupBase, _UrlBase.Url))
                {
                    if (!fieldGroupBase.IsPrimary && string.IsNullOrEmpty(_UrlBase.ParentGuid))//如果不是组解析，并且该解析并非子解析
                    {
                        return;
                    }
                    bool success = false;
                    int Status = 0;
                    // Each group writes to the result table named after the parsing type, not
                    // after the group.
                    row = ParsingResultCache.GetRow(textParsingBase.Name);
                    row["Guid"] = _UrlBase.Guid;
                    row["SourceUrl"] = _UrlBase.Url;
                    // ParentGuid is written only when this page was spawned by the same parsing
                    // type.
                    if (!string.IsNullOrEmpty(_UrlBase.ParentGuid)&&_UrlBase.ParentParsingType==textParsingBase.Name)
                    {
                        row["ParentGuid"] = _UrlBase.ParentGuid;
                        Status = 0;
                    }   
                    // Status 5 marks the primary row of a multi-group parse; status 2 marks a row
                    // that has a field to match to a catalog (auto-match reads 2); otherwise 0.
                    if (fieldGroupBase.IsPrimary&&textParsingBase.FieldGroups.Count>1)
                    {
                        Status = 5;
                    }
                    // Type stays Faile when the row is stored and becomes Noworth on failure. Each
                    // later group overwrites the value set by the earlier ones.
                    _UrlBase.Type = (byte)URLStatus.Faile;
                    foreach (TextFieldBase textField in fieldGroupBase.TextFields)
                    {
                        fieldMatch = Factory.CreateFieldMatch(textField.MatchMode, textField);
                        object value = null;
                        // The first field that fails stops the group, and the row is not stored.
                        success = fieldMatch.Match(ref _Html, ref value);
                        if (!success)
                        {
                            break;
                        }
                        string objColumn;
                        // A null value comes from a nullable field that matched nothing and is
                        // stored as an empty string.
                        if (value == null)
                        {
                            objColumn = "";
                        }
                        else
                        {
                            objColumn = value.ToString();
                        }
                        // Only raises 0 to 2, so the 5 set for a primary row is kept.
                        if (Status == 0 && !string.IsNullOrEmpty(textField.Field.MatchCatalog) && textField.Field.MatchCatalog != "无")
                        {
                            Status = 2;
                        }
                        // IsFilePath has the form "flag:fileType". "0:" stores the text; "1:jpg",
                        // for example, queues a download of type jpg. With any other flag the
                        // column is left unset.
                        if (textField.Field.IsFilePath != "0:")
                        {
                            string[] FilePathInfo = textField.Field.IsFilePath.Split(":".ToCharArray());
                            if (FilePathInfo[0] == "1")
                            {
                                string Domain = string.Empty;
                                UrlParsing.GetPath(_UrlBase.Url, ref objColumn, ref Domain);
                                if (!string.IsNullOrEmpty(objColumn)&&!string.IsNullOrEmpty(Domain))
                                {
                                    string SavePath = CreatePath();
                                    // For example, a CreatePath of "…\14\315" and an image URL
                                    // ending in ".jpg" give "…\14\315\<page GUID>.jpg".
                                    SavePath += "\\" + _UrlBase.Guid + System.IO.Path.GetExtension(objColumn);
                                    // The download gets its own GUID but is saved under the page's
                                    // GUID and linked to the page as its parent.
                                    UrlBase fileUrl = new UrlBase(_UrlBase.Domain, objColumn, System.Guid.NewGuid().ToString(), FilePathInfo[1], 1, "", _UrlBase.Url, _UrlBase.Title, _UrlBase.UrlID, SavePath, _UrlBase.Title, _UrlBase.Guid, textParsingBase.Name);
                                    UrlPoolCaching.UrlAdd(_UrlBase.Domain, fileUrl);
                                    // The row stores the local save path, not the remote URL.
                                    row[textField.Field.Name] = SavePath;
                                }
                                else if (!textField.Field.IsNull)
                                {
                                    success = false;
                                }
                            }
                        }
                        else
                        {
                            row[textField.Field.Name] = objColumn;
                        }
                    }
                    // Status is written even when the row is then discarded.
                    row["Status"] = Status;
                    if (success)
                    {
                        ParsingResultCache.ResultAdd(row, textParsingBase.Name);
                    }
                    else
                    {
                        _UrlBase.Type = (byte)URLStatus.Noworth;
                    }
                }
            }
            catch (Exception ex)
            {
                MessageLog.WriteLog(ex, MethodBase.GetCurrentMethod().DeclaringType.ToString() + ":" + MethodBase.GetCurrentMethod().Name);
            }
        }

        /// <summary>
        /// Url过滤检测
        /// </summary>
        /// <param name="FieldGroup">字段组</param>
        /// <param name="Url">Url</param>
        private bool UrlFilterCheck(FieldGroupBase FieldGroup, string Url)
        {
            // A null filter accepts every URL, while an empty list accepts none. The patterns are
            // matched case-sensitively, and the first match accepts.
            if (FieldGroup.UrlFilter != null)
            {
                bool Result = false;
                Regex checkReg;
                foreach (string PreRule in FieldGroup.UrlFilter)
                {
                    checkReg = new Regex(PreRule);
                    if (checkReg.Match(Url).Success)
                    {
                        Result = true;
                        break;
                    }
                }
                return Result;
            }
            return true;
        }

        /// <summary>
        /// 创建路径
        /// </summary>
        /// <returns></returns>
        public static string CreatePath()
        {
            try
            {
                System.DateTime DateTimeNow = System.DateTime.Now;
                // The date part follows the current culture's short date format, and only "-"
                // separators become folders. For example, hour 14, minute 5, second 10 and
                // millisecond 300 give "\14\315"; the last segment is a sum, not a unique stamp.
                return DateTimeNow.ToShortDateString().Replace("-", "\\") + "\\" + DateTimeNow.Hour + "\\" + (DateTimeNow.Minute + DateTimeNow.Second + DateTimeNow.Millisecond);
            }
            catch (Exception ex)
            {
                MessageLog.WriteLog(ex, MethodBase.GetCurrentMethod().DeclaringType.ToString() + ":" + MethodBase.GetCurrentMethod().Name);
                return "";
            }
        }
    }
}
