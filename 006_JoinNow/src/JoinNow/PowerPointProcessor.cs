/*
 * Opens presentations picked through the ODMA select dialog in the given PowerPoint application.
 * When the chosen document has a WebDAV path, the window caption is set from the last used title
 * or the server's document name, and the presentation is marked as saved.
 */
using System;
using Pp = Microsoft.Office.Interop.PowerPoint;

using JoinNow.Entities;
using Mso_Core = Microsoft.Office.Core;

namespace JoinNow
{
    public class PowerPointProcessor : OfficeProcessor
    {
        /// <summary>
        /// The object must be a PowerPoint Application, or the cast throws.
        /// </summary>
        public PowerPointProcessor(ref object oPowerPointApplication)  
        {
            PowerPointApp = (Pp.Application)oPowerPointApplication;
        }

        public Pp.Application PowerPointApp { get; set; }

        /// <summary>
        /// Returns null when the dialog is not OK, gives no document id, or opening throws;
        /// otherwise a response with the dialog result. The presentation is opened read-write, not
        /// as untitled, and with a window.
        /// </summary>
        public JoinNowOpenFileResponse OpenFile()
        {
            JoinNowOpenFileResponse oResponse = null;

            try
            {
                int iDialogResult = 0;
                int iArgsUsed = 0;
                System.Diagnostics.Trace.WriteLine("Inside OpenFile");
                string sDocId = JoinNowOdma.SelectDoc(ref iDialogResult, iArgsUsed, Common.GetMainWindowHandle(), JoinNowAppType.PowerPoint);

                System.Diagnostics.Trace.WriteLine("SelectDoc completed:" + sDocId);
                System.Diagnostics.Trace.WriteLine("DialogResult" + iDialogResult.ToString());

                if (!string.IsNullOrEmpty(sDocId) && iDialogResult == (int)JoinNow.Common.ODMA_SelectObject.ODMA_DLGSELOBJ_OK)
                {
                    System.Diagnostics.Trace.WriteLine("Open ppt");
                    
                    Pp.Presentation oSelectedPowerPoint = PowerPointApp.Presentations.Open(sDocId, Mso_Core.MsoTriState.msoFalse, Mso_Core.MsoTriState.msoFalse, Mso_Core.MsoTriState.msoTrue);

                    // Only WebDAV documents are marked saved right after opening.
                    if (SetWebDavCaption(sDocId))
                        oSelectedPowerPoint.Saved = Mso_Core.MsoTriState.msoTrue;

                    oResponse = new JoinNowOpenFileResponse();
                    oResponse.DialogResult = iDialogResult;
                    System.Diagnostics.Trace.WriteLine("File opened set result:" + iDialogResult.ToString());
                }
            }
            catch (Exception ex)
            {
                System.Diagnostics.Trace.WriteLine(ex);
            }

            return oResponse;
        }

        /// <summary>
        /// Returns true for any WebDAV path, even when no caption is found, and false for other
        /// paths or on error. Common.LastUsedTitle is tried first; only when it is empty is the
        /// blob key derived and the name fetched from the server.
        /// </summary>
        public bool SetWebDavCaption(String sDocId)
        {
            try
            {
                if (Common.IsWebDavPath(sDocId))
                {
                    String sCaption = Common.LastUsedTitle;

                    if (string.IsNullOrEmpty(sCaption))
                    {
                        string sBlobItemKey = Common.Odma2Dorneno(sDocId, Common.ActiveEnvironment);

                        if (!string.IsNullOrEmpty(sBlobItemKey))
                        {
                            sCaption = Common.ActiveEnvironment.ServerObject.GetDocumentName(sBlobItemKey);
                        }
                    }

                    if (!string.IsNullOrEmpty(sCaption))
                    {
                        PowerPointApp.Caption = sCaption;
                    }
                    return true;
                }
            }
            catch (Exception ex)
            { System.Diagnostics.Trace.WriteLine(ex); }
            return false;
        }

    }
}
