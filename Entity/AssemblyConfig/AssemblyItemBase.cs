/*
 * Describes one pluggable item by a name, a second display name, an assembly name and a class
 * name, plus a flag for whether it is of the URL kind. It only stores these values and loads
 * nothing itself.
 */
using System;

namespace Entity.AssemblyConfig
{
    [Serializable]
    public class AssemblyItemBase
    {
        private string FName;

        public string Name
        {
            get { return FName; }
            set { FName = value; }
        }
        private string FAssemblyName;

        public string AssemblyName
        {
            get { return FAssemblyName; }
            set { FAssemblyName = value; }
        }
        private string FClassName;

        public string ClassName
        {
            get { return FClassName; }
            set { FClassName = value; }
        }
        private string FChineseName;

        public string ChineseName
        {
            get
            {
                return FChineseName;
            }
            set
            {
                FChineseName = value;
            }
        }
        private bool FIsUrlType;

        public bool IsUrlType
        {
            get
            {
                return FIsUrlType;
            }
            set
            {
                FIsUrlType = value;
            }
        }

        public AssemblyItemBase()
        {
        }

        /// <summary>
        /// ChineseName comes second and AssemblyName third, which differs from the field order, so
        /// positional callers must follow this order. IsUrlType is not set here and stays false.
        /// </summary>
        public AssemblyItemBase(string Name, string ChineseName,string AssemblyName, string ClassName)
        {
            FName = Name;
            FAssemblyName = AssemblyName;
            FClassName = ClassName;
            FChineseName = ChineseName;
        }
    }
}
