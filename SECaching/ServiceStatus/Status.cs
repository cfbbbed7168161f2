/*
 * Keeps service on/off flags in the runtime cache under the service name plus "Status". GetStatus
 * creates a missing flag as true, and StopService writes false only when the flag already exists,
 * so stopping a service that was never read leaves it reading true.
 */
namespace SECaching.ServiceStatus
{
    internal class Status
    {
        /// <summary>
        /// 判断服务是否启动
        /// </summary>
        /// <param name="ServiceName"></param>
        /// <returns></returns>
        public static bool GetStatus(string ServiceName)
        {
          

            if (System.Web.HttpRuntime.Cache[ServiceName+"Status"] == null)
                  System.Web.HttpRuntime.Cache.Insert(ServiceName+"Status", true);

            return (bool)System.Web.HttpRuntime.Cache[ServiceName+"Status"];
        }

        /// <summary>
        /// 关闭服务
        /// </summary>
        /// <param name="ServiceName"></param>
        public static void StopService(string ServiceName)
        {

            if (System.Web.HttpRuntime.Cache[ServiceName + "Status"] != null)
                System.Web.HttpRuntime.Cache.Insert(ServiceName + "Status", false);
          

        }
    }
}
