/*
 * Groups a list of text fields with a second list of associated fields, a URL filter, a name and a
 * primary flag. Both lists start empty so entries can be added at once, while UrlFilter and Name
 * stay null and IsPrimary stays false until set.
 */
using System.Collections.Generic;

namespace Entity.Config
{
    public class FieldGroupBase
    {
        private List<TextFieldBase> FTextFields;
        /// <summary>
        /// Only stored; this class does not apply the filter to any URL. Nothing here limits how
        /// many groups in a list have IsPrimary set.
        /// </summary>
        private string[] FUrlFilter;
        private bool FIsPrimary;
        private string FName;
        private List<TextFieldBase> FAssociateFields;

        public FieldGroupBase()
        {
            FTextFields = new List<TextFieldBase>();
            FAssociateFields = new List<TextFieldBase>();
        }

        public List<TextFieldBase> TextFields
        {
            get
            {
                return FTextFields;
            }
            set
            {
                FTextFields = value;
            }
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

        public bool IsPrimary
        {
            get
            {
                return FIsPrimary;
            }
            set
            {
                FIsPrimary = value;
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

        public List<TextFieldBase> AssociateFields
        {
            get
            {
                return FAssociateFields;
            }
            set
            {
                FAssociateFields = value;
            }
        }
    }
}
