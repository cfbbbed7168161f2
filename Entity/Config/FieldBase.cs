/*
 * Describes one data field by its name and by type names for SQL, C# and Lucene, plus nullability,
 * a description, a file-path marker and a catalog to match against. All values are plain text or
 * flags that this class stores without checking, so a type name no engine recognises is only
 * caught by whoever consumes it.
 */
using System;

namespace Entity.Config
{
    [Serializable]
    public class FieldBase
    {
        private string FName;
        private string FSqlType;
        private string FCSType;
        private string FLuceneType;
        /// <summary>
        /// Defaults to false when the parameterless constructor is used.
        /// </summary>
        private bool FIsNull;
        private string FDescription;
        /// <summary>
        /// IsFilePath is a string rather than a bool, so callers test its text, and a null value is
        /// distinct from any text.
        /// </summary>
        private string FIsFilePath;
        private string FMatchCatalog;
        public string IsFilePath
        {
            get
            {
                return FIsFilePath;
            }
            set
            {
                FIsFilePath = value;
            }
        }
        public string Description
        {
            get
            {
                return FDescription;
            }
            set
            {
                FDescription = value;
            }
        }

        /// <summary>
        /// Sets seven of the eight fields. MatchCatalog stays null and must be set through its
        /// property.
        /// </summary>
        public FieldBase(string Name, string SqlType, string CSType, string LuceneType, bool IsNull, string Description, string IsFilePath)
        {
            FName = Name;
            FSqlType = SqlType;
            FCSType = CSType;
            FLuceneType = LuceneType;
            FIsNull = IsNull;
            FDescription = Description;
            FIsFilePath = IsFilePath;
        }

        public FieldBase()
        {
        }

        public bool IsNull
        {
            get
            {
                return FIsNull;
            }
            set
            {
                FIsNull = value;
            }
        }

        public string LuceneType
        {
            get
            {
                return FLuceneType;
            }
            set
            {
                FLuceneType = value;
            }
        }

        public string Name
        {
            get
            {
                return FName;
            }
            set
            {
                FName = value;
            }
        }

        public string SqlType
        {
            get
            {
                return FSqlType;
            }
            set
            {
                FSqlType = value;
            }
        }

        public string CSType
        {
            get
            {
                return FCSType;
            }
            set
            {
                FCSType = value;
            }
        }

        public string MatchCatalog
        {
            get
            {
                return FMatchCatalog;
            }
            set
            {
                FMatchCatalog = value;
            }
        }
    }
}
