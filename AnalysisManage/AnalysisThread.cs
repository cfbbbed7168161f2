/*
 * Per-domain analysis worker driven by the ServiceManage.Thread base. The constructor loads the
 * domain record, and UrlLoad fetches the batch of URLs waiting for analysis. Task walks that
 * batch: for each URL it locates the downloaded file, picks an analyzer by file type, optionally
 * deletes the file after success, and pauses between URLs. TaskEnd reports the whole batch back
 * with the status each URL now carries, and ResultSave flushes new URLs and results.
 */
using System;
using System.Collections.Generic;
using ServiceManage;
using SECaching.Pool;
using Entity.Config;
using Entity;
using SECaching.ConfigCaching;
using BLL;
using System.Threading;
using Entity.Enum;

namespace AnalysisManage
{
    class AnalysisThread : ServiceManage.Thread
    {

        /// <summary>
        /// 分析深度
        /// </summary>
        int AnalysDepth;

        public AnalysisThread(DomainConfigBase Config)
            : base(Config)
        {
            // Loads the domain record named in the thread's configuration into the base class's
            // domain object.
            opDomain.Load(_DomainConfigBase.Domain);
            AnalysDepth = ComponentCaching.AnalysDepth; 
        }

        /// <summary>
        /// 服务状态
        /// </summary>
        /// <returns></returns>
        public override bool ServiceStatus()
        {
            return ComponentCaching.AnalysisServiceStatus;
        }


        /// <summary>
        /// 加载URL
        /// </summary>
        /// <returns></returns>
        public override bool UrlLoad()
        {
            // Both a null and an empty list return false, signalling that there is no work for
            // this domain.
            urlList = opUrl.GetAnalysisList(_DomainConfigBase.Domain);
            if (urlList == null)
            {
                return false;
            }
            if (urlList.Count == 0)
            {
                return false;
            }
            return true;
        }

        public override void TaskEnd()
        {
            // The whole list is reported, including the Type values changed by analyzers during
            // Task.
            opUrl.URLAnalysEnd(urlList);
        }

        /// <summary>
        /// 结果保存
        /// </summary>
        public override void ResultSave(bool MustSave)
        {
            // MustSave is passed unchanged to both the URL insert and the result flush.
            Url.NewUrlInsert(_DomainConfigBase.Domain,MustSave);
            Result.ResultAdd(MustSave);
        }

        /// <summary>
        /// 磁盘空间检测
        /// </summary>
        /// <returns></returns>
        public override bool DiskCheck()
        {
            // Always returns true, so the disk-space check never blocks analysis.
            return true;
        }

        /// <summary>
        /// 任务执行
        /// </summary>
        public override void Task()
        {
            try
            {

                string sourcePath = "";
                IAnalyzer ia;
                foreach (UrlBase urlBase in urlList)
                {
                    // Checked before each URL, so stopping the service ends the batch partway
                    // through. The current URL is removed before returning, so TaskEnd does not
                    // report it, and returning at once avoids enumerating the modified list.
                    if (!ServiceStatus())
                    {
                        urlList.Remove(urlBase);
                        return;
                    }
                    // No separator is added after DownLoadSavePath, so the configured path has to
                    // end with one.
                    sourcePath = ComponentCaching.DownLoadSavePath + urlBase.Domain + "\\" + urlBase.FileType + "\\" + urlBase.SavePath;
                    if (!System.IO.File.Exists(sourcePath))
                    {
                        urlBase.Type = (byte)URLStatus.Worth;//改变url状态为"文件不存在"
                        continue;
                    }
                    // GetAnalyzer returns null for an unconfigured type; that URL is skipped and the
                    // batch goes on.
                    ia = AnalyseFactory.GetAnalyzer(urlBase.FileType);
                    if (ia != null && ia.Analyzing(urlBase, _DomainConfigBase))
                    {
                        // The source is deleted only after a successful analysis. File.Delete does
                        // not throw if the analyzer already removed the file, as PhotoAnalyzer
                        // does.
                        if (ComponentCaching.IsDeleteFile)
                        {
                            System.IO.File.Delete(sourcePath);
                        }
                    }
                    // The pause follows every analyzed URL, successful or not. URLs with a missing
                    // file skip it through the continue above.
                    System.Threading.Thread.Sleep(ComponentCaching.AnalysisSleep);
                }
            }
            catch (Exception ex)
            {
                // An exception ends the rest of the batch. URLs not yet reached keep their loaded
                // status.
                Components.MessageLog.WriteLog(ex, System.Reflection.MethodBase.GetCurrentMethod().DeclaringType.ToString() + ":" + System.Reflection.MethodBase.GetCurrentMethod().Name);
            }
        }
    }
}
