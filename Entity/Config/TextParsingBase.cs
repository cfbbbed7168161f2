/*
 * Defines one text parsing setup by a name, an assembly name and a class name, together with a URL
 * filter and an ordered list of field groups. Each field group holds the text fields to extract,
 * so a full definition nests TextParsingBase, FieldGroupBase, TextFieldBase and FieldBase.
 */
using System;
using System.Collections.Generic;

namespace Entity.Config
{
    [Serializable]
    public class TextParsingBase
    {
        private string FName;
        private string FAssemblyName;
        private string FClassName;
        private string[] FUrlFilter;
        private List<FieldGroupBase> FFieldGroups;

        /// <summary>
        /// Starts FieldGroups empty so groups can be added at once; every other field stays null.
        /// </summary>
        public TextParsingBase()
        {
            FFieldGroups = new List<FieldGroupBase>();
        }

        /// <summary>
        /// Keeps the FieldGroups reference as passed, so a null argument leaves FieldGroups null
        /// and later edits to the caller's list appear here.
        /// </summary>
        public TextParsingBase(string Name, string AssemblyName, string ClassName, string UrlFilter, List<FieldGroupBase> FieldGroups)
        {
            FName = Name;
            FAssemblyName = AssemblyName;
            FClassName = ClassName;
            FFieldGroups = FieldGroups;
        }

        public string[] UrlFilter
        {
            get
            {
                return FUrlFilter;
            }
            set
            {
                FUrlFilter = value;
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

        public string AssemblyName
        {
            get
            {
                return FAssemblyName;
            }
            set
            {
                FAssemblyName = value;
            }
        }

        public string ClassName
        {
            get
            {
                return FClassName;
            }
            set
            {
                FClassName = value;
            }
        }

        public List<FieldGroupBase> FieldGroups
        {
            get
            {
                return FFieldGroups;
            }
            set
            {
                FFieldGroups = value;
            }
        }
    }
}
