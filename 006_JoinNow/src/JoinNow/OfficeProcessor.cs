/*
 * Serves as the base for Office add-in hosts. SelectFile shows the frmMain.Instance form as a
 * modal picker and returns the chosen stored file key. SaveFile sends a save-as request through
 * the DornenoOdmaClass instance that each processor creates. The static members share one Word
 * application field: from it, or from Common.LoadReg settings when it is null, they read the
 * container key and decide whether content control templates may be used. AddDocProperty writes a
 * string custom property to a Word document only when the value changes.
 */
using System;
using System.Collections.Generic;
using System.Windows.Forms;

using Word = Microsoft.Office.Interop.Word;

using JoinNow.Entities;

namespace JoinNow
{
    public class OfficeProcessor
    {
        /// <summary>
        /// Setting names passed to Common.LoadReg; CANUSECONTENTCONTROLS and CONTENTTEMPLATEBOOKKEY
        /// are read below, each with its own default when the setting is missing.
        /// </summary>
        public const string CANUSECONTENTCONTROLS = "CanUseContentControls";
        public const string CONTENTTEMPLATEBOOKKEY = "ContentTemplateBookKey";
        public const string CONTENTCONTROLVALUES = "ContentControlValues";
        public const string CONTENTBLOBITEMKEY = "ContentBlobItemKey";

        public OfficeProcessor()
        {
            JoinNowOdma = new DornenoOdmaClass();
        }

        public DornenoOdmaClass JoinNowOdma { get; set; }

        /// <summary>
        /// Returns the key chosen in single-select mode, or an empty string when the dialog is not
        /// confirmed with OK or anything throws. The form is disposed in the finally block once the
        /// dialog returns.
        /// </summary>
        public virtual string SelectFile(JoinNowAppType oAppType)
        {
            string sFileKey = string.Empty;
            frmMain oFrmMain = null;

            try
            {
                oFrmMain = frmMain.Instance;
                if (oFrmMain != null)
                {
                    oFrmMain.CurrentApplicationType = oAppType;
                    oFrmMain.Appmode = JoinNowAppMode.SingleSelect;
                    if (oFrmMain.ShowDialog() == DialogResult.OK)
                    {
                        sFileKey = oFrmMain.SelectedOfficeFileKey;
                    }
                }
            }
            catch (Exception ex)
            {
                System.Diagnostics.Trace.WriteLine(ex);
            }
            finally
            {
                oFrmMain.Dispose();
            }
            return sFileKey;
        }

        /// <summary>
        /// Returns null when lstSelectedFiles is null or empty, or on an exception. On
        /// ODMA_SAVEAS_SUCCEEDED the response carries the new key, the result code and the first
        /// selected file's path. For Excel and PowerPoint a file-name-in-use code is copied into
        /// DialogResult. Any other result leaves the response fields at their defaults.
        /// </summary>
        public virtual JoinNowSaveFileResponse SaveFile(JoinNowAppType oAppType, string sDefaultExt, List<JoinNowFileMetaData> lstSelectedFiles)
        {
            JoinNowSaveFileResponse oResponse = null;
            try
            {
                int iDialogResult = 0;

                if ((lstSelectedFiles != null) && (lstSelectedFiles.Count > 0))
                {
                    string sFileKey = JoinNowOdma.SaveAs(ref iDialogResult, string.Empty, sDefaultExt, Common.GetMainWindowHandle(), lstSelectedFiles, oAppType);

                    oResponse = new JoinNowSaveFileResponse();
                    
                    if (iDialogResult == (int)Common.ODMA_SaveAs.ODMA_SAVEAS_SUCCEEDED)
                    {
                        oResponse.FileKey = sFileKey;
                        oResponse.DialogResult = iDialogResult;
                        oResponse.LocalFilePath = lstSelectedFiles[0].FullFilePath;
                    }
                    else if (oAppType == JoinNowAppType.Excel || oAppType == JoinNowAppType.PowerPoint)
                    {
                        if (iDialogResult == (int)Common.ResponseCode.ErrorFileNameInUse)
                        {
                            oResponse.DialogResult = iDialogResult;
                        }
                    }
                }
            }
            catch (Exception ex)
            {
                System.Diagnostics.Trace.WriteLine(ex);
            }

            return oResponse;
        }

        /// <summary>
        /// One Word application shared by every OfficeProcessor and by the static members below,
        /// which fall back to stored settings while it is null.
        /// </summary>
        private static Word.Application m_WordApp;
        public static Word.Application WordApp
        {
            get { return OfficeProcessor.m_WordApp; }
            set { OfficeProcessor.m_WordApp = value; }
        }

        /// <summary>
        /// With no Word application the key is the stored CONTENTTEMPLATEBOOKKEY setting. Otherwise
        /// it is the CONTAINER_ITEM_KEY custom property of the active document, converted to text.
        /// Any exception is traced and leaves an empty string.
        /// </summary>
        public static string BookKeyFromContentTemplate
        {
            get
            {
                string sBkKey = string.Empty;
                try
                {
                    if (WordApp == null)
                    {
                        sBkKey = Common.LoadReg(CONTENTTEMPLATEBOOKKEY, string.Empty);
                    }
                    else
                    {
                        sBkKey = Convert.ToString(((Microsoft.Office.Core.DocumentProperties)WordApp.ActiveDocument.CustomDocumentProperties)["CONTAINER_ITEM_KEY"].Value);
                    }
                }
                catch (Exception ex)
                {
                    System.Diagnostics.Trace.WriteLine(ex);
                }
                return sBkKey;
            }
        }

        /// <summary>
        /// Only iResult == 1 returns true. With Word, the active document needs a non-empty
        /// FullName, Convert.ToInt32 of the version above 11, and XML document or default save
        /// format. Without Word, a non-zero iClientHwnd accepted by Common.IsWordHwnd uses the
        /// CANUSECONTENTCONTROLS setting, where only "1" counts. A zero handle or any exception
        /// gives false.
        /// </summary>
        public static bool CanUseContentControlTemplate(int iClientHwnd)
        {
            string sTemplatePath = string.Empty;
            Word.Document oWordDoc = null;
            int iResult = -1;

            try
            {

                if (WordApp != null)
                {
                    oWordDoc = WordApp.ActiveDocument;
                    if (oWordDoc.FullName.Length > 0 && Convert.ToInt32(WordApp.Version) > 11)
                    {
                        if ((oWordDoc.SaveFormat == (int)Word.WdSaveFormat.wdFormatXMLDocument) ||
                            (oWordDoc.SaveFormat == (int)Word.WdSaveFormat.wdFormatDocumentDefault)
                            )
                        {
                            iResult = 1;
                        }
                    }
                }
                else if (iClientHwnd != 0)
                {
                    if (Common.IsWordHwnd(iClientHwnd))
                        iResult = Common.LoadReg(CANUSECONTENTCONTROLS, "0") == "1" ? 1 : 0;
                }

                return iResult == 1;
            }
            catch
            { }

            return false;
        }

        /// <summary>
        /// If the property already holds a string equal to sValue, ignoring case, the method
        /// returns and the document's saved state is untouched. Otherwise any old property is
        /// deleted, the new string property is added and the document is marked unsaved. Errors are
        /// traced, not thrown.
        /// </summary>
        internal static void AddDocProperty(string sPropertyName, string sValue, Word.Document oWordDoc)
        {
            try
            {


                Microsoft.Office.Core.DocumentProperties oDocProperties = null;
                oDocProperties = ((Microsoft.Office.Core.DocumentProperties)(oWordDoc.CustomDocumentProperties));

                //First attempt to delete the property
                try
                {
                    // If reading or deleting the old property throws, the empty catch lets the Add
                    // below run anyway.
                    object oValue = oDocProperties[sPropertyName].Value;

                    // An existing non-string value is never treated as equal, so it is always
                    // replaced.
                    string csValue = oValue as string;
                    if (csValue != null && string.Compare(csValue, sValue, true) == 0)
                    {
                        return;
                    }
                    oDocProperties[sPropertyName].Delete();
                }
                catch  //If the delete fails it just means that the property was not already defined
                { }
               
                oDocProperties.Add(sPropertyName, false, Microsoft.Office.Core.MsoDocProperties.msoPropertyTypeString, sValue);
                oDocProperties[sPropertyName].Value = sValue;

                oWordDoc.Saved = false;
            }
            catch (Exception ex)
            {
                System.Diagnostics.Trace.WriteLine(ex);
            }
        }

        public static string CheckOutKeys = "";

    }
}
