/*
 * Runs four services until asked to stop, giving each its own timed loop thread, and blocks Main
 * on the shared static stop event. Any of the watcher threads sets that event; this both wakes
 * Main and ends every loop at its next wait. Shutdown runs in order: stop the services, join the
 * loops, and only then close the two thread pools.
 */
using System;
using System.Threading;
using Components;
using SECaching.ConfigCaching;
using Mono.Unix;
using Mono.Unix.Native;

namespace ServicesHost
{
    /// <summary>
    /// 服务宿主：启动下载、解析、索引、自动匹配服务，按组件配置的时间间隔检查线程，收到停止信号后关闭服务
    /// </summary>
    class Program
    {
        static readonly ManualResetEvent stop = new ManualResetEvent(false);

        static void Main()
        {
            SpiderManage.DownloadMain spider = new SpiderManage.DownloadMain();
            AnalysisManage.AnalysisMain analysis = new AnalysisManage.AnalysisMain();
            IndexManage.IndexMain index = new IndexManage.IndexMain();
            AutoMatchManage.AutoMatchMain autoMatch = new AutoMatchManage.AutoMatchMain();
            spider.ManageMain();
            analysis.ManageMain();
            // 下载、解析服务按间隔补充域名线程；索引、自动匹配的ManageMain会阻塞，各在自己的线程上按间隔重复运行
            Thread[] loops = {
                Every(Convert.ToInt32(ComponentCaching.SpiderTimer), spider.ThreadStatusTest),
                Every((int)ComponentCaching.AnalyseTimer, analysis.ThreadStatusTest),
                Every(ComponentCaching.IndexTimer, index.ManageMain),
                Every(ComponentCaching.AutoMatchTimer, autoMatch.ManageMain) };
            UnixSignal[] signals = { new UnixSignal(Signum.SIGINT), new UnixSignal(Signum.SIGTERM) };
            // A SIGINT or SIGTERM sets the stop event instead of ending the process at once.
            new Thread(delegate() { UnixSignal.WaitAny(signals); stop.Set(); }) { IsBackground = true }.Start();
            // End of console input also stops the host. When input is redirected this watcher is
            // skipped, so an empty stdin cannot stop it right away.
            if (!Console.IsInputRedirected)
                new Thread(delegate() { while (Console.ReadLine() != null) { } stop.Set(); }) { IsBackground = true }.Start();
            Console.WriteLine("services started");
            stop.WaitOne();
            if (ComponentCaching.SpiderServiceStatus) ComponentCaching.StopSpideServicer();
            if (ComponentCaching.AnalysisServiceStatus) ComponentCaching.StopAnalysisService();
            if (ComponentCaching.IndexServiceStatus) index.Stop();
            autoMatch.Stop();
            // Any job still running is waited for, so the pools below close only after every
            // ThreadStatusTest call has returned.
            foreach (Thread loop in loops) loop.Join();
            spider.CloseThreadPool();
            analysis.CloseThreadPool();
            Console.WriteLine("services stopped");
        }

        static Thread Every(int Interval, ThreadStart Job)
        {
            Thread thread = new Thread(delegate()
            {
                // WaitOne returns true as soon as stop is set. With Interval 5000, the job runs at
                // about 5 s, 10 s and so on, plus its own run time, and the loop exits at the
                // first wait after stop.
                while (!stop.WaitOne(Interval))
                {
                    // A throwing job is logged under its method name, and its loop carries on.
                    try { Job(); }
                    catch (Exception ex) { MessageLog.WriteLog(ex, "ServicesHost:" + Job.Method.Name); }
                }
            });
            // Unlike the watchers, these threads are not background threads, so they keep the
            // process alive until they are joined.
            thread.Start();
            return thread;
        }
    }
}
