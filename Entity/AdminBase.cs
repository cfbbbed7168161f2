/*
 * Holds one administrator account record as plain get/set pairs over private fields, with no
 * validation, so any string, including null, is accepted for each text value.
 */
namespace Entity
{
    public class AdminBase
    {
        private string FAdminID;

        public string AdminID
        {
            get { return FAdminID; }
            set { FAdminID = value; }
        }
        private string FPassword;

        public string Password
        {
            get { return FPassword; }
            set { FPassword = value; }
        }
        private string FName;

        public string Name
        {
            get { return FName; }
            set { FName = value; }
        }
        private string FParentID;

        public string ParentID
        {
            get { return FParentID; }
            set { FParentID = value; }
        }
        /// <summary>
        /// StartID and Status are value types, so a record built with the parameterless constructor
        /// reports 0 for both rather than null.
        /// </summary>
        private int FStartID;

        public int StartID
        {
            get { return FStartID; }
            set { FStartID = value; }
        }
        private byte FStatus;

        public byte Status
        {
            get { return FStatus; }
            set { FStatus = value; }
        }

        public AdminBase()
        {
        }
    }
}
