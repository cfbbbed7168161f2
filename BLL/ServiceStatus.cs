/*
 * Holds one public flag that starts as false.
 */
using Entity;

namespace BLL
{
    internal class ServiceStatus
    {
        public bool Status = false;
    }
}
