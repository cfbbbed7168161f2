/*
 * Same shape as TextParsingAssemblyBase: a list of AssemblyItemBase that starts empty by default,
 * or is the caller's own list reference, null included, when one is passed in.
 */
using System;
using System.Collections.Generic;

namespace Entity.AssemblyConfig
{
    [Serializable]
    public class UrlAssemblyBase
    {
        private List<AssemblyItemBase> FAssemblys;
    public UrlAssemblyBase()
    {
        FAssemblys = new List<AssemblyItemBase>();
    }

    public UrlAssemblyBase(List<AssemblyItemBase> Assemblys)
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
