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
                    return oFrmMain.SaveFileResponse.OdmaFileKey;
                }
            }
            lReturn = (int)DialogResult.Cancel;
            return string.Empty;
        }
    }
}
