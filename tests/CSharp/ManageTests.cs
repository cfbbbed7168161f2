using System.Collections.Generic;
using System.Linq;
using System.Threading;
using Entity;
using Entity.Config;
using Xunit;

public class ManageTests
{
    public ManageTests() { TestConfig.Prepare(); }

    // A service with two sites and two workers per site; one worker fails.
    class TwoSiteManage : ServiceManage.Manage
    {
        public Queue<string> Sites = new Queue<string>(new[] { "site1.test", "site2.test" });
        public List<string> Ended = new List<string>();
        public int Runs;
        public TwoSiteManage() { DomainThreadNum = 2; ThreadNumPreDomain = 2; }
        public override void StatusReset() { }
        public override void ManageMain() { StartThreadPool(); }
        public override void ResultAdd(string DomainName) { lock (Ended) Ended.Add(DomainName); }
        public override void DomainLog(string Domain, string TimeType) { }
        public override object StartDomainThread(object obj)
        {
            if (Interlocked.Increment(ref Runs) == 1) throw new System.Exception("worker failed");
            return true;
        }
        public override DomainBase DomainLoad()
        {
            lock (Sites)
            {
                if (Sites.Count == 0) return null;
                DomainBase d = new DomainBase();
                d.DomainName = Sites.Dequeue();
                return d;
            }
        }
    }

    // Every site's workers run, a failed worker still ends its site, and closing waits for all sites.
    [Fact]
    public void QueuedSitesRunToCompletion()
    {
        foreach (string site in new[] { "site1.test", "site2.test" })
        {
            DomainConfigBase c = new DomainConfigBase();
            c.Domain = site;
            new BLL.DomainConfig().Write(c, site);
        }
        TwoSiteManage manage = new TwoSiteManage();
        manage.ManageMain();
        manage.CloseThreadPool();
        Assert.Equal(4, manage.Runs);
        Assert.Equal(new[] { "site1.test", "site2.test" }, manage.Ended.ToArray().OrderBy(s => s));
    }
}
