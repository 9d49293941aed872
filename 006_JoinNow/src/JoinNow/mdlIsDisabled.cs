using System;
using Microsoft.Win32;


namespace JoinNow
{
  internal sealed class mdlIsDisabled
  {
    #region Disabled for all environments ?
    internal static bool IsDisabled
    {
      get
      {
        // Defaults to disabled. Only a valid environment found below clears it.
        bool bIsDisabled = true;
        try
        {
          RegistryKey appSettingsKey = null;

          // Open Config key
          try
          {
            // This only checks whether the user copy exists, to decide whether machine settings
            // should be copied first.
            appSettingsKey = Registry.CurrentUser.OpenSubKey("SOFTWARE\\VB and VBA Program Settings\\DornenoDirect",
                                                             false);
          }
          catch
          {
          }

          // Need to copy all Dorneno settings from local machine
          if (appSettingsKey == null)
          {
            // Pull local machine dorneno configuration to user configuration
            CopyConfigSettingsFromLocalMachine();
          }

          // Open config key
          appSettingsKey = Registry.CurrentUser.OpenSubKey("SOFTWARE\\VB and VBA Program Settings",
                                                           false);

          // With no settings key at all, the add-in counts as disabled.
          if (appSettingsKey != null)
          {
            foreach (string sSubKey in appSettingsKey.GetSubKeyNames())
            {
              // Look into each environment
              if (sSubKey.ToLower().StartsWith("dornenodirect"))
              {
                // One usable environment is enough to enable the add-in.
                if (!IsDisabledEnvironment(appSettingsKey.OpenSubKey(sSubKey,
                                                                     false)))
                {
                  // Found at least one environment with address information
                  bIsDisabled = false;
                  break;
                }
              }
            }

            // Each subkey is closed inside IsDisabledEnvironment, and only the parent key is
            // closed here.
            appSettingsKey.Close();
          }
          else
          {
            bIsDisabled = true;
          }
        }
        catch
        {
          bIsDisabled = true;
        }

        return bIsDisabled;
      }
    }

    /// <summary>
    /// Determines whether given environment is disabled
    /// </summary>
    /// <param name="regKey">Registry key with base environment</param>
    /// <returns>true when given environment needs to be ignored</returns>
    private static bool IsDisabledEnvironment(RegistryKey regKey)
    {
      if (regKey == null)
      {
        return true;
      }

      // Complete environment is to be ignored
      bool bIgnoreEnv = true;
      try
      {
        // Disabled must be stored as a DWORD. Any other type fails the cast and makes the
        // environment count as disabled.
        bIgnoreEnv = ((int)regKey.GetValue("Disabled", 0) == 1);
        if (!bIgnoreEnv)
        {
          RegistryKey configKey = regKey.OpenSubKey("Config", false);
          // An environment without a Config key or a non-empty ServerLocation is ignored.
          bIgnoreEnv = (configKey == null
                          || Convert.ToString(configKey.GetValue("ServerLocation",
                                                                 string.Empty)).Length == 0);
        }
      }
      catch
      {
        bIgnoreEnv = true;
      }

      // This closes the caller's key, so the caller must not use it afterwards.
      regKey.Close();
      return bIgnoreEnv;
    }

    /// <summary>
    /// Copies all Dorneno client settings from local machine to current users settings
    /// Only the settings that don't exist AND that have a value are copied
    /// </summary>
    private static void CopyConfigSettingsFromLocalMachine()
    {
      // Initial copy from local machine to user
      RegistryKey localDornenoKey = Registry.LocalMachine.OpenSubKey("Software\\Dorneno");
      // Without machine settings there is nothing to copy, and the user stays unconfigured.
      if (localDornenoKey == null)
      {
        return;
      }

      // Get all environment config names
      string[] sValueNames = localDornenoKey.GetSubKeyNames();
      localDornenoKey.Close();

      // Any settings present ?
      if (sValueNames == null || sValueNames.Length == 0)
      {
        return;
      }

      // Loop through settings
      for (int iSetting = 0; iSetting < sValueNames.Length; iSetting++)
      {
        string sSetting = sValueNames[iSetting];
        // The match ignores case. Only subkeys with this prefix are copied, each together with its
        // Config subkey.
        if (sSetting.ToLower().StartsWith("dornenodirect"))
        {
          string sSource = "SOFTWARE\\Dorneno" + "\\" + sSetting;
          string sTarget = "Software\\VB and VBA Program Settings" + "\\" + sSetting;

          // Copy all environment settings
          CopySettings(sSource, sTarget);

          // And now copy config subkey too
          CopySettings(sSource + "\\Config", sTarget + "\\Config");
        }
      }
    }

    /// <summary>
    /// Copies all settings that aren't present yet
    /// </summary>
    /// <param name="sSource"></param>
    /// <param name="sTarget"></param>
    static void CopySettings(string sSource, string sTarget)
    {
      try
      {
        // Open source for reading
        RegistryKey oMachSub = Registry.LocalMachine.OpenSubKey(sSource);
        if (oMachSub == null)
        {
          return;
        }

        // Open target for reading and writing
        RegistryKey oUserSub = Registry.CurrentUser.OpenSubKey(sTarget,
                                                               true);
        bool bNewKey = false;

        // Create target if it doesn't exist
        if (oUserSub == null)
        {
          // If the key is newly created, every machine value is copied, including Disabled.
          oUserSub = Registry.CurrentUser.CreateSubKey(sTarget);
          bNewKey = true;
        }

        if (oUserSub != null)
        {
          // Loop through existing settings
          foreach (string sValueName in oMachSub.GetValueNames())
          {
            // Copy only missing values
            if (bNewKey || (oUserSub.GetValue(sValueName) == null && sValueName.ToLower() != "disabled"))
            {
              // For an existing key, only missing values are added, and Disabled is never copied,
              // so user settings are not overwritten.
              oUserSub.SetValue(sValueName, oMachSub.GetValue(sValueName));
            }
          }
          oUserSub.Close();
        }

        // Done
        oMachSub.Close();
      }
      catch
      {
      }
    }
    #endregion
  }
}
