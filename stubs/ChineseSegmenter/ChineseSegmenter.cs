// Stands in for the Chinese segmenter Lucene.Net.Analysis.Chinese, which no registry serves:
// ParagraphProcess writes the text as space-separated words found by Lucene.Net.Analysis.SmartCn,
// and ChineseSpaceAnalyzer splits on those spaces.
extern alias L48;
using System.IO;
using System.Text;
using HMMChineseTokenizer = L48::Lucene.Net.Analysis.Cn.Smart.HMMChineseTokenizer;
using IOffsetAttribute = L48::Lucene.Net.Analysis.TokenAttributes.IOffsetAttribute;

namespace Lucene.Net.Analysis.Chinese
{
    public class ChineseSpaceAnalyzer : Analyzer
    {
        protected override bool IsTokenChar(int c) { return c != ' '; }
    }
}

namespace Lucene.Net.Analysis.Chinese.Paragraph
{
    public interface IParagraph
    {
        string ParagraphProcess(string text);
    }

    /// <summary>One segmenter for all callers; each call uses its own tokenizer, so threads may share it.</summary>
    public class SingletonParagraph : IParagraph
    {
        private static readonly IParagraph paragraph = new SingletonParagraph();
        public static IParagraph Paragraph { get { return paragraph; } }

        /// <summary>The words keep their original text; what the tokenizer skips (punctuation) stays as words of its own.</summary>
        public string ParagraphProcess(string text)
        {
            StringBuilder words = new StringBuilder();
            using (HMMChineseTokenizer tokenizer = new HMMChineseTokenizer(new StringReader(text)))
            {
                IOffsetAttribute offset = tokenizer.AddAttribute<IOffsetAttribute>();
                tokenizer.Reset();
                int end = 0;
                while (tokenizer.IncrementToken())
                {
                    Append(words, text.Substring(end, offset.StartOffset - end));
                    Append(words, text.Substring(offset.StartOffset, offset.EndOffset - offset.StartOffset));
                    end = offset.EndOffset;
                }
                tokenizer.End();
                Append(words, text.Substring(end));
            }
            return words.ToString();
        }

        private static void Append(StringBuilder words, string part)
        {
            part = part.Trim();
            if (part.Length == 0) { return; }
            if (words.Length > 0) { words.Append(' '); }
            words.Append(part);
        }
    }
}
