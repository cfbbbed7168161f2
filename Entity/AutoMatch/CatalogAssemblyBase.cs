/*
 * Pairs a name with a Chinese display name, both plain strings with no validation. The
 * two-argument constructor takes Name first, and the parameterless one leaves both null. The class
 * has no [Serializable] attribute.
 */
namespace Entity.AutoMatch
{
    public class CatalogAssemblyBase
    {
        private string FName;
        private string FChineseName;

        public CatalogAssemblyBase(string Name, string ChineseName)
        {
            FName = Name;
            FChineseName = ChineseName;
        }

        public CatalogAssemblyBase()
        {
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
    }
}
