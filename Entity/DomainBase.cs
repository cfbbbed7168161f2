/*
 * Records one domain's state: its name and parent, a site name, a status byte, times for download,
 * check-in and analysis, a download period, and several counters and flags. Every member is a
 * plain get/set pair, so the class itself enforces no ranges, no ordering between the times, and
 * no link between its status bytes and any enum.
 */
using System;

namespace Entity
{
    /// <summary>
    /// 域名信息
    /// </summary>
    public class DomainBase
    {
        private string FDomainName;

        /// <summary>
        /// 域名
        /// </summary>
        public string DomainName
        {
            get { return FDomainName; }
            set { FDomainName = value; }
        }
        private string FParentDomain;

        /// <summary>
        /// 父级域名
        /// </summary>
        public string ParentDomain
        {
            get { return FParentDomain; }
            set { FParentDomain = value; }
        }
        private string FName;

        /// <summary>
        /// 站点名称
        /// </summary>
        public string Name
        {
            get { return FName; }
            set { FName = value; }
        }
        /// <summary>
        /// Status is a byte, so any value from 0 to 255 is accepted; nothing here limits it to a
        /// named set.
        /// </summary>
        private byte FStatus;

        /// <summary>
        /// 状态
        /// </summary>
        public byte Status
        {
            get { return FStatus; }
            set { FStatus = value; }
        }
        /// <summary>
        /// DateTime is a value type, so Lasttime, Checkintime and LastAnalysTime read as
        /// DateTime.MinValue until assigned rather than null. Code that needs to know a time was
        /// never set has to test for that value.
        /// </summary>
        private DateTime FLasttime;

        /// <summary>
        /// 下载时间
        /// </summary>
        public DateTime Lasttime
        {
            get { return FLasttime; }
            set { FLasttime = value; }
        }
        private string FTagName;

        /// <summary>
        /// 缓存名称
        /// </summary>
        public string TagName
        {
            get { return FTagName; }
            set { FTagName = value; }
        }
        /// <summary>
        /// Periods is an int with no unit or lower bound enforced here; zero or negative values are
        /// stored as given.
        /// </summary>
        private int FPeriods;

        /// <summary>
        /// 下载周期
        /// </summary>
        public int Periods
        {
            get { return FPeriods; }
            set { FPeriods = value; }
        }

        private DateTime FCheckintime;

        /// <summary>
        /// 检验时间
        /// </summary>
        public DateTime Checkintime
        {
            get { return FCheckintime; }
            set { FCheckintime = value; }
        }

        private int FUpdateTagNum;

        /// <summary>
        /// 清理标签的数量
        /// </summary>
        public int UpdateTagNum
        {
            get
            {
                return FUpdateTagNum;
            }
            set
            {
                FUpdateTagNum = value;
            }
        }

        /// <summary>
        /// SuccessNum, DivNum, TableNum and UpdateTagNum are independent int counters starting at
        /// 0. No member here updates them, so callers change them by assignment.
        /// </summary>
        private int FSuccessNum;

        public int SuccessNum
        {
            get
            {
                return FSuccessNum;
            }
            set
            {
                FSuccessNum = value;
            }
        }

        private int FDivNum;

        public int DivNum
        {
            get
            {
                return FDivNum;
            }
            set
            {
                FDivNum = value;
            }
        }

        private bool FIsFillCell;

        /// <summary>
        /// re-table的时候填充单元格
        /// </summary>
        public bool IsFillCell
        {
            get
            {
                return FIsFillCell;
            }
            set
            {
                FIsFillCell = value;
            }
        }

        private int FTableNum;

        public int TableNum
        {
            get
            {
                return FTableNum;
            }
            set
            {
                FTableNum = value;
            }
        }

        /// <summary>
        /// Stored as a byte like Status and AnalysStatus, and reads 0 until set.
        /// </summary>
        private byte FPR;

        public byte PR
        {
            get
            {
                return FPR;
            }
            set
            {
                FPR = value;
            }
        }

        private DateTime FLastAnalysTime;

        public DateTime LastAnalysTime
        {
            get
            {
                return FLastAnalysTime;
            }
            set
            {
                FLastAnalysTime = value;
            }
        }

        /// <summary>
        /// Kept apart from Status, so setting one never changes the other.
        /// </summary>
        private byte FAnalysStatus;

        public byte AnalysStatus
        {
            get
            {
                return FAnalysStatus;
            }
            set
            {
                FAnalysStatus = value;
            }
        }
    }
}
