using System;
using System.Net;
using Microsoft.Win32;

namespace DornenoScanning
{
	/// <summary>
	/// The scanner program's connection to the Dorneno server.
	/// </summary>
	public static class Upload
	{
		private static CookieContainer m_Cookies = new CookieContainer();

		/// <summary>
		/// The server URL, e.g. "http://server/dornenoweb"; the web service is below it.
		/// </summary>
		public static string ServerLocation { get; set; }

		/// <summary>
		/// The scan input folder was kept as the value "Input" under HKCU\Software\Dorneno\Scan; it
		/// is now "ScanSource". An old value is renamed once.
		/// </summary>
		public static void RenameDornenoInputRegistryKey()
		{
			try
			{
				using (RegistryKey key = Registry.CurrentUser.OpenSubKey(@"Software\Dorneno\Scan", true))
				{
					object oInput = key == null ? null : key.GetValue("Input");
					if (oInput != null)
					{
						if (key.GetValue("ScanSource") == null)
						{
							key.SetValue("ScanSource", oInput);
						}
						key.DeleteValue("Input");
					}
				}
			}
			catch (Exception e)
			{
				System.Diagnostics.Trace.WriteLine(e);
			}
		}

		/// <summary>
		/// A client of the server's web service, or null when no server location is known.
		/// </summary>
		public static Dorneno.DornenoDirect.Server CreateServer()
		{
			if (String.IsNullOrEmpty(ServerLocation))
			{
				return null;
			}
			Dorneno.DornenoDirect.Server server = new Dorneno.DornenoDirect.Server();
			server.Url = ServerLocation.TrimEnd('/') + "/DornenoDirect.asmx";
			return server;
		}

		/// <summary>
		/// Sends the Windows user's credentials and the program's session cookie with each call and
		/// tests the connection; false when the server can't be reached.
		/// </summary>
		public static bool AuthenticateServer(ref Dorneno.DornenoDirect.Server server)
		{
			try
			{
				server.Credentials = CredentialCache.DefaultCredentials;
				server.CookieContainer = m_Cookies;
				return server.TestConnection();
			}
			catch (Exception e)
			{
				System.Diagnostics.Trace.WriteLine(e);
			}
			return false;
		}
	}
}
