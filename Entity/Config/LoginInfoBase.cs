/*
 * Holds the credentials and URLs used to log in to a site, plus an extra parameter string, all as
 * plain text.
 */
using System;

namespace Entity.Config
{
    [Serializable]
    public class LoginInfoBase
    {
        private string FUserID;

        public string UserID
        {
            get { return FUserID; }
            set { FUserID = value; }
        }
        private string FPassword;

        public string Password
        {
            get { return FPassword; }
            set { FPassword = value; }
        }
        private string FLoginUrl;

        public string LoginUrl
        {
            get { return FLoginUrl; }
            set { FLoginUrl = value; }
        }
        private string FLoginPostUrl;

        public string LoginPostUrl
        {
            get { return FLoginPostUrl; }
            set { FLoginPostUrl = value; }
        }
        /// <summary>
        /// Parame is kept as one opaque string; this class does not split or encode it.
        /// </summary>
        private string FParame;

        public string Parame
        {
            get { return FParame; }
            set { FParame = value; }
        }

        public LoginInfoBase()
        {
        }

        /// <summary>
        /// Sets all five fields. Note that LoginUrl comes before LoginPostUrl in the argument
        /// order.
        /// </summary>
        public LoginInfoBase(string UserID, string Password, string LoginUrl, string LoginPostUrl, string Parame)
        {
            FUserID = UserID;
            FPassword = Password;
            FLoginPostUrl = LoginPostUrl;
            FLoginUrl = LoginUrl;
            FParame = Parame;
        }

        /// <summary>
        /// Sets only the user, password and login page. LoginPostUrl and Parame stay null, so code
        /// using this overload must not assume a post target exists.
        /// </summary>
        public LoginInfoBase(string UserID, string Password, string LoginUrl)
        {
            FUserID = UserID;
            FPassword = Password;
            FLoginUrl = LoginUrl;
        }
    }
}
