/*
 * Matches a field's value as the text between its begin and end tags, using a regex pattern built
 * from those tags.
 */
using Components;
using Entity.Config;

namespace AnalysisManage.FieldMatch
{
    public class GeneralMatch : FieldMatch
    {
        public GeneralMatch(TextFieldBase TextField)
            : base(TextField)
        { }

        public override bool Match(ref string Html, ref object Result)
        {
            MatchValue(ref Html);
            return ResultProcessor(ref Result);
        }

        public override string GetPattern()
        {
            if (!string.IsNullOrEmpty(_TextField.BeginTag) && !string.IsNullOrEmpty(_TextField.EndTag))
            {
                // The lazy .*? stops at the first end tag, so begin A and end B over AxBcB capture
                // x.
                return _TextField.BeginTag + "(?<value>.*?)" + _TextField.EndTag;
            }
            else
            {
                return string.Empty;
            }
        }
    }
}
