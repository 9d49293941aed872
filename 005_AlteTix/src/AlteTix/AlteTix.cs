/*
 * Starts a stand-alone scanning client. Main reads the command line and may attach a file trace
 * listener from the machine registry before handing control to init. The constructor sets the UI
 * culture from the per-user language setting. init then configures a DornenoScanningApp with that
 * same language. In interactive mode, init first logs the user in through LoginUser, which can use
 * the ADFS dialog in OnAdfsLogin, and then fetches the blank-page thresholds from the server. A
 * failed login ends the run before the scanner starts. The settings helpers build and parse
 * per-scanner profile variable names.
 */
using System;
using System.IO;
using DornenoScanning;
using TwainDotNet;
using Microsoft.Win32;

namespace AlteTix
{	
	public class AlteTix
	{
		private DornenoScanningApp m_AlteTix;
		
		//private fields
		private JoinNow.DornenoOdmaClass m_OdmaApplication;
		
		public AlteTix()
		{
			try 
			{
				// Language comes from the HKCU login settings or defaults to "EN". A name .NET
				// does not recognize throws here and is only traced, leaving the thread's UI
				// culture unchanged.
				System.Globalization.CultureInfo newCulture = new System.Globalization.CultureInfo(Language);
				System.Threading.Thread.CurrentThread.CurrentUICulture = newCulture;
			}
			catch (Exception e)
			{
				System.Diagnostics.Trace.WriteLine(e);
			}
		}

		#region public methods

		/// <summary>
		/// In hidden mode (bHidden true) no login or blank-page lookup happens, so CurrentUserName
		/// and both blank-page properties are left unset before StartScanner.
		/// </summary>
		public void init(bool bHidden)
		{
			TwainDotNet.DSM.Initialize();
			DornenoScanning.Upload.RenameDornenoInputRegistryKey();
            // Don't move the scan source directory to HKCU folder, because the scanning app may run elsewhere
			string sScanSource = Path.Combine(Path.GetTempPath(), "AlteTixScanSource");

			m_AlteTix = new DornenoScanningApp();
			m_AlteTix.SetValue("", "", false, 0);
			m_AlteTix.Language = Language;
			m_AlteTix.StandAloneApp = true;
			m_AlteTix.ShowUserFullName = true;
			// The same temp-folder path with the literal %USER% segment is also passed to
			// StartScanner below; it is not expanded here.
			m_AlteTix.ScanSource = Path.Combine(sScanSource, "%USER%");

			if (!bHidden)
			{
				m_AlteTix.CurrentUserName = LoginUser();
			
				if (String.IsNullOrEmpty(m_AlteTix.CurrentUserName))
				{
					// A failed or cancelled login returns before StartScanner, so Terminate is not
					// called either.
					return;
				}

				m_AlteTix.BlankPageComplexity = GetBlankPageComplexity();
                m_AlteTix.BlankPageComplexityColor = GetBlankPageComplexityColor();
			}

			m_AlteTix.StartScanner(ScanType, Path.Combine(sScanSource, "%USER%"), bHidden);
			m_AlteTix.Terminate();
		}

		#endregion public methods

		/// <summary>
		/// Handler for the DornenoOdmaClass external-login event. It shows the ADFS dialog modally
		/// and returns the JOIN user name only when the result is LoginOk; any other result or an
		/// exception yields null.
		/// </summary>
		private string OnAdfsLogin (System.Windows.Forms.IWin32Window owner, string sServerUrl, string sPrefillUser)
		{
			try
			{
				Dorneno.ADFS.Forms.AdfsLoginForm loginForm = new Dorneno.ADFS.Forms.AdfsLoginForm("/AdfsLoginResult.ashx");
				loginForm.JoinServerUrl = sServerUrl;
				loginForm.PrefillUserName = sPrefillUser;

				loginForm.ShowDialog (owner);
	
				Dorneno.ADFS.LoginResult result = loginForm.Result;

				if (result == Dorneno.ADFS.LoginResult.LoginOk)
				{
					return loginForm.UserData.JoinUserName;
				}
			}
			catch (Exception e)
			{
				System.Diagnostics.Trace.Write(e);
			}

			return null;
		}


		#region private methods

		[STAThread]
		private static void Main(string[] args)
		{
			bool bHidden = false;
			
			// Any argument equal to -s, in any letter case, turns on hidden mode; its position
			// does not matter and other arguments are ignored.
			if (args != null && args.Length >= 1)
			{
				for (int i=0; i<args.Length; i++)
				{
					string sArgument = args[i].ToLower();
					
					if (sArgument == "-s")
					{
						bHidden = true;
					}
				}
			}

			if (!bHidden)
			{
				System.Windows.Forms.Application.EnableVisualStyles();
				System.Windows.Forms.Application.SetCompatibleTextRenderingDefault(false);
			}
			
			string sTraceFilePath = GetTraceFilePath();
			
			// The listener is attached before the AlteTix constructor runs, so a culture failure
			// there is already written to the file; with no registry value no file logging takes
			// place.
			if (sTraceFilePath != null && sTraceFilePath.Length > 0)
			{
				System.Diagnostics.Trace.Listeners.Add(new Dorneno.DornenoDoc.DornenoTraceListener("AlteTix", sTraceFilePath));
			}
			
			AlteTix scanApp = new AlteTix();

			scanApp.init(bHidden);
		}
		
		/// <summary>
		/// read path for trace files, e.g. '\\myserver\temp\mylogs'
		/// </summary>
		private static string GetTraceFilePath()
		{
			string sPath = null;
			
			try
			{
				// Only HKLM Software\Dorneno\Scan is read. A missing key or value returns null,
				// and a non-string value fails the cast and also ends in null through the empty
				// catch.
				using (RegistryKey dornenoKey = Registry.LocalMachine.OpenSubKey(@"Software\Dorneno\Scan"))
				{
					if (dornenoKey != null)
					{
						object tfp = dornenoKey.GetValue("TraceFilePath");
						
						if (tfp != null)
						{
							sPath = (string) tfp;
						}
					}
				}
			}
			catch  {}
			
			return sPath;
		}		

		/// <summary>
		/// Ensures a server object exists in the shared environment, authenticates, then runs the
		/// interactive login. Returns the logged-in user name, or null when authentication fails,
		/// no user is set afterwards, or anything throws.
		/// </summary>
		public string LoginUser()
		{
			try
			{
				if (JoinNow.Common.CurrentEnvironment.ServerObject == null)
				{
					JoinNow.Common.CurrentEnvironment.ServerObject = new ServerConn(false, "", "", true, JoinNow.Common.CurrentEnvironment, "");
				}

				// The environment's server location is copied into Upload before CreateServer is
				// called.
				DornenoScanning.Upload.ServerLocation = JoinNow.Common.CurrentEnvironment.ServerLocation;
				DornenoScanning.Dorneno.DornenoDirect.Server odmaserver = DornenoScanning.Upload.CreateServer();
				
				if (odmaserver != null && DornenoScanning.Upload.AuthenticateServer (ref odmaserver))
				{
					m_OdmaApplication = new JoinNow.DornenoOdmaClass();
					
																// ADFS support		
					m_OdmaApplication.OnAdfsLogin += new JoinNow.DornenoOdmaClass.ExternalLoginMethod (OnAdfsLogin);
					
					m_OdmaApplication.ScanAppMode ("JOIN TWAIN scanner interface");
					m_OdmaApplication.DoLogin(0, true, false);
					
					if (JoinNow.Common.CurrentEnvironment.User != null)
					{
						return JoinNow.Common.CurrentEnvironment.User.UserName;
					}
				}
			}
			catch (Exception e)
			{
				System.Diagnostics.Trace.WriteLine(e);
			}
			
			return null;
		}
		
		/// <summary>
		/// Opens its own server connection. Returns 100 when no server can be created or any call
		/// throws, otherwise the server's value.
		/// </summary>
		public int GetBlankPageComplexity ()
		{
			int iBlankPageComplexity = 100;
			
			try
			{
				DornenoScanning.Dorneno.DornenoDirect.Server odmaserver = DornenoScanning.Upload.CreateServer();
				
				if (odmaserver != null)
				{
					DornenoScanning.Upload.AuthenticateServer (ref odmaserver);
					iBlankPageComplexity = odmaserver.GetBlankPageComplexity ();
				}
			}
			catch (Exception e)
			{
				System.Diagnostics.Trace.WriteLine(e);
			}
			
			return iBlankPageComplexity;
		}

        /// <summary>
        /// Same as GetBlankPageComplexity but reads the color threshold, with the same fallback of
        /// 100.
        /// </summary>
        public int GetBlankPageComplexityColor()
        {
            int iBlankPageComplexity = 100;

            try
            {
                DornenoScanning.Dorneno.DornenoDirect.Server odmaserver = DornenoScanning.Upload.CreateServer();

                if (odmaserver != null)
                {
                    DornenoScanning.Upload.AuthenticateServer(ref odmaserver);
                    iBlankPageComplexity = odmaserver.GetBlankPageComplexityColor();
                }
            }
            catch (Exception e)
            {
                System.Diagnostics.Trace.WriteLine(e);
            }

            return iBlankPageComplexity;
        }

		private DornenoScanType ScanType
		{
			get
			{
				return DornenoScanType.DSImageBatch;
			}
		}

		private string Language
		{
			get
			{
				try
				{
					// If the key exists without a Language value, the GetValue default "EN"
					// applies; a missing key or a read error also gives "EN".
					using (RegistryKey dornenoKey = Registry.CurrentUser.OpenSubKey(@"SOFTWARE\VB and VBA Program Settings\DornenoDirect\Login"))
					{
						if (dornenoKey != null)
						{
							return (string)dornenoKey.GetValue("Language", "EN");
						}
					}
				}
				catch  {}
				
				return "EN";
			}
		}
		
		/// <summary>
		/// Strips spaces and hyphens and keeps the last 10 characters of the scanner name. For type
		/// "TW" and scanner "Desk Scan-Pro 2000" this gives "DeskScanPro2000" (15 chars), cut to
		/// "canPro2000", so the prefix is "SCA_TW_canPro2000_". A null scanner name throws.
		/// </summary>
		private string GetSettingsPrefix(string sSettingsType, string sScannerName)
		{
			sScannerName = sScannerName.Replace(" ", "").Replace("-", "");
						
			if (sScannerName.Length > 10)
			{
				sScannerName = sScannerName.Substring(sScannerName.Length - 10);
			}

			return "SCA_" + sSettingsType + "_" + sScannerName + "_";
		}

		private string GetSettingsVarName(string sSettingsType, string sScannerName, string sProfileName)
		{
			string str = GetSettingsPrefix(sSettingsType, sScannerName) + sProfileName;
	
			// Whole names are capped at 64 characters, so a long profile name is cut at the end;
			// GetProfileNameFromSettingsVarName then returns only the kept part.
			if (str.Length > 64)
			{
				str = str.Substring(0, 64);
			}
			
			return str;
		}
		
		private string GetProfileNameFromSettingsVarName(string sSettingsType, string sScannerName, string sSettingsVarName)
		{
			string sPrefix = GetSettingsPrefix(sSettingsType, sScannerName);
		
			// A name built for a different type or scanner does not match the prefix and yields an
			// empty string rather than null.
			if (sSettingsVarName.StartsWith(sPrefix))
			{
				return sSettingsVarName.Substring(sPrefix.Length);
			}
			
			return String.Empty;
		}
		
		[Obsolete]
		public bool SaveSettingsInDb(string sSettingsType, string sScannerName, string sProfileName, string sSettings)
		{
			return false;
		}

		[Obsolete]
		public string GetSettingsFromDb(string sSettingsType, string sScannerName, string sProfileName)
		{
			return null;
		}
		
		[Obsolete]
		public string[] ListSettingsInDb(string sSettingsType, string sScannerName)
		{
			return null;
		}
		
#endregion private methods

	}
}
