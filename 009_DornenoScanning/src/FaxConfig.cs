/*
 * Keeps fax watcher settings as strings in a private name-value collection under fixed keys
 * (INPUT, FAXNAME, USER). Each property reads back an empty string until it is set. The int and
 * bool getter overloads build on the string lookup and parse its result.
 */
using System;

namespace Dorneno.Scanning
{
    public class FaxConfig
    {
        #region "Properties (Core)"
        public virtual string InputPath
        {
            get { return GetWatcherVar("INPUT", string.Empty); }
            set { SetWatcherVar("INPUT", value); }
        }
        public virtual string FaxName
        {
            get { return GetWatcherVar("FAXNAME", string.Empty); }
            set { SetWatcherVar("FAXNAME", value); }
        }
        public virtual string UserName
        {
            get { return GetWatcherVar("USER", string.Empty); }
            set { SetWatcherVar("USER", value); }
        }
        #endregion

        // DAD-1195 Optimize creating and setting Watcher Configurations

        private System.Collections.Specialized.NameValueCollection m_nvProperties = 
            new System.Collections.Specialized.NameValueCollection();

        private void SetWatcherVar(string sVariable, string sValue)
        {
            // The indexer setter replaces any earlier value for the key rather than adding a
            // second entry, so each key holds at most one value.
            m_nvProperties[sVariable] = sValue;
        }
        private string GetWatcherVar(string sVariable, string sDefault)
        {
            // A key that was never set reads as null here, which is what lets the caller's default
            // through.
            string sValue = m_nvProperties[sVariable];
            if (sValue == null)
            {
                sValue = sDefault;
            }
            return sValue;
        }
        private int GetWatcherVar(string sVariable, int iDefault)
        {
            int iValue;
            // The default goes in as text, so a missing key parses back to iDefault, and a stored
            // non-number such as "abc" also falls back to it.
            if (!Int32.TryParse(GetWatcherVar(sVariable, iDefault.ToString()), out iValue))
            {
                iValue = iDefault;
            }
            return iValue;
        }
        private bool GetWatcherVar(string sVariable, bool bDefault)
        {
            // Only the exact text "1" counts as true, so a stored "true" or "yes" reads as false.
            return GetWatcherVar(sVariable, bDefault == true ? "1" : "0") == "1";
        }
    }
}
