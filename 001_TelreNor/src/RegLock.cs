/*
 * Records document locks that still need releasing in HKEY_CURRENT_USER so that they outlive the
 * process. Each RegLock instance stands for one subkey under LOCKS_KEY, named from UserName and
 * BlobKey. WriteToRegistry creates or overwrites that subkey, RemoveFromRegistry deletes it, and
 * GetListFromRegistry reads every subkey back into new instances. The subkey name is the only link
 * between a write and its later removal, so UserName and BlobKey must be the same at both calls.
 */
using System;
using System.Collections.Generic;
using Microsoft.Win32;

namespace TelreNor
{
    /// <summary>
    /// A lock on a server document that still has to be released, kept in the user's registry
    /// (HKCU Software\Dorneno\DDC\Locks, one subkey a user and document) until a release succeeds.
    /// </summary>
    public class RegLock
    {
        /// <summary>
        /// Relative to HKEY_CURRENT_USER; each lock is one subkey directly below this path.
        /// </summary>
        private const string LOCKS_KEY = "Software\\Dorneno\\DDC\\Locks";

        /// <summary>
        /// The empty defaults let ShouldCheck and KeyName work on a fresh instance without null
        /// checks.
        /// </summary>
        public string BlobKey { get; set; } = string.Empty;
        public string UserName { get; set; } = string.Empty;
        public string LocalFilePath { get; set; } = string.Empty;
        public string ServerUrl { get; set; } = string.Empty;
        public string UnlockCode { get; set; } = string.Empty;

        /// <summary>Only an entry that names a server and a document can be released.</summary>
        public bool ShouldCheck
        {
            get
            {
                return ServerUrl.Length > 0 && BlobKey.Length > 0;
            }
        }

        private string KeyName
        {
            get
            {
                // The registry uses the backslash as its path separator, so it is replaced to keep
                // the name one level deep; user "DOM\ann" with key "B1" gives subkey "DOM_ann|B1"
                // rather than nested keys.
                return (UserName + "|" + BlobKey).Replace('\\', '_');
            }
        }

        /// <summary>Writes the entry; a second lock of the same user and document replaces the first.</summary>
        public bool WriteToRegistry()
        {
            try
            {
                // CreateSubKey opens the subkey if it already exists, so these values overwrite
                // the earlier lock's.
                using (RegistryKey regkey = Registry.CurrentUser.CreateSubKey(LOCKS_KEY + "\\" + KeyName))
                {
                    regkey.SetValue("BlobKey", BlobKey);
                    regkey.SetValue("UserName", UserName);
                    // Only LocalFilePath is guarded here; a null in any other property makes
                    // SetValue throw, and the catch turns that into false.
                    regkey.SetValue("LocalFilePath", LocalFilePath ?? string.Empty);
                    regkey.SetValue("ServerUrl", ServerUrl);
                    regkey.SetValue("UnlockCode", UnlockCode);
                }
                return true;
            }
            catch (Exception ex)
            {
                // Failures are logged and reported through the return value, not thrown to the
                // caller.
                clsDDCTrace.LogError("RegLock.WriteToRegistry", ex);
                return false;
            }
        }

        public void RemoveFromRegistry()
        {
            using (RegistryKey regkey = Registry.CurrentUser.OpenSubKey(LOCKS_KEY, true))
            {
                if (regkey != null)
                {
                    // Passing false means a subkey that is already gone raises no error, so
                    // removing the same lock twice does nothing.
                    regkey.DeleteSubKeyTree(KeyName, false);
                }
            }
        }

        public static List<RegLock> GetListFromRegistry()
        {
            List<RegLock> list = new List<RegLock>();
            using (RegistryKey regkey = Registry.CurrentUser.OpenSubKey(LOCKS_KEY))
            {
                if (regkey != null)
                {
                    foreach (string sName in regkey.GetSubKeyNames())
                    {
                        using (RegistryKey lockKey = regkey.OpenSubKey(sName))
                        {
                            RegLock rl = new RegLock();
                            // A missing value reads as an empty string, so an incomplete subkey
                            // still yields an entry, one whose ShouldCheck is false.
                            rl.BlobKey = (string)lockKey.GetValue("BlobKey", string.Empty);
                            rl.UserName = (string)lockKey.GetValue("UserName", string.Empty);
                            rl.LocalFilePath = (string)lockKey.GetValue("LocalFilePath", string.Empty);
                            rl.ServerUrl = (string)lockKey.GetValue("ServerUrl", string.Empty);
                            rl.UnlockCode = (string)lockKey.GetValue("UnlockCode", string.Empty);
                            list.Add(rl);
                        }
                    }
                }
            }
            return list;
        }
    }
}
