using System;
using System.Collections.Generic;
using System.Data;
using System.Diagnostics;
using System.Globalization;
using System.IO;
using System.Resources;
using System.Runtime.InteropServices;
using System.Text;
using System.Windows.Forms;
using System.Xml;
using Microsoft.Win32;
using Microsoft.VisualBasic;
using JoinNow.Entities;

namespace JoinNow
{
    /// <summary>
    /// Shared state and helpers of the client: the environments in the settings, the mode the
    /// main form was opened in, running uploads, the string table and the key conversions.
    /// </summary>
    public static class Common
    {
        /// <summary>Results of the ODMA save dialog.</summary>
        public enum ODMA_SaveAs
        {
            ODMA_SAVEAS_SUCCEEDED = 0,
        }

        /// <summary>Results of the ODMA select dialog.</summary>
        public enum ODMA_SelectObject
        {
            ODMA_DLGSELOBJ_OK = 0,
        }

        /// <summary>Results of a download, as JoinNowFileTransfer.DownloadFile returns them.</summary>
        public enum ODMA_Download
        {
            ODMA_DOWNLD_OK = (int)Shell.TransferStatus.Success,
            ODMA_DOWNLD_ALREADY = 1,
        }

        /// <summary>Results of a save: 6 is ODMA's "let the host program save it itself".</summary>
        public enum ResponseCode
        {
            Success = 0,
            ErrorFileNameInUse = 6,
        }

        private const string SETTINGSROOT = "Software\\VB and VBA Program Settings";
        private const string ENVIRONMENTPREFIX = "DornenoDirect";

        private static JoinNowEnvironment m_oCurrentEnvironment;
        private static readonly Dictionary<string, string> m_dictUploads = new Dictionary<string, string>();
        private static readonly List<string> m_lstFilesToDeleteOnExit = new List<string>();
        private static readonly ResourceManager m_rmStrings = new ResourceManager("JoinNow.Strings", typeof(Common).Assembly) { IgnoreCase = true };

        static Common()
        {
            AppDomain.CurrentDomain.ProcessExit += (sender, e) => DeleteFilesOnExit();
        }

        #region Environments

        /// <summary>
        /// Every environment in the user's settings: a settings key starting with "DornenoDirect"
        /// that is not disabled and names a server location.
        /// </summary>
        public static EnvironmentCollection Environments
        {
            get
            {
                EnvironmentCollection colEnvironments = new EnvironmentCollection();
                if (mdlIsDisabled.IsDisabled)
                {
                    return colEnvironments;
                }

                using (RegistryKey oSettings = Registry.CurrentUser.OpenSubKey(SETTINGSROOT, false))
                {
                    foreach (string sKey in oSettings.GetSubKeyNames())
                    {
                        // Key names are compared without case, as the registry keeps them; the
                        // environment key is spelled with the prefix as the settings name it.
                        if (sKey.StartsWith(ENVIRONMENTPREFIX, StringComparison.OrdinalIgnoreCase) && Interaction.GetSetting(sKey, "Config", "ServerLocation", string.Empty).Length > 0)
                        {
                            string sEnvironmentKey = ENVIRONMENTPREFIX + sKey.Substring(ENVIRONMENTPREFIX.Length);
                            JoinNowEnvironment oEnvironment = new JoinNowEnvironment(Interaction.GetSetting(sKey, "Config", "Description", sEnvironmentKey), sEnvironmentKey);
                            // The one in use is the active one: the first until another is set.
                            oEnvironment.Active = m_oCurrentEnvironment == null ? colEnvironments.Count == 0 : string.Equals(m_oCurrentEnvironment.EnvironmentKey, sEnvironmentKey, StringComparison.OrdinalIgnoreCase);
                            colEnvironments.Add(oEnvironment);
                        }
                    }
                }
                return colEnvironments;
            }
        }

        /// <summary>The environment in use; the first one in the settings until another is set.</summary>
        public static JoinNowEnvironment CurrentEnvironment
        {
            get
            {
                if (m_oCurrentEnvironment == null)
                {
                    EnvironmentCollection colEnvironments = Environments;
                    if (colEnvironments.Count > 0)
                    {
                        m_oCurrentEnvironment = colEnvironments[0];
                    }
                }
                return m_oCurrentEnvironment;
            }
            set { m_oCurrentEnvironment = value; }
        }

        public static JoinNowEnvironment ActiveEnvironment
        {
            get { return CurrentEnvironment; }
        }

        /// <summary>The logged-in user of the environment, else the Windows user.</summary>
        public static string CurrentUser
        {
            get
            {
                JoinNowEnvironment oEnvironment = CurrentEnvironment;
                if (oEnvironment != null && oEnvironment.User != null)
                {
                    return oEnvironment.User.UserName;
                }
                return Environment.UserName;
            }
        }

        /// <summary>The JOIN start page of the current environment, for the user's domain.</summary>
        public static string DornenoWebFullURL
        {
            get
            {
                JoinNowEnvironment oEnvironment = CurrentEnvironment;
                return oEnvironment == null ? string.Empty : oEnvironment.GetJoinNowUrl(Environment.UserDomainName);
            }
        }

        public static string JoinNowUserAgent
        {
            get { return "Mozilla/5.0 (compatible; JOINNow/" + typeof(Common).Assembly.GetName().Version + ")"; }
        }

        public static string EOCachePathLocation
        {
            get { return Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.LocalApplicationData), "JoinNow", "Cache"); }
        }

        #endregion

        #region Mode of the main form

        public static JoinNowAppType AppType { get; set; }

        public static JoinNowAppMode AppMode { get; set; }

        /// <summary>Title of the document last opened, for the host's window caption.</summary>
        public static string LastUsedTitle { get; set; }

        #endregion

        #region Uploads

        public static int UploadsInProgress
        {
            get { lock (m_dictUploads) { return m_dictUploads.Count; } }
        }

        public static void StartUploading(string sFileKey, string sDescription)
        {
            lock (m_dictUploads)
            {
                m_dictUploads[sFileKey] = sDescription;
            }
        }

        public static void EndUploading(string sFileKey)
        {
            lock (m_dictUploads)
            {
                m_dictUploads.Remove(sFileKey);
            }
        }

        /// <summary>Shows the wait dialog until the running uploads end or the user aborts.</summary>
        public static void WaitForUploads()
        {
            if (UploadsInProgress > 0)
            {
                using (frmWaitForUploads oForm = new frmWaitForUploads())
                {
                    oForm.ShowDialog(MainWindowWrapper);
                }
            }
        }

        /// <summary>Each path set here is deleted when the process ends.</summary>
        public static string FilePathToDeleteOnExit
        {
            set
            {
                lock (m_lstFilesToDeleteOnExit)
                {
                    m_lstFilesToDeleteOnExit.Add(value);
                }
            }
        }

        private static void DeleteFilesOnExit()
        {
            lock (m_lstFilesToDeleteOnExit)
            {
                foreach (string sFile in m_lstFilesToDeleteOnExit)
                {
                    try
                    {
                        if (File.Exists(sFile))
                        {
                            File.SetAttributes(sFile, FileAttributes.Normal);
                            File.Delete(sFile);
                        }
                    }
                    catch (Exception ex)
                    {
                        Trace.WriteLine(ex);
                    }
                }
            }
        }

        public static bool Compress(string sSourceFile, string sTargetFile)
        {
            return Dorneno.DornenoSec.CompressFile(sSourceFile, sTargetFile);
        }

        #endregion

        #region Settings, strings and errors

        /// <summary>A value of the client's own settings key (the "DornenoDirect" settings).</summary>
        public static string LoadReg(string sName, string sDefault)
        {
            try
            {
                using (RegistryKey oKey = Registry.CurrentUser.OpenSubKey(SETTINGSROOT + "\\" + ENVIRONMENTPREFIX, false))
                {
                    if (oKey != null)
                    {
                        return Convert.ToString(oKey.GetValue(sName, sDefault));
                    }
                }
            }
            catch (Exception ex)
            {
                Trace.WriteLine(ex);
            }
            return sDefault;
        }

        public static void SaveReg(string sName, string sValue)
        {
            try
            {
                using (RegistryKey oKey = Registry.CurrentUser.CreateSubKey(SETTINGSROOT + "\\" + ENVIRONMENTPREFIX))
                {
                    oKey.SetValue(sName, sValue);
                }
            }
            catch (Exception ex)
            {
                Trace.WriteLine(ex);
            }
        }

        /// <summary>A text of the string table in the user's language.</summary>
        public static string LoadString(string sId)
        {
            return LoadString(sId, CultureInfo.CurrentUICulture.TwoLetterISOLanguageName);
        }

        /// <summary>A text of the string table in the given language; the id itself when it has none.</summary>
        public static string LoadString(string sId, string sLanguage)
        {
            CultureInfo oCulture;
            try
            {
                oCulture = new CultureInfo(sLanguage);
            }
            catch (CultureNotFoundException)
            {
                oCulture = CultureInfo.InvariantCulture;
            }
            return m_rmStrings.GetString(sId, oCulture) ?? sId;
        }

        /// <summary>A text of the string table in the user's language; null when it has none.</summary>
        public static string FindString(string sId)
        {
            return m_rmStrings.GetString(sId);
        }

        public static void LogError(Exception ex, string sWhere)
        {
            Trace.WriteLine(string.Format("{0}: {1}", sWhere, ex));
        }

        #endregion

        #region Windows

        /// <summary>The main form while it is open, as owner of messages.</summary>
        public static IWin32Window MainWindowWrapper
        {
            get { return frmMain.IsOpen ? frmMain.Instance : null; }
        }

        public static int GetMainWindowHandle()
        {
            return Process.GetCurrentProcess().MainWindowHandle.ToInt32();
        }

        [DllImport("user32.dll", CharSet = CharSet.Unicode)]
        private static extern int GetClassName(IntPtr hWnd, StringBuilder lpClassName, int nMaxCount);

        /// <summary>Whether the window belongs to Word (window class "OpusApp").</summary>
        public static bool IsWordHwnd(int iHwnd)
        {
            try
            {
                StringBuilder sbClassName = new StringBuilder(256);
                GetClassName(new IntPtr(iHwnd), sbClassName, sbClassName.Capacity);
                return sbClassName.ToString() == "OpusApp";
            }
            catch (Exception ex)
            {
                Trace.WriteLine(ex);
                return false;
            }
        }

        /// <summary>An Office window (it has a Hwnd) as owner of messages.</summary>
        public static IWin32Window OfficeWin32WindowWrapper(object oOfficeWindow)
        {
            object oHwnd = oOfficeWindow == null ? null : oOfficeWindow.GetType().GetProperty("Hwnd")?.GetValue(oOfficeWindow, null);
            return new WindowWrapper(new IntPtr(Convert.ToInt64(oHwnd)));
        }

        #endregion

        #region Keys, paths and XML

        /// <summary>A new 32-character item key.</summary>
        public static string DornenoGetUID()
        {
            return Guid.NewGuid().ToString("N").ToUpper();
        }

        public static string GetNewBlobItemKey()
        {
            return DornenoGetUID();
        }

        public static string DornenoEncrypt(string sClear, ref string sKey)
        {
            return Dorneno.DornenoSec.DornenoEncrypt(sClear, ref sKey);
        }

        /// <summary>
        /// The item key in an ODMA path ("::ODMA\DECOSDOC&lt;env&gt;\&lt;key&gt;[$&lt;name&gt;]&lt;ext&gt;"); any other
        /// text, such as a plain key, is a key already.
        /// </summary>
        public static string Odma2Dorneno(string sOdmaKey, JoinNowEnvironment oEnvironment)
        {
            if (string.IsNullOrEmpty(sOdmaKey) || !sOdmaKey.StartsWith("::ODMA\\", StringComparison.OrdinalIgnoreCase))
            {
                return sOdmaKey ?? string.Empty;
            }
            string sKeyPart = sOdmaKey.Split('$')[0];
            return Path.GetFileNameWithoutExtension(sKeyPart.Substring(sKeyPart.LastIndexOf('\\') + 1));
        }

        /// <summary>
        /// The ODMA path of an item key in the environment (the current one when none is given); a
        /// document name given follows the key after a "$".
        /// </summary>
        public static string Dorneno2Odma(string sItemKey, JoinNowEnvironment oEnvironment, string sDocumentName, string sExtension)
        {
            if (oEnvironment == null)
            {
                oEnvironment = CurrentEnvironment;
            }
            if (string.IsNullOrEmpty(sItemKey) || oEnvironment == null)
            {
                return string.Empty;
            }
            return oEnvironment.ODMAPrefix + sItemKey + (string.IsNullOrEmpty(sDocumentName) ? string.Empty : "$" + sDocumentName) + sExtension;
        }

        public static bool IsWebDavPath(string sPath)
        {
            return !string.IsNullOrEmpty(sPath) && (sPath.StartsWith("http://", StringComparison.OrdinalIgnoreCase) || sPath.StartsWith("https://", StringComparison.OrdinalIgnoreCase));
        }

        /// <summary>The file in the folder, with characters that a file name cannot hold replaced by "_".</summary>
        public static string AssemblePath(string sFolder, string sFileName)
        {
            foreach (char c in Path.GetInvalidFileNameChars())
            {
                sFileName = sFileName.Replace(c, '_');
            }
            return Path.Combine(sFolder, sFileName);
        }

        public static string AssembleURL(string sBaseUrl, string sRelativeUrl)
        {
            return (sBaseUrl ?? string.Empty).TrimEnd('/') + "/" + (sRelativeUrl ?? string.Empty).TrimStart('/');
        }

        /// <summary>A path for the file in the folder that no file holds yet: "name_1.ext", "name_2.ext", ...</summary>
        public static string CorrectTargetFile(string sFolder, string sFileName)
        {
            string sTarget = AssemblePath(sFolder, sFileName);
            for (int i = 1; File.Exists(sTarget); i++)
            {
                sTarget = AssemblePath(sFolder, Path.GetFileNameWithoutExtension(sFileName) + "_" + i + Path.GetExtension(sFileName));
            }
            return sTarget;
        }

        /// <summary>The XML that describes a new file item (a blob under a document or folder) for InsertItem.</summary>
        public static string GetBlobXML(string sFileKey, string sDocumentKey, string sFileName, string sDescription, string sTemplate)
        {
            StringBuilder sbXml = new StringBuilder();
            using (XmlWriter oWriter = XmlWriter.Create(sbXml, new XmlWriterSettings { OmitXmlDeclaration = true }))
            {
                oWriter.WriteStartElement("ITEM");
                oWriter.WriteElementString("ITEMKEY", sFileKey);
                oWriter.WriteElementString("PARENTKEY", sDocumentKey ?? string.Empty);
                oWriter.WriteElementString("FILENAME", sFileName ?? string.Empty);
                oWriter.WriteElementString("SUBJECT", sDescription ?? string.Empty);
                oWriter.WriteElementString("TEMPLATE", sTemplate ?? string.Empty);
                oWriter.WriteEndElement();
            }
            return sbXml.ToString();
        }

        #endregion

        #region Dates and data

        private const string TIMESTAMPFORMAT = "yyyyMMddHHmmssfff";

        public static string Date2Timestamp(DateTime dtDate)
        {
            return dtDate.ToString(TIMESTAMPFORMAT, CultureInfo.InvariantCulture);
        }

        /// <summary>A timestamp of at least the date and time to the second; milliseconds are optional.</summary>
        public static DateTime Timestamp2Date(string sTimestamp)
        {
            return DateTime.ParseExact(sTimestamp.PadRight(TIMESTAMPFORMAT.Length, '0').Substring(0, TIMESTAMPFORMAT.Length), TIMESTAMPFORMAT, CultureInfo.InvariantCulture);
        }

        public static DataSet GetDataSetFromXML(string sFile)
        {
            DataSet dsData = new DataSet();
            dsData.ReadXml(sFile);
            return dsData;
        }

        /// <summary>Moves the server's dates in the table to the client's clock (offset in minutes).</summary>
        public static void ConvertServerDateInDataTable(DataTable dtTable)
        {
            int iOffset = ServerConn.ClientTimeOffSet;
            if (iOffset == 0 || iOffset == ServerConn.INVALIDCLIENTTIMEOFFSET)
            {
                return;
            }
            foreach (DataColumn dcColumn in dtTable.Columns)
            {
                if (dcColumn.DataType == typeof(DateTime))
                {
                    foreach (DataRow drRow in dtTable.Rows)
                    {
                        if (drRow[dcColumn] != DBNull.Value)
                        {
                            drRow[dcColumn] = ((DateTime)drRow[dcColumn]).AddMinutes(iOffset);
                        }
                    }
                }
            }
        }

        public static string ConvertNull(object oValue)
        {
            return oValue == null || oValue == DBNull.Value ? string.Empty : oValue.ToString();
        }

        #endregion
    }
}
