/*
 * Names one URL parsing entry by a display name plus assembly and class names, all plain strings
 * stored without checks. The three-argument constructor sets all three, and the parameterless one
 * leaves them null. It has the shape of AssemblyItemBase without the Chinese name and the URL
 * flag.
 */
using System;

namespace Entity.Config
{
    [Serializable]
    public class UrlParsingBase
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

        public UrlParsingBase()
        {
        }

        public UrlParsingBase(string Name, string AssemblyName, string ClassName)
        {
            FName = Name;
            FAssemblyName = AssemblyName;
            FClassName = ClassName;
        }
    }
}
