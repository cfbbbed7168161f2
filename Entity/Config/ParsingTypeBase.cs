/*
 * Wraps a list of FieldBase entries. The parameterless constructor creates an empty list, while
 * the other keeps the caller's list reference, so null stays null and later edits show through.
 */
using System;
using System.Collections.Generic;

namespace Entity.Config
{
    [Serializable]
    public class ParsingTypeBase
    {
        private List<FieldBase> FFields;
        public ParsingTypeBase()
        {
            FFields = new List<FieldBase>();
        }
        public ParsingTypeBase(List<FieldBase> Fields)
        {
            FFields = Fields;
        }

        public List<FieldBase> Fields
        {
            get
            {
                return FFields;
            }
            set
            {
                FFields = value;
            }
        }
    }
}
