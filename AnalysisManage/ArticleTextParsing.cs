/*
 * Concrete TextParsing with no members of its own, created from configuration by class name.
 */
using Components;
using SECaching.Pool;
using Entity.Config;
using Entity;
using Entity.Enum;

namespace AnalysisManage
{
    public class ArticleTextParsing : TextParsing
    {
    }
}
