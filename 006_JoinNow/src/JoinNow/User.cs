using System;
using System.Globalization;

namespace JoinNow
{
    /// <summary>The logged-in user of an environment.</summary>
    public class User
    {
        public User(string sUserName, string sLanguage)
        {
            UserName = sUserName;
            try
            {
                Culture = new CultureInfo(sLanguage);
            }
            catch (Exception ex)
            {
                System.Diagnostics.Trace.WriteLine(ex);
                Culture = CultureInfo.CurrentUICulture;
            }
        }

        public string UserName { get; set; }

        public CultureInfo Culture { get; set; }

        /// <summary>Whether mails are deleted from the mailbox once they are saved.</summary>
        public bool DeleteEmail { get; set; }

        /// <summary>The two-letter language code in upper case, e.g. "NL".</summary>
        public string GetLanguageAsString()
        {
            return Culture.TwoLetterISOLanguageName.ToUpper();
        }
    }
}
