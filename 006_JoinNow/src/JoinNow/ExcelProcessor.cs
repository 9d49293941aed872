using System;
using Excel = Microsoft.Office.Interop.Excel;

using JoinNow.Entities;

namespace JoinNow
{
    public class ExcelProcessor : OfficeProcessor
    {
        /// <summary>
        /// The argument must be an Excel Application object, or the cast throws.
        /// </summary>
        public ExcelProcessor(ref object oExcelApplication)
        {
            ExcelApp = (Excel.Application)oExcelApplication;
        }

        public Excel.Application ExcelApp { get; set; }

        /// <summary>
        /// The document picked, fetched into its local file; null unless one was picked and
        /// fetched. The caller opens the local file in Excel.
        /// </summary>
        public JoinNowOpenFileResponse OpenFile()
        {
            return SelectAndDownload(JoinNowOdma, JoinNowAppType.Excel);
        }

        /// <summary>
        /// Lets the user pick a stored document and downloads it into the local file that the file
        /// transfer (and so SaveDoc and CloseDoc) keeps for it; null when cancelled or not fetched.
        /// </summary>
        internal static JoinNowOpenFileResponse SelectAndDownload(DornenoOdmaClass oOdma, JoinNowAppType oAppType)
        {
            JoinNowOpenFileResponse oResponse = null;
            try
            {
                int iDialogResult = 0;
                string sDocId = oOdma.SelectDoc(ref iDialogResult, 0, Common.GetMainWindowHandle(), oAppType);
                if (!string.IsNullOrEmpty(sDocId) && iDialogResult == (int)Common.ODMA_SelectObject.ODMA_DLGSELOBJ_OK)
                {
                    JoinNowFileTransfer oTransfer = new JoinNowFileTransfer(sDocId, true, Common.CurrentUser, Common.ActiveEnvironment);
                    if (oTransfer.DownloadFile() == (int)Common.ODMA_Download.ODMA_DOWNLD_OK)
                    {
                        oResponse = new JoinNowOpenFileResponse { DialogResult = iDialogResult, LocalFilePath = oTransfer.FilePath, DocId = sDocId };
                    }
                    oTransfer.TearDown();
                }
            }
            catch (Exception ex)
            {
                System.Diagnostics.Trace.WriteLine(ex);
            }
            return oResponse;
        }
    }
}
