/*
 * Wraps one Outlook item for filing. The constructor classifies the COM object, wraps mail,
 * appointment, meeting and report items in a matching BaseMailItem type, and records each
 * attachment's numbers, name, size and whether it is an inline image. Save writes the item as an
 * MSG file named by a new blob key; SaveAttachment writes one attachment to a temp folder;
 * AddAttachments downloads files picked in frmMain and attaches them. Read-only properties give
 * subject, dates, body, sender and recipient addresses, resolving Exchange entries to SMTP
 * addresses where possible. Failures are mostly traced and turned into empty or default results.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using System.Windows.Forms;
using JoinNow.Entities;
using System.Threading;
using System.Runtime.InteropServices;

using Exc = Microsoft.Office.Interop.Excel;
using Word = Microsoft.Office.Interop.Word;
using OutLkItem = Microsoft.Office.Interop.Outlook;
using PPt = Microsoft.Office.Interop.PowerPoint;
using AccessTools_NameSpace;

namespace JoinNow
{
    public class OutlookItem
    {
        private bool m_bSelected = true;
        private BaseMailItem m_Item;
        private OutlookItemType m_OutlookItemType;
        private List<Attachment> m_lstAttachments = new List<Attachment>();
        private OutlookAppointmentItem m_AppointmentItem;
        private OutlookMailItem m_MailItem;
        private string m_sCurrentFolder = string.Empty;
        private object m_Application;
        private int m_iIndex;
        public frmMain JoinNowForm;
        private string m_sToEmail;
        private string m_sCCEmail;

        /// <summary>
        /// MAPI property tag read through PropertyAccessor in SetAttachments to get an attachment's
        /// content ID.
        /// </summary>
        private const string ATTACHMENTCONTENTIDPROP = "http://schemas.microsoft.com/mapi/proptag/0x3712001E";
        /// <summary>
        /// Attachment index at which SaveAttachment deliberately takes its failure path; -1
        /// disables this.
        /// </summary>
        private static int m_iTestFailAttachment;
        /// <summary>
        /// Reads the TestFailAttachment setting once per process. The reset after a failed TryParse
        /// matters because TryParse writes 0 on failure, which would otherwise make index 0 fail:
        /// "abc" ends as -1, while "2" makes index 2 fail.
        /// </summary>
        static OutlookItem()
        {
            m_iTestFailAttachment = -1;
            if (!int.TryParse(Common.LoadReg("TestFailAttachment", "-1"), out m_iTestFailAttachment))
            {
                m_iTestFailAttachment = -1;
            }
        }

        public int Index
        {
            get { return m_iIndex; }
            set { m_iIndex = value; }
        }

        public BaseMailItem Item
        {
            get { return m_Item; }
            set { m_Item = value; }
        }

        public bool Selected
        {
            get { return m_bSelected; }
            set { m_bSelected = value; }
        }

        public List<Attachment> Attachments
        {
            get { return m_lstAttachments; }
            set { m_lstAttachments = value; }
        }

        /// <summary>
        /// Recomputed from the active explorer on every read, so it gives the folder shown at that
        /// moment.
        /// </summary>
        public string CurrentFolder
        {
            get 
            {
                m_sCurrentFolder = GetMailFolder();
                return m_sCurrentFolder; 
            }
        }

        /// <summary>
        /// An object of an unrecognised type leaves m_Item null, and SetAttachments then adds
        /// nothing. Exceptions are traced, so the instance is still returned in a partly built
        /// state.
        /// </summary>
        public OutlookItem(object oOutlookItem, object oOutlookApplication, int iIndex)
        {
            try
            {
                m_OutlookItemType = GetItemType(oOutlookItem);

                switch (m_OutlookItemType)
                {
                    case OutlookItemType.MailItem:
                        m_Item = new OutlookMailItem(oOutlookItem);
                        break;
                    case OutlookItemType.AppointmentItem:
                        m_Item = new OutlookAppointmentItem(oOutlookItem);
                        break;
                    case OutlookItemType.MeetingItem:
                        m_Item = new OutlookMeetingItem(oOutlookItem);
                        break;
                    case OutlookItemType.ReportItem:
                        m_Item = new OutlookReportItem(oOutlookItem);
                        break;

                }

                m_Application = oOutlookApplication;
                m_iIndex = iIndex;
                // Runs after m_iIndex is assigned because every recorded attachment stores that
                // index as its OutlookItemNumber.
                SetAttachments();

                System.Diagnostics.Trace.WriteLine("Outlook item created: " + m_OutlookItemType.ToString());
            }
            catch (Exception ex)
            {
                System.Diagnostics.Trace.Write(ex);
            }
        }

        /// <summary>
        /// Mail, post, appointment, report and meeting items map to .MSG and contacts to .VCF. Any
        /// other type, including Unknown, maps to an empty string, which makes Save write nothing.
        /// </summary>
        private string GetExtensionByItemType()
        {
            string sExtension = string.Empty;
            
            switch (m_OutlookItemType)
            {
                case OutlookItemType.MailItem:
                case OutlookItemType.PostItem:
                case OutlookItemType.AppointmentItem:
                case OutlookItemType.ReportItem:
                case OutlookItemType.MeetingItem:
                    sExtension = ".MSG";
                    break;
                case OutlookItemType.ContactItem:
                    sExtension = ".VCF";
                    break;
            }
             
            return sExtension;
        }

        /// <summary>
        /// Tests the interop interfaces in a fixed order and returns the first match; anything else
        /// is traced and reported as Unknown. A null argument matches no test, so ToString throws
        /// and the catch also ends in Unknown.
        /// </summary>
        private OutlookItemType GetItemType(object oOutlookItem)
        {
            try
            {
                if (oOutlookItem is OutLkItem.MailItem)
                {
                    return OutlookItemType.MailItem;
                }
                else if (oOutlookItem is OutLkItem.AppointmentItem)
                {
                    return OutlookItemType.AppointmentItem;
                }
                else if (oOutlookItem is OutLkItem.ReportItem)
                {
                    return OutlookItemType.ReportItem;
                }
                else if (oOutlookItem is OutLkItem.MeetingItem)
                {
                    return OutlookItemType.MeetingItem;
                }
                
                System.Diagnostics.Trace.WriteLine("Unhandled Outlook object class: " + oOutlookItem.ToString());
            }
            catch (Exception ex)
            {
                System.Diagnostics.Trace.Write(ex);
            }

            return OutlookItemType.Unknown;
        }

        /// <summary>
        /// Returns the target path, or null when no environment is active, the extension or ODMA
        /// path is empty, or a step throws. The file name is the item key derived back from the
        /// ODMA path of a new blob key plus the extension; key K and .MSG give
        /// &lt;folder&gt;\K.MSG. The item is closed after SaveAs.
        /// </summary>
        public string Save()
        {
            string sSavePath = null;
            string sExtension = null;
            string sOdmaPath = null;
            string sItemKey = null;
            

            try
            {

                if (Common.ActiveEnvironment != null)
                {
                    sExtension = GetExtensionByItemType();
                    JoinNowEnvironment oEnvironment = Common.ActiveEnvironment;
                    
                    if (!string.IsNullOrEmpty(sExtension))
                    {
                        sOdmaPath = Common.Dorneno2Odma(Common.GetNewBlobItemKey(), oEnvironment, string.Empty, sExtension);

                        if (!string.IsNullOrEmpty(sOdmaPath))
                        {
                            JoinNowFileTransfer jnFileTransfer = new JoinNowFileTransfer(sOdmaPath, true, Common.CurrentUser, oEnvironment);
                            // Falls back to a folder named after the environment key under the
                            // system temp folder when the transfer reports no temp path.
                            sSavePath = jnFileTransfer.TempPath();

                            if (string.IsNullOrEmpty(sSavePath))
                            {
                                sSavePath = System.IO.Path.Combine(System.IO.Path.GetTempPath(), oEnvironment.EnvironmentKey);
                            }

                            if (!System.IO.Directory.Exists(sSavePath))
                            {
                                // A failure to create the folder is only traced, and the save goes
                                // ahead.
                                try
                                {
                                    System.IO.Directory.CreateDirectory(sSavePath);
                                }
                                catch (Exception ex) { System.Diagnostics.Trace.Write(ex); }
                            }

                            sItemKey = Common.Odma2Dorneno(sOdmaPath, oEnvironment);
                            sSavePath = System.IO.Path.Combine(sSavePath, sItemKey + sExtension);

                            System.Diagnostics.Trace.WriteLine("Saving outlook item to: " + sSavePath);

                            if (!string.IsNullOrEmpty(sSavePath))
                            {
                                switch (m_OutlookItemType)
                                {
                                    case OutlookItemType.MailItem:
                                    case OutlookItemType.AppointmentItem:
                                    case OutlookItemType.ReportItem:
                                    case OutlookItemType.MeetingItem:
                                        m_Item.SaveAs(sSavePath, OlSaveAsType.olMSG);
                                        m_Item.Close();
                                        break;

                                }

                            }

                        }
                    }
                }

            }
            catch (Exception ex) 
            { 
                System.Diagnostics.Trace.Write(ex);
                sSavePath = null;
            }

            return sSavePath; 
        }

        /// <summary>
        /// Uses the environment's TempPath setting, or a folder named after the environment key
        /// under system temp, and lets Common.CorrectTargetFile adjust the name. Returns that path
        /// even when the save failed. A negative index or no active environment gives an empty
        /// string. A failed save shows a localized warning instead of throwing.
        /// </summary>
        public string SaveAttachment(int iAttachmentIndex)
        {
            string sSavePath = string.Empty;

            try
            {
                if (Common.ActiveEnvironment == null)
                {
                    System.Diagnostics.Trace.WriteLine("Active environment is not set for outlook item.");
                }

                if (iAttachmentIndex >= 0 && Common.ActiveEnvironment!=null)
                {
                    
                    sSavePath = Common.ActiveEnvironment.DornenoConfig(RegSettingKey.TempPath, string.Empty);
                                        
                    if (sSavePath.Length == 0)
                    {
                        sSavePath = System.IO.Path.Combine(System.IO.Path.GetTempPath(), Common.ActiveEnvironment.EnvironmentKey);
                    }

                    if (!System.IO.Directory.Exists(sSavePath))
                    {
                        try
                        {
                            System.IO.Directory.CreateDirectory(sSavePath);
                        }
                        catch(Exception ex) { System.Diagnostics.Trace.Write(ex); }
                    }
                    OutLkItem.Attachment attachment = m_Item.Attachments[iAttachmentIndex];
                    sSavePath = Common.CorrectTargetFile(sSavePath, attachment.FileName);

                    try
                    {
                        // Test hook: when the setting equals this index, the save is forced down
                        // the failure path.
                        if(m_iTestFailAttachment>=0 && m_iTestFailAttachment== iAttachmentIndex)
                        {
                            throw new Exception(string.Format("Failed to save attachment with index {0} for testing.", iAttachmentIndex));
                        }
                        attachment.SaveAsFile(sSavePath);
                    }
                    catch(Exception exSaveFile)
                    {
                        System.Diagnostics.Trace.Write(exSaveFile);
                        // The template is looked up in the last used language, defaulting to "nl",
                        // and filled with the file name and the exception message.
                        string sMsg = string.Format(Common.LoadString("OUTLOOKSAVEATTACHMENTFAILED", Common.LoadReg("LastLanguage", "nl")), System.IO.Path.GetFileName(sSavePath), exSaveFile.Message);
                        System.Diagnostics.Trace.WriteLine(sMsg);
                        // Because the message box runs on its own thread, this method goes on to
                        // release the attachment and return without waiting for the user.
                        Thread oThreadMessage = new Thread(ShowMsg);
                        oThreadMessage.Start(sMsg);
                    }
                    // The attachment COM reference is released after each attempt, whether the
                    // save worked or not.
                    Marshal.ReleaseComObject(attachment);

                }

            }
            catch (Exception ex)
            {
                System.Diagnostics.Trace.WriteLine(ex);
            }
            return sSavePath;
        }

        /// <summary>
        /// Thread entry for the warning; a null, empty or non-string parameter shows nothing.
        /// </summary>
        public static void ShowMsg(object parameter)
        {
            string sMsg = parameter as string;
            if (!string.IsNullOrEmpty(sMsg))
            {
                MessageBox.Show(sMsg, "JOIN Now", MessageBoxButtons.OK, MessageBoxIcon.Warning);
            }
        }

        /// <summary>
        /// Blobs with an empty ODMA path or not marked Selected are skipped and not counted as
        /// failures. Each download that succeeds, or was already present, is renamed, attached by
        /// value and then deleted locally. Every other download result adds to a failure count,
        /// reported in one warning at the end.
        /// </summary>
        public void AddAttachments()
        {
            try
            {
                if (JoinNowForm != null)
                {
                    JoinNowForm.CurrentApplicationType = JoinNowAppType.Outlook;
                    JoinNowForm.Appmode = JoinNowAppMode.SingleSelect;

                    if (JoinNowForm.ShowDialog() == DialogResult.OK && JoinNowForm.SelectedJoinBlobs != null && JoinNowForm.SelectedJoinBlobs.Count > 0)
                    {
                        string sFileName = string.Empty;
                        string sOdmaPath = string.Empty;
                        int iDialogResult = 0;
                        JoinNowFileTransfer fileTransfer = null;
                        int iMessageCount = 0;
                        int iFailCount = 0;

                        int iFileCount = JoinNowForm.SelectedJoinBlobs.Count;
                        foreach (JoinBlob oJoinBlob in JoinNowForm.SelectedJoinBlobs)
                        {
                            sOdmaPath = Common.Dorneno2Odma(oJoinBlob.FileKey, Common.ActiveEnvironment, string.Empty, oJoinBlob.Extension);

                            if (!string.IsNullOrEmpty(sOdmaPath) && oJoinBlob.Selected)
                            {
                                fileTransfer = new JoinNowFileTransfer(sOdmaPath, true, Common.CurrentUser, Common.ActiveEnvironment);
                                if (fileTransfer != null)
                                {
                                    iDialogResult = fileTransfer.DownloadFile();

                                    if (iDialogResult == (int)Common.ODMA_Download.ODMA_DOWNLD_OK || iDialogResult == (int)Common.ODMA_Download.ODMA_DOWNLD_ALREADY)
                                    {
                                        sFileName = oJoinBlob.FileName.Trim();

                                        // ChangedName is used only when it differs from FileName
                                        // ignoring case, and the extension is added if missing:
                                        // FileName "Report.docx", ChangedName "Summary" and
                                        // Extension ".docx" give "Summary.docx".
                                        if (!string.IsNullOrEmpty(oJoinBlob.ChangedName) && string.Compare(oJoinBlob.FileName, oJoinBlob.ChangedName, true) != 0)
                                        {
                                            sFileName = oJoinBlob.ChangedName.Trim();
                                            if (!string.IsNullOrEmpty(oJoinBlob.Extension) && !sFileName.ToUpper().EndsWith(oJoinBlob.Extension.ToUpper()))
                                            {
                                                sFileName += oJoinBlob.Extension;
                                            }
                                        }

                                        string sNewFilePath = Common.AssemblePath(System.IO.Path.GetDirectoryName(fileTransfer.FilePath), sFileName);

                                        iMessageCount++;
                                        // The counter is raised before Add, so the first
                                        // attachment is given position 2, the second position 3.
                                        fileTransfer.MoveFile(sNewFilePath);

                                        Item.Attachments.Add(sNewFilePath, OutLkItem.OlAttachmentType.olByValue, iMessageCount + 1, sFileName); 
                                    }

                                    if (iDialogResult == (int)Common.ODMA_Download.ODMA_DOWNLD_ALREADY || iDialogResult == (int)Common.ODMA_Download.ODMA_DOWNLD_OK)
                                    {
                                        // An attachment added by value is a copy held in the item,
                                        // so the downloaded file can be removed.
                                        fileTransfer.DeleteFile();
                                    }
                                    else
                                    {
                                        iFailCount++;
                                    }
                                }
                            }
                        }

                        if (iFailCount > 0)
                        {
                            // %1 is replaced by the failure count, so two failed downloads show 2.
                            // The box is parented to the item application's active window.
                            string sWarningMsg = Common.LoadString("MailAttachmentFailed").Replace("%1", iFailCount.ToString());
                            MessageBox.Show(Common.OfficeWin32WindowWrapper(Item.Application.ActiveWindow()), sWarningMsg, "JOIN Now", MessageBoxButtons.OK, MessageBoxIcon.Warning);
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
        /// Builds the Attachment list from the Outlook collection, indexed from 1 to Count. A
        /// failed content ID read is traced and leaves the ID empty, so only the file name test
        /// applies. Any other exception stops the loop and keeps the attachments gathered so far.
        /// </summary>
        private void SetAttachments()
        {
            try
            {
                if (Item != null && Item.Attachments != null)
                {
                    string sBody = Item.HTMLBody;
                    Attachment oAttachment = null;
                    string contentID = string.Empty;
                    for (int i = 1; i <= Item.Attachments.Count; i++)
                    {
                        oAttachment = new Attachment();
                        oAttachment.OutlookItemNumber = m_iIndex;
                        oAttachment.AttachmentNumber = i;
                        oAttachment.AttachmentName = Item.Attachments[i].FileName;

                        contentID = string.Empty;
                        try
                        {
                            contentID = Item.Attachments[i].PropertyAccessor.GetProperty(ATTACHMENTCONTENTIDPROP).ToString();
                        }
                        catch (Exception exProp) { System.Diagnostics.Trace.Write(exProp); }

                        // A body containing "cid:logo.png" marks an attachment named logo.png as
                        // embedded even when its content ID is different.
                        oAttachment.IsEmbeddedImage = sBody.Contains("cid:" + oAttachment.AttachmentName) || (contentID.Length > 0 && sBody.Contains("cid:" + contentID));
                        oAttachment.Size = Item.Attachments[i].Size;
                        m_lstAttachments.Add(oAttachment);
                    }
                }
            }
            catch (Exception ex)
            {
                System.Diagnostics.Trace.WriteLine(ex);
            }
        }

        public string Subject {
            get 
            {
                string sSubject = string.Empty;
                if (Item != null && Item.Subject != null)
                {
                    sSubject = Item.Subject;
                }
                return sSubject;
            }
        }

        /// <summary>
        /// DateTime.MinValue is returned when there is no item or reading the time throws.
        /// </summary>
        public DateTime ReceivedDate
        {
            get
            {
                DateTime oReceived = DateTime.MinValue;
                try
                {
                    if (Item != null)
                        oReceived = Item.ReceivedTime;
                }
                catch(Exception ex) { System.Diagnostics.Trace.Write(ex); }
                
                return oReceived;
            }
        }

        /// <summary>
        /// Same MinValue fallback as ReceivedDate, for the sent time.
        /// </summary>
        public DateTime SentOn
        {
            get
            {
                DateTime oSent = DateTime.MinValue;
                try
                {
                    if (Item != null)
                        oSent = Item.SentOn;
                }
                catch (Exception ex) { System.Diagnostics.Trace.Write(ex); }

                return oSent;
            }
        }

        public DateTime Start
        {
            get
            {
                DateTime oDate = DateTime.MinValue;
                if (Item != null)
                {
                    oDate = DateTime.Now;
                }
                return oDate;
            }
        }

        public DateTime End
        {
            get
            {
                DateTime oDate = DateTime.MinValue;
                if (Item != null)
                {
                    oDate = DateTime.Now;
                }
                return oDate;
            }
        }
        
        /// <summary>
        /// Non-Exchange senders keep SenderEmailAddress. For type "EX", unless the environment sets
        /// DoNotResolveInternalEmail, the sender name is resolved to an address entry and its SMTP
        /// address taken. If that fails, the X500 lookup below is tried, with the sender name as
        /// the last fallback. An exception leaves the last value assigned.
        /// </summary>
        public string SenderEmail {
            get 
            {
                string sEmail = string.Empty;

                if (Item != null)
                {
                    try
                    {
                        sEmail = Item.SenderEmailAddress;
                        if (Item.SenderEmailType == "EX")
                        {
                            if (!Common.ActiveEnvironment.DoNotResolveInternalEmail)
                            {
                                OutLkItem.Recipient objUser = Item.Application.Session.CreateRecipient(Item.SenderName);
                                if (objUser.Resolve())
                                {
                                    sEmail = GetExchangeEmailAddress(objUser.AddressEntry);
                                }
                                else
                                {
                                    sEmail = GetSenderEmailFromX500Address(Item);
                                    if (sEmail.Length == 0)
                                    {
                                        sEmail = Item.SenderName;
                                    }
                                }
                            }
                            else
                            {
                                sEmail = Item.SenderName;
                            }
                        }
                    }
                    catch (Exception ex) { System.Diagnostics.Trace.Write(ex); }
                }
                return sEmail; 
            } 
        }
        /// <summary>
        /// First resolves the X500 address as a recipient and takes the Exchange user's primary
        /// SMTP address. Otherwise it saves a temporary contact with that address and a unique
        /// JOINNOW_ GUID full name. It reads the display name built as name (address) and strips
        /// the name and parentheses to keep the address. The contact is then deleted. Returns empty
        /// on failure.
        /// </summary>
        private string GetSenderEmailFromX500Address(BaseMailItem Item)
        {
            String sSmtpAddress = String.Empty;
            try
            {
                if (Item == null)
                {
                    return sSmtpAddress;
                }

                String CX500Address = Item.SenderEmailAddress;

                // X500 address
                OutLkItem.Recipient resolvedUser = Item.Recipients.Session.CreateRecipient(CX500Address);

                if (resolvedUser != null && resolvedUser.Resolve())
                {
                    sSmtpAddress = resolvedUser.AddressEntry.GetExchangeUser().PrimarySmtpAddress;
                }
                else
                {
                    // Use contact item
                    OutLkItem.ContactItem oContact = Item.Application.CreateItem(OutLkItem.OlItemType.olContactItem) as OutLkItem.ContactItem;
                    if (oContact != null)
                    {
                        oContact.Email1Address = CX500Address;

                        String sSecondaryName = "JOINNOW_" + Guid.NewGuid().ToString("N");
                        oContact.FullName = sSecondaryName;



                        oContact.Save();

                        sSmtpAddress = oContact.Email1DisplayName.Replace(sSecondaryName, string.Empty).Replace("(", string.Empty).Replace(")", string.Empty).Trim();
                        oContact.Delete();
                        oContact = null;

                        // Deleting moves the contact to Deleted Items, so it is found there by
                        // subject and deleted a second time.
                        oContact = Item.Recipients.Session.GetDefaultFolder(OutLkItem.OlDefaultFolders.olFolderDeletedItems).Items.Find("[Subject]=" + sSecondaryName) as OutLkItem.ContactItem;
                        if (oContact != null)
                        {
                            oContact.Delete();
                        }
                    }
                }
                
            }
            catch (Exception ex)
            {
                System.Diagnostics.Trace.WriteLine("Error in resolving X500 address");
                System.Diagnostics.Trace.WriteLine(ex);
            }

            return sSmtpAddress;
        }
        /// <summary>
        /// Computed on first read and cached in m_sToEmail. An empty result is cached too, since
        /// only null triggers the lookup.
        /// </summary>
        public string ToEmail 
        { 
            get 
            {
                if (Item != null && m_sToEmail == null)
                {
                    m_sToEmail = GetRecipientEmail(EmailRecipientType.TOEmail);
                }
                return m_sToEmail; 
            } 
        }

        public string CCEmail
        {
            get 
            {
                if (Item != null && m_sCCEmail == null)
                {
                    m_sCCEmail = GetRecipientEmail(EmailRecipientType.CCEmail);
                }
                return m_sCCEmail; 
            }
        }

        /// <summary>
        /// Falls back to the HTML body when the plain body is null or empty.
        /// </summary>
        public string BodyText
        {
            get
            {
                string sText = string.Empty;
                if (Item != null)
                {
                    sText = Item.Body;
                    if (string.IsNullOrEmpty(sText))
                        sText = Item.HTMLBody;
                }
                return sText;
            }
        }

        /// <summary>
        /// Joins addresses of recipients whose Type equals the enum value, separated by "; ". An
        /// address without "@" is replaced by the recipient's name. The first address that would
        /// push the list past 255 characters, counting one separator character, ends the loop and
        /// later recipients are dropped. With 240 characters listed, a 15-character address gives
        /// 240 + 15 + 1 = 256 and stops.
        /// </summary>
        private string GetRecipientEmail(EmailRecipientType emailRecipientType)
        {
             string sToEmail = string.Empty;
             string sEmailList = string.Empty;

            try
            {
                if (Item.Recipients != null)
                {
                    foreach (OutLkItem.Recipient recipient in Item.Recipients)
                    {
                        if (recipient.Type == (int)emailRecipientType)
                        {
                            sToEmail = recipient.Address;
                            if (recipient.AddressEntry != null)
                            {
                                sToEmail = GetExchangeEmailAddress(recipient.AddressEntry);
                            }
                            if (sToEmail.IndexOf("@") < 0)
                            {
                                sToEmail = recipient.Name;
                                System.Diagnostics.Trace.WriteLine(string.Format("Could not resolve email address with Name: {0}", recipient.Name));
                            }

                            if ((sToEmail.Length + sEmailList.Length + 1) > 255)
                                break;

                            if (sEmailList.Length > 0)
                                sEmailList += "; ";

                            sEmailList += sToEmail;
                        }
                    }
                }
                    
            }
            catch (Exception ex)
            {
                System.Diagnostics.Trace.WriteLine(ex);
            }

            return sEmailList;
        }
            
        
        /// <summary>
        /// Gives the primary SMTP address for Exchange users, remote users and distribution lists,
        /// and the plain address for SMTP entries. Any other entry type, null input or error gives
        /// an empty string.
        /// </summary>
        private string GetExchangeEmailAddress(OutLkItem.AddressEntry oAddress)
        {
            string sEmail = string.Empty;

            try
            {
                if (oAddress != null)
                {
                    if (oAddress.AddressEntryUserType == OutLkItem.OlAddressEntryUserType.olExchangeUserAddressEntry || oAddress.AddressEntryUserType == OutLkItem.OlAddressEntryUserType.olExchangeRemoteUserAddressEntry)
                    {
                        OutLkItem.ExchangeUser oUser = oAddress.GetExchangeUser();
                        if (oUser != null)
                        {
                            sEmail = oUser.PrimarySmtpAddress;
                        }
                    }
                    else if (oAddress.AddressEntryUserType == OutLkItem.OlAddressEntryUserType.olExchangeDistributionListAddressEntry)
                    {
                        OutLkItem.ExchangeDistributionList oDistList = oAddress.GetExchangeDistributionList();
                        if (oDistList != null)
                        {
                            sEmail = oDistList.PrimarySmtpAddress;
                        }
                    }
                    else if (oAddress.AddressEntryUserType == OutLkItem.OlAddressEntryUserType.olSmtpAddressEntry)
                    {
                        sEmail = oAddress.Address;
                    }

                }

            }
            catch (Exception ex)
            {
                System.Diagnostics.Trace.WriteLine(ex);
            }
                
            return sEmail;
        }

        /// <summary>
        /// Returns "INBOX" or "SENTITEMS" when the current folder's name matches, ignoring case,
        /// the default Inbox or Sent Items name. Any other folder returns its own name, and errors
        /// return empty.
        /// </summary>
        private string GetMailFolder()
        {
             string sMailFolder = string.Empty;

             try
             {
                 OutLkItem.MAPIFolder currentFolder = Item.Application.ActiveExplorer().CurrentFolder;
                 if (currentFolder != null)
                 {
                     if (string.Compare(currentFolder.Name, currentFolder.Session.GetDefaultFolder(OutLkItem.OlDefaultFolders.olFolderInbox).Name, true) == 0)
                     {
                         sMailFolder = "INBOX";
                     }
                     else if (string.Compare(currentFolder.Name, currentFolder.Session.GetDefaultFolder(OutLkItem.OlDefaultFolders.olFolderSentMail).Name, true) == 0)
                     {
                         sMailFolder = "SENTITEMS";
                     }
                     else
                         sMailFolder = currentFolder.Name;
                 }

             }
             catch (Exception ex)
             {
                 System.Diagnostics.Trace.WriteLine(ex);
             }
                
             return sMailFolder;
        }

        /// <summary>
        /// Only appointment items save extra details; for any other item the call does nothing.
        /// </summary>
        public void SaveItemDetails(string sItemKey, string sPath)
        {
            if (Item is OutlookAppointmentItem)
            {
                (Item as OutlookAppointmentItem).SaveAppointmentDetails(sItemKey, sPath);
            }
        }
        public void Close()
        {
            if (Item != null)
                Item.Close();
        }

        /// <summary>
        /// Save passes olMSG from this enum to the wrapped item's SaveAs.
        /// </summary>
        public enum OlSaveAsType
        {
            olTXT = 0,
            olRTF = 1,
            olTemplate = 2,
            olMSG = 3,
            olDoc = 4,
            olHTML = 5,
            olVCard = 6,
            olVCal = 7,
            olICal = 8,
            olMSGUnicode = 9,
            olMHTML = 10,
        }

        /// <summary>
        /// GetItemType returns only Unknown, MailItem, AppointmentItem, ReportItem or MeetingItem.
        /// </summary>
        private enum OutlookItemType
        {
            Unknown = 0,
            MailItem = 1,
            PostItem = 2,
            ContactItem = 3,
            AppointmentItem = 4,
            ReportItem = 5,
            MeetingItem = 6,
        }
    }
}
