/*
 * Field matcher that captures the text between BeginTag and EndTag and substitutes it into the
 * Parameters template at "$<value>".
 */
using System;
using Entity.Config;
using System.Text.RegularExpressions;

namespace AnalysisManage.FieldMatch
{
    public class ReplaceMatch:FieldMatch
    {
        #region FieldMatch 成员

        public ReplaceMatch(TextFieldBase TextField)
            : base(TextField)
        {
        }

        public override bool Match(ref string Html, ref object Result)
        {
            MatchValue(ref Html);
            if (!string.IsNullOrEmpty(_Result))
            {
                _Result = _TextField.Parameters.Replace("$<value>", _Result);
            }
            else
            {
                // Unlike the base rule, an empty capture fails here even for nullable fields.
                return false;
            }
            return ResultProcessor(ref Result);
        }

        public override string GetPattern()
        {
            if (!string.IsNullOrEmpty(_TextField.BeginTag) && !string.IsNullOrEmpty(_TextField.EndTag))
            {
                // The tags are inserted as regex text, so any metacharacters in them act as regex.
                // For example, "<h1>" and "</h1>" on "<h1>News</h1>", with Parameters "Title:
                // $<value>", give "Title: News".
                return  _TextField.BeginTag + "(?<value>.*?)" + _TextField.EndTag;
            }
            else if (!string.IsNullOrEmpty(_TextField.BeginTag) && string.IsNullOrEmpty(_TextField.EndTag))
            {
                return _TextField.BeginTag;
            }
            return "";
        }

        #endregion
    }
}
