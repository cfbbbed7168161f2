/*
 * Wraps a list of AssemblyItemBase entries that starts empty when the parameterless constructor is
 * used.
 */
using System;
using System.Collections.Generic;

namespace Entity.AssemblyConfig
{
    [Serializable]
    public class TextParsingAssemblyBase
    {
        private List<AssemblyItemBase> FAssemblys;
        public TextParsingAssemblyBase()
        {
            FAssemblys = new List<AssemblyItemBase>();
        }

        /// <summary>
        /// Keeps the caller's list reference itself, so later changes to that list show through
        /// here. A null argument leaves Assemblys null, unlike the parameterless constructor's
        /// empty list.
        /// </summary>
        public TextParsingAssemblyBase(List<AssemblyItemBase> Assemblys)
        {
            FAssemblys = Assemblys;
        }

        public List<AssemblyItemBase> Assemblys
        {
            get
            {
                return FAssemblys;
            }
            set
            {
                FAssemblys = value;
            }
        }
    }
}
