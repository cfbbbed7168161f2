/*
 * Holds search settings as three string arrays and a page size.
 */
namespace Entity.SearchConfig
{
    public class SearchConfigBase
    {
        /// <summary>
        /// The three arrays are independent: nothing here makes them the same length or pairs their
        /// entries, so any pairing is a rule for the caller to keep.
        /// </summary>
        private string[] FSearchFields;

        public string[] SearchFields
        {
            get { return FSearchFields; }
            set { FSearchFields = value; }
        }
        private string[] FBooleanClauses;

        public string[] BooleanClauses
        {
            get { return FBooleanClauses; }
            set { FBooleanClauses = value; }
        }
        private string[] FBindFields;

        public string[] BindFields
        {
            get { return FBindFields; }
            set { FBindFields = value; }
        }
        /// <summary>
        /// PageSize defaults to 0 and is not validated.
        /// </summary>
        private int FPageSize;

        public int PageSize
        {
            get { return FPageSize; }
            set { FPageSize = value; }
        }

        public SearchConfigBase()
        {
        }
    }
}
