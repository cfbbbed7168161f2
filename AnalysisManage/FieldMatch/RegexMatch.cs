/*
 * Field matcher that uses the configured Parameters directly as its regex. The pattern must define
 * the named group "value", and Match runs MatchValue and then ResultProcessor.
 */
using Entity.Config;
using System.Text.RegularExpressions;

namespace AnalysisManage.FieldMatch
{
    public class RegexMatch:FieldMatch
    {

        public RegexMatch(TextFieldBase TextField)
            : base(TextField)
        {
        }

        public override bool Match(ref string Html, ref object Result)
        {
            MatchValue(ref Html);
            return ResultProcessor(ref Result);
        }

        public override string GetPattern()
        {
            return _TextField.Parameters;

        }
    }
}
