/*
 * Pairs a domain string with a check-in time. The time is a non-nullable DateTime, so it reads as
 * DateTime.MinValue until assigned.
 */
using System;

namespace Entity
{
    public class ShieldDomainBase
    {
        private string FDomain;
        public string Domain
        {
            get { return FDomain; }
            set { FDomain = value; }
        }
        private DateTime FCheckintime;
        public DateTime Checkintime
        {
            get { return FCheckintime; }
            set { FCheckintime = value; }
        }

        public ShieldDomainBase()
        {
        }
    }
}
