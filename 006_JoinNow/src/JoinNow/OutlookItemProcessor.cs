/*
 * Wraps each Outlook item to file in an OutlookItem and shows the list in frmMain in
 * OutlookAttachment mode. The constructor hooks the application's Quit event to
 * Common.WaitForUploads and then wraps the items. JoinNowForm must be set before
 * ProcessOutlookItems, or nothing is shown.
 */
using System;
using System.Collections.Generic;
using System.Windows.Forms;
using OutLkItem = Microsoft.Office.Interop.Outlook;
using JoinNow.Entities;

namespace JoinNow
{
    public class OutlookItemProcessor
    {
        private object m_Application;
        private List<OutlookItem> m_lstOutlookItems;
        public frmMain JoinNowForm;
        public MailBoxType CurrentMailBox = MailBoxType.PersonalMailBox;

        /// <summary>
        /// Takes the Outlook application and the items to file; uploads still running when Outlook
        /// quits are waited for.
        /// </summary>
        public OutlookItemProcessor(object oApplication, List<object> lstOutlookItems)
        {
            // oApplication must implement ApplicationEvents_11_Event, or the cast below throws and
            // construction fails.
            m_Application = oApplication;
            m_lstOutlookItems = new List<OutlookItem>();
            ((OutLkItem.ApplicationEvents_11_Event)oApplication).Quit += OnQuitOutlookApplication;
            PrepareOutlookItems(lstOutlookItems);
        }

        private void OnQuitOutlookApplication()
        {
            Common.WaitForUploads();
        }

        /// <summary>
        /// Null entries are skipped but indexes follow the input list, so [a, null, b] gives
        /// wrappers with indexes 0 and 2.
        /// </summary>
        private void PrepareOutlookItems(List<object> lstOutlookItems)
        {
            try
            {
                if (lstOutlookItems.Count > 0)
                {
                    for (int index = 0; index < lstOutlookItems.Count; index++)
                    {
                        if (lstOutlookItems[index] != null)
                        {
                            OutlookItem oOutLkItem = new OutlookItem(lstOutlookItems[index], m_Application, index);
                            oOutLkItem.Index = index;
                            m_lstOutlookItems.Add(oOutLkItem);
                        }
                    }
                }
            }
            catch (Exception ex)
            {
                System.Diagnostics.Trace.WriteLine(ex);
            }
        }



        /// <summary>
        /// Does nothing when no items were wrapped or JoinNowForm is null. Otherwise it hands the
        /// list and mailbox type to the form and blocks until the modal dialog closes.
        /// </summary>
        public void ProcessOutlookItems()
        {
            
            try
            {
                if (m_lstOutlookItems.Count > 0 && JoinNowForm != null)
                {
                    JoinNowForm.CurrentApplicationType = JoinNowAppType.Outlook;
                    JoinNowForm.CurrentMailBox = CurrentMailBox;
                    JoinNowForm.OutlookItems = m_lstOutlookItems;
                    JoinNowForm.Appmode = JoinNowAppMode.OutlookAttachment;
                    JoinNowForm.ShowDialog();
                }
            }
            catch (Exception ex)
            {
                System.Diagnostics.Trace.WriteLine(ex);
            }
         }
    }
}
