/*
 * Describes how to pull one field's value out of text: the field it fills, a begin tag, an end
 * tag, extra parameters and a match mode.
 */
using System;

namespace Entity.Config
{
    /// <summary>
    /// Nothing is -1, so the enum's default value, 0, is General. A newly built TextFieldBase
    /// therefore reports General, not Nothing, until MatchMode is set.
    /// </summary>
    public enum MatchModeOption { Nothing = -1, General = 0, Regex = 1, Replace = 2 }

    [Serializable]
    public class TextFieldBase
    {
        private FieldBase FField;
        private string FBeginTag;
        private string FEndTag;
        private string FParameters;
        private MatchModeOption FMatchMode;

        public MatchModeOption MatchMode
        {
            get
            {
                return FMatchMode;
            }
            set
            {
                FMatchMode = value;
            }
        }

        /// <summary>
        /// Creates an empty FieldBase so Field's properties can be set straight away. The tags and
        /// Parameters stay null.
        /// </summary>
        public TextFieldBase()
        {
            FField = new FieldBase();
        }

        /// <summary>
        /// Stores the given FieldBase reference itself, null included, and leaves MatchMode at
        /// General.
        /// </summary>
        public TextFieldBase(FieldBase Field, string BeginTag, string EndTag, string Parameters)
        {
            FField = Field;
            FBeginTag = BeginTag;
            FEndTag = EndTag;
            FParameters = Parameters;
        }

        public string Parameters
        {
            get
            {
                return FParameters;
            }
            set
            {
                FParameters = value;
            }
        }

        public FieldBase Field
        {
            get
            {
                return FField;
            }
            set
            {
                FField = value;
            }
        }

        public string BeginTag
        {
            get
            {
                return FBeginTag;
            }
            set
            {
                FBeginTag = value;
            }
        }

        public string EndTag
        {
            get
            {
                return FEndTag;
            }
            set
            {
                FEndTag = value;
            }
        }
    }
}
