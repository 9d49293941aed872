using System;
using Word = Microsoft.Office.Interop.Word;

using JoinNow.Entities;

namespace JoinNow
{
    public class WordProcessor : OfficeProcessor
    {
        /// <summary>
        /// The argument must be a Word Application object, or the cast throws.
        /// </summary>
        public WordProcessor(ref object oWordApplication)
        {
            WordApp = (Word.Application)oWordApplication;
        }

        /// <summary>
        /// Opens the document picked in Word; null when cancelled or not fetched. A new document
        /// (JOINNOWNEWDOCUMENT set by the add-in) is made from a template in Word's own open
        /// dialog: the result is then 6, which hands the open on to Word.
        /// </summary>
        public JoinNowOpenFileResponse OpenFile()
        {
            if (Common.LoadReg("JOINNOWNEWDOCUMENT", "0") == "1")
            {
                Common.SaveReg("JOINNOWNEWDOCUMENT", "0");
                return new JoinNowOpenFileResponse { DialogResult = (int)Common.ResponseCode.ErrorFileNameInUse };
            }

            JoinNowOpenFileResponse oResponse = ExcelProcessor.SelectAndDownload(JoinNowOdma, JoinNowAppType.MICROSOFT_WORD);
            if (oResponse != null)
            {
                WordApp.Documents.Open(oResponse.LocalFilePath);
            }
            return oResponse;
        }

        /// <summary>
        /// Before Word saves: notes in the settings whether the document can use content controls
        /// and the book key of its template, for the save dialog that runs without Word.
        /// </summary>
        public static void SaveContentControlDataInRegistry(Word.Document oDoc)
        {
            WordApp = oDoc.Application;
            bool bCanUse = CanUseContentControlTemplate(0);
            Common.SaveReg(CANUSECONTENTCONTROLS, bCanUse ? "1" : "0");
            Common.SaveReg(CONTENTTEMPLATEBOOKKEY, bCanUse ? BookKeyFromContentTemplate : string.Empty);
        }
    }
}
