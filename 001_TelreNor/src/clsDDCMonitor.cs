using System;
using Microsoft.Win32;

namespace TelreNor
{
    /// <summary>The monitor's rules for the local backups that a transfer leaves.</summary>
    public static class clsDDCMonitor
    {
        private const int DEFAULT_BACKUP_DELETE_DAYS = 7;

        /// <summary>
        /// The days a local backup is kept: the BackupDeleteDays value of the settings key, 7 when
        /// it is missing or no number.
        /// </summary>
        public static int GetBackupDeleteDays()
        {
            try
            {
                using (RegistryKey regkey = Registry.LocalMachine.OpenSubKey("SOFTWARE\\dorneno\\Settings"))
                {
                    if (regkey != null)
                    {
                        return Convert.ToInt32(regkey.GetValue("BackupDeleteDays", DEFAULT_BACKUP_DELETE_DAYS));
                    }
                }
            }
            catch (Exception ex)
            {
                clsDDCTrace.LogError("GetBackupDeleteDays", ex);
            }
            return DEFAULT_BACKUP_DELETE_DAYS;
        }
    }
}
