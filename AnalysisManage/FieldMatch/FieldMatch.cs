/*
 * Base for field extractors that pull one value out of page HTML. A subclass supplies GetPattern
 * and Match. MatchValue applies the pattern, takes the named group "value", strips tags, formats
 * the text and trims it into _Result. ResultProcessor then turns _Result into the caller's output
 * and accepts an empty value only for nullable fields. Because the two methods share _Result,
 * MatchValue has to run before ResultProcessor on the same instance.
 */
using System;
using Components;
using Entity.Config;
using System.Text.RegularExpressions;

namespace AnalysisManage.FieldMatch
{
    public abstract class FieldMatch
    {
        public TextFieldBase _TextField;
        /// <summary>
        /// Holds the output of the most recent MatchValue call; each new call overwrites it.
        /// </summary>
        public string _Result;
        public FieldMatch(TextFieldBase TextField)
        {
            this._TextField = TextField;
        }

        /// <summary>
        /// 匹配
        /// </summary>
        /// <param name="Html"></param>
        /// <param name="Result"></param>
        /// <returns></returns>
        public abstract bool Match(ref string Html, ref object Result);


        /// <summary>
        /// 结果处理
        /// </summary>
        /// <param name="Result"></param>
        /// <returns></returns>
        public virtual bool ResultProcessor(ref object Result)
        {
            // For example, _Result "Hi" sets Result to "Hi" and returns true.
            if (!string.IsNullOrEmpty(_Result))
            {
                Result = _Result;
                return true;
            }
            else
            {
                // With an empty value, a non-nullable field fails. A nullable field succeeds and
                // leaves Result as the caller passed it.
                if (!_TextField.Field.IsNull)
                {
                    return false;
                }
                else
                {
                    return true;
                }
            }         
        }

        /// <summary>
        /// 匹配
        /// </summary>
        /// <param name="Html">网页层</param>
        public virtual void MatchValue(ref string Html)
        {
            // Cleared first, so an empty pattern, a failed match or an exception never leaves the
            // previous field's value behind.
            _Result = string.Empty;
            try
            {
                string Parameter = GetPattern();
                if (string.IsNullOrEmpty(Parameter))
                {
                    return;
                }
                // Singleline lets "." cross line breaks, so a value can span several lines of
                // HTML.
                Match regMatch = Regex.Match(Html, Parameter, RegexOptions.Compiled | RegexOptions.Singleline);
                if (regMatch.Success)
                {
                    // For example, pattern "<b>(?<value>.*?)</b>" on "<b><i>Hi</i> </b>" captures
                    // "<i>Hi</i> ", and tag stripping and trimming leave "Hi". A pattern without a
                    // "value" group yields an empty string.
                    _Result = regMatch.Groups["value"].Value;
                    _Result = Regex.Replace(_Result, "<.*?>", "");
                    _Result = StringUtility.ResultFormat(_Result);
                    _Result = _Result.Trim();
                }
            }
            catch (Exception ex)
            {
                // After an exception, _Result keeps whatever had been assigned before the throw.
                Components.MessageLog.WriteLog(ex, System.Reflection.MethodBase.GetCurrentMethod().DeclaringType.ToString() + ":" + System.Reflection.MethodBase.GetCurrentMethod().Name);
            }    
        }

        public abstract string GetPattern();
    }
}
