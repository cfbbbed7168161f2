/*
 * Names one primary key and a list of secondary key names for a stored object type. The
 * parameterless constructor starts that list empty, while the two-argument one keeps the caller's
 * list reference, null included. Primary stays null until set.
 */
using System.Collections.Generic;

namespace Entity.BerkeleyDB
{
    public class ObjectConfigBase
    {
        private string FPrimary;
        private List<string> FSecondaryPrimarys;

        public ObjectConfigBase()
        {
            FSecondaryPrimarys = new List<string>();
        }

        public ObjectConfigBase(string Primary, List<string> SecondaryPrimarys)
        {
            FPrimary = Primary;
            FSecondaryPrimarys = SecondaryPrimarys;
        }

        public string Primary
        {
            get
            {
                return FPrimary;
            }
            set
            {
                FPrimary = value;
            }
        }

        public List<string> SecondaryPrimarys
        {
            get
            {
                return FSecondaryPrimarys;
            }
            set
            {
                FSecondaryPrimarys = value;
            }
        }
    }
}
