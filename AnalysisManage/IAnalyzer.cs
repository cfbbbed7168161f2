/*
 * Declares a single analysis call over a URL and its domain configuration.
 */
using Components;
using Entity;
using Entity.Config;

namespace AnalysisManage
{
    public interface IAnalyzer
    {
        bool Analyzing(UrlBase urlBase, DomainConfigBase DomainConfig);
    }
}
