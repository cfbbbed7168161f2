/*
 * Records one URL and what is known about it: where it came from (parent URL, title, ID, guid and
 * parsing type), where it was saved, its depth and link data, and byte flags for download and
 * analysis progress. Nearly every value-type field is nullable, so an unset field reads as null
 * and can be told apart from zero. The thirteen-argument constructor fills the values it is given,
 * leaving the rest null until assigned.
 */
using System;

namespace Entity
{
    public class UrlBase
    {
        /// <summary>
        /// FGuid is internal rather than private, so other code in the same assembly can read or
        /// write it directly, bypassing the Guid property. Because that property does no
        /// conversion, the field and the property always give the same value.
        /// </summary>
        internal string FGuid;

        /// <summary>
        /// Nullable so that a record not yet given an ID reads as null rather than 0.
        /// </summary>
        private long? FUrlID;
        private string FUrl;
        private string FDomain;
        private int? FResponseTime;
        private byte? FType;
        private int? FSelfLink;
        private int? FDepth;
        private byte? FStatus;
        /// <summary>
        /// Lasttime and Checkintime are DateTime? here, unlike the DateTime fields in DomainBase,
        /// so a missing time is null rather than DateTime.MinValue.
        /// </summary>
        private DateTime? FLasttime;
        private int? FLinkNum;
        private string FLinkTitle;
        private string FSavePath;
        private string FFileType;
        private DateTime? FCheckintime;
        private string FParentUrl;
        private string FTitle;
        private long? FParentID;
        private string FParentTitle;
        /// <summary>
        /// ParentGuid and PGuid are separate fields. The constructor fills ParentGuid only, and
        /// PGuid stays null until set through its property.
        /// </summary>
        private string FParentGuid;
        private string FParentParsingType;
        /// <summary>
        /// The four status bytes Analysed, AnalysStatus, Downloaded and DownloadStatus are
        /// independent nullable values; nothing here keeps them consistent with each other or with
        /// Status.
        /// </summary>
        private byte? FAnalysed;
        private byte? FAnalysStatus;
        private byte? FDownloaded;
        private byte? FDownloadStatus;
        private string FPGuid;

        public UrlBase()
        {
        }

        /// <summary>
        /// Sets thirteen fields: Domain, Url, Guid, FileType, Depth, LinkTitle, ParentUrl,
        /// ParentTitle, ParentID, SavePath, Title, ParentGuid and ParentParsingType. The other
        /// thirteen, including UrlID, Status, the two times and the four progress bytes, stay null.
        /// Nullable arguments such as Depth and ParentID may themselves be null.
        /// </summary>
        public UrlBase(string Domain, string Url, string Guid, string FileType, int? Depth, string LinkTitle, string ParentUrl, string ParentTitle, long? ParentID, string SavePath, string Title, string ParentGuid, string ParentParsingType)
        {
            FDomain = Domain;
            FUrl = Url;
            FFileType = FileType;
            FDepth = Depth;
            FLinkTitle = LinkTitle;
            FParentUrl = ParentUrl;
            FParentTitle = ParentTitle;
            FParentID = ParentID;
            FSavePath = SavePath;
            FTitle = Title;
            FParentGuid = ParentGuid;
            FParentParsingType = ParentParsingType;
            // Writes the internal field directly, which gives the same result as going through the
            // Guid property.
            FGuid = Guid;
        }

        public string PGuid
        {
            get
            {
                return FPGuid;
            }
            set
            {
                FPGuid = value;
            }
        }

        public byte? Analysed
        {
            get
            {
                return FAnalysed;
            }
            set
            {
                FAnalysed = value;
            }
        }

        public byte? AnalysStatus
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

        public byte? Downloaded
        {
            get
            {
                return FDownloaded;
            }
            set
            {
                FDownloaded = value;
            }
        }

        public byte? DownloadStatus
        {
            get
            {
                return FDownloadStatus;
            }
            set
            {
                FDownloadStatus = value;
            }
        }

        public string ParentParsingType
        {
            get
            {
                return FParentParsingType;
            }
            set
            {
                FParentParsingType = value;
            }
        }

        public string ParentGuid
        {
            get
            {
                return FParentGuid;
            }
            set
            {
                FParentGuid = value;
            }
        }

        public string Url
        {
            get
            {
                return FUrl;
            }
            set
            {
                FUrl = value;
            }
        }

        public string Domain
        {
            get
            {
                return FDomain;
            }
            set
            {
                FDomain = value;
            }
        }

        /// <summary>
        /// ResponseTime has no unit stated and is not set by the constructor, so it reads null
        /// until assigned.
        /// </summary>
        public int? ResponseTime
        {
            get
            {
                return FResponseTime;
            }
            set
            {
                FResponseTime = value;
            }
        }

        /// <summary>
        /// Type is a nullable byte distinct from the string FileType; the constructor sets FileType
        /// but leaves Type null.
        /// </summary>
        public byte? Type
        {
            get
            {
                return FType;
            }
            set
            {
                FType = value;
            }
        }

        /// <summary>
        /// SelfLink and LinkNum are nullable ints the constructor never sets, so both read null
        /// until assigned.
        /// </summary>
        public int? SelfLink
        {
            get
            {
                return FSelfLink;
            }
            set
            {
                FSelfLink = value;
            }
        }

        public int? Depth
        {
            get
            {
                return FDepth;
            }
            set
            {
                FDepth = value;
            }
        }

        public byte? Status
        {
            get
            {
                return FStatus;
            }
            set
            {
                FStatus = value;
            }
        }

        public DateTime? Lasttime
        {
            get
            {
                return FLasttime;
            }
            set
            {
                FLasttime = value;
            }
        }

        public int? LinkNum
        {
            get
            {
                return FLinkNum;
            }
            set
            {
                FLinkNum = value;
            }
        }

        public string LinkTitle
        {
            get
            {
                return FLinkTitle;
            }
            set
            {
                FLinkTitle = value;
            }
        }

        public string SavePath
        {
            get
            {
                return FSavePath;
            }
            set
            {
                FSavePath = value;
            }
        }

        public string FileType
        {
            get
            {
                return FFileType;
            }
            set
            {
                FFileType = value;
            }
        }

        public DateTime? Checkintime
        {
            get
            {
                return FCheckintime;
            }
            set
            {
                FCheckintime = value;
            }
        }

        public string ParentUrl
        {
            get
            {
                return FParentUrl;
            }
            set
            {
                FParentUrl = value;
            }
        }

        public string Title
        {
            get
            {
                return FTitle;
            }
            set
            {
                FTitle = value;
            }
        }

        public long? ParentID
        {
            get
            {
                return FParentID;
            }
            set
            {
                FParentID = value;
            }
        }

        public string ParentTitle
        {
            get
            {
                return FParentTitle;
            }
            set
            {
                FParentTitle = value;
            }
        }

        /// <summary>
        /// UrlID is separate from Guid, so either can be present while the other is null.
        /// </summary>
        public long? UrlID
        {
            get
            {
                return FUrlID;
            }
            set
            {
                FUrlID = value;
            }
        }

        public string Guid
        {
            get
            {
                return FGuid;
            }
            set
            {
                FGuid = value;
            }
        }
    }
}
