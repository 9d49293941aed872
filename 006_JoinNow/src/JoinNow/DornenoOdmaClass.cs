using System;
using System.Collections.Generic;
using System.Windows.Forms;
using JoinNow.Entities;

namespace JoinNow
{
    /// <summary>
    /// The ODMA entry of the JOIN Now client for host programs: documents are selected and saved
    /// in the main form.
    /// </summary>
    public class DornenoOdmaClass
    {
        /// <summary>Whether the host program is OpenOffice/LibreOffice.</summary>
        public static bool ActiveInOpenOffice { get; set; }

        /// <summary>Signs a user in with the server's federated login; the user name, or null.</summary>
        public delegate string ExternalLoginMethod(IWin32Window owner, string sServerUrl, string sPrefillUser);

        /// <summary>Raised for the login when the server uses ADFS.</summary>
        public event ExternalLoginMethod OnAdfsLogin;

        private string m_sAppMode = string.Empty;

        /// <summary>The server connection of the logged-in user.</summary>
        public ServerConn ServerObject { get; set; }

        /// <summary>Names the program that uses the ODMA class to the server.</summary>
        public void ScanAppMode(string sAppMode)
        {
            m_sAppMode = sAppMode;
        }

        /// <summary>
        /// Logs the user of the current environment in: through OnAdfsLogin where the server uses
        /// ADFS, else with the login dialog where the caller forces one, else as the Windows user
        /// where the server allows single logon.
        /// </summary>
        public void DoLogin(int iClientHwnd, bool bForceUI, bool bHidden)
        {
            JoinNowEnvironment oEnvironment = Common.CurrentEnvironment;
            if (oEnvironment == null)
            {
                return;
            }
            try
            {
                if (oEnvironment.ServerObject == null)
                {
                    oEnvironment.ServerObject = new ServerConn(!bHidden, string.Empty, oEnvironment.Language, !bHidden, oEnvironment, m_sAppMode);
                }
                ServerConn oServer = oEnvironment.ServerObject;
                string sUser = null;
                if (oServer.UseADFS)
                {
                    if (OnAdfsLogin != null && !bHidden)
                    {
                        sUser = OnAdfsLogin(new WindowWrapper((IntPtr)iClientHwnd), oEnvironment.ServerLocation, oEnvironment.LastLogins.Split('|')[0]);
                    }
                }
                else if (bForceUI && !bHidden)
                {
                    using (frmLogin oLogin = new frmLogin(oServer, oEnvironment.LastLogins.Split('|')[0]))
                    {
                        if (oLogin.ShowDialog(new WindowWrapper((IntPtr)iClientHwnd)) == DialogResult.OK)
                        {
                            sUser = oLogin.User;
                            oEnvironment.LastLogins = sUser;
                        }
                    }
                }
                else if (oServer.UseSingleLogon(Environment.UserDomainName))
                {
                    sUser = Environment.UserName;
                }
                if (!string.IsNullOrEmpty(sUser))
                {
                    oEnvironment.User = new User(sUser, oEnvironment.Language);
                    ServerObject = oServer;
                }
            }
            catch (Exception ex)
            {
                Common.LogError(ex, "DornenoOdmaClass.DoLogin");
            }
        }

        /// <summary>A new document id (ODMA path) of the current environment.</summary>
        public string NewDoc(ref int lReturn, int lFlags, string sFormat, string sLocation)
        {
            lReturn = 0;
            return Common.Dorneno2Odma(Common.DornenoGetUID(), Common.CurrentEnvironment, string.Empty, sFormat);
        }

        /// <summary>The environment with this ODMA prefix, or null.</summary>
        public static JoinNowEnvironment GetEnvironmentFromOdmaPrefix(string sOdmaPrefix)
        {
            foreach (JoinNowEnvironment oEnvironment in Common.Environments)
            {
                if (string.Compare(oEnvironment.ODMAPrefix, sOdmaPrefix, true) == 0)
                {
                    return oEnvironment;
                }
            }
            return null;
        }

        /// <summary>
        /// Uploads the document's local file (where the file transfer keeps it) into the store as
        /// its new content; lReturn 0 when uploaded, 1 otherwise.
        /// </summary>
        public string SaveDoc(ref int lReturn, string sDocId)
        {
            lReturn = 1;
            try
            {
                JoinNowFileTransfer oTransfer = new JoinNowFileTransfer(sDocId, true, Common.CurrentUser, EnvironmentOfDoc(sDocId));
                if (oTransfer.Connected && oTransfer.UploadFile(false))
                {
                    lReturn = 0;
                }
                oTransfer.TearDown();
            }
            catch (Exception ex)
            {
                Common.LogError(ex, "DornenoOdmaClass.SaveDoc");
            }
            return sDocId;
        }

        /// <summary>The host is done with the document: its local file is deleted. 0, or 1 on an error.</summary>
        public int CloseDoc(string sDocId, int lActiveTime, int lPagesPrinted, string sSessionData, int lDataLen)
        {
            try
            {
                JoinNowFileTransfer oTransfer = new JoinNowFileTransfer(sDocId, true, Common.CurrentUser, EnvironmentOfDoc(sDocId));
                oTransfer.DeleteFile();
                oTransfer.TearDown();
                return 0;
            }
            catch (Exception ex)
            {
                Common.LogError(ex, "DornenoOdmaClass.CloseDoc");
            }
            return 1;
        }

        /// <summary>The environment of the ODMA path's prefix, else the current one.</summary>
        private static JoinNowEnvironment EnvironmentOfDoc(string sDocId)
        {
            return GetEnvironmentFromOdmaPrefix(sDocId.Substring(0, sDocId.LastIndexOf('\\') + 1)) ?? Common.CurrentEnvironment;
        }

        /// <summary>The ODMA path of the document picked, or "" with lReturn other than OK.</summary>
        public string SelectDoc(ref int lReturn, int lFlags, int iClientHwnd, JoinNowAppType oAppType)
        {
            using (frmMain oFrmMain = frmMain.Instance)
            {
                oFrmMain.CurrentApplicationType = oAppType;
                oFrmMain.Appmode = JoinNowAppMode.SingleSelect;
                if (oFrmMain.ShowDialog() == DialogResult.OK && !string.IsNullOrEmpty(oFrmMain.SelectedOfficeFileKey))
                {
                    lReturn = (int)Common.ODMA_SelectObject.ODMA_DLGSELOBJ_OK;
                    return Common.Dorneno2Odma(oFrmMain.SelectedOfficeFileKey, Common.ActiveEnvironment, string.Empty, string.Empty);
                }
            }
            lReturn = (int)DialogResult.Cancel;
            return string.Empty;
        }

        /// <summary>Saves the files in the main form; the ODMA path of the new document, or "" with lReturn other than OK.</summary>
        public string SaveAs(ref int lReturn, string sDocId, string sFormat, int iClientHwnd, List<JoinNowFileMetaData> lstFiles, JoinNowAppType oAppType)
        {
            using (frmMain oFrmMain = frmMain.Instance)
            {
                oFrmMain.CurrentApplicationType = oAppType;
                oFrmMain.Appmode = JoinNowAppMode.Save;
                foreach (JoinNowFileMetaData oFile in lstFiles)
                {
                    if (string.IsNullOrEmpty(oFile.FileFormat))
                    {
                        oFile.FileFormat = sFormat;
                    }
                    oFrmMain.SelectedFiles.Add(oFile);
                }
                if (oFrmMain.ShowDialog() == DialogResult.OK && oFrmMain.SaveFileResponse != null)
                {
                    lReturn = (int)Common.ODMA_SaveAs.ODMA_SAVEAS_SUCCEEDED;
                    return oFrmMain.SaveFileResponse.OdmaFileKey ?? Common.Dorneno2Odma(oFrmMain.SaveFileResponse.FileKey, Common.ActiveEnvironment, string.Empty, string.Empty);
                }
            }
            lReturn = (int)DialogResult.Cancel;
            return string.Empty;
        }
    }
}
